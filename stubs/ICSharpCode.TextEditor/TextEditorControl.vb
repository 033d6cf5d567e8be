' Stand-in for the editor control, written for this project, with only the members the add-in calls.
' The text area is a plain RichTextBox: typing, caret, selection and clipboard are real; nothing is highlighted.
Namespace ICSharpCode.TextEditor

    Public Class TextEditorControl
        Inherits UserControl

        Public ReadOnly Property ActiveTextAreaControl As TextAreaControl
        Public ReadOnly Property Document As DefaultDocument
        Public ReadOnly Property TextEditorProperties As New DefaultTextEditorProperties
        Public Property Encoding As System.Text.Encoding = System.Text.Encoding.UTF8
        ''' <summary>
        ''' These four flags are only stored in this stub and nothing reads them, so the text box
        ''' looks the same whatever they hold. In ICSharpCode.TextEditor they go to
        ''' TextEditorProperties and change how the text area is drawn.
        ''' </summary>
        Public Property ShowEOLMarkers As Boolean
        Public Property ShowSpaces As Boolean
        Public Property ShowTabs As Boolean
        Public Property ShowVRuler As Boolean

        Public Sub New()
            Dim area As New TextArea()
            ActiveTextAreaControl = New TextAreaControl(area)
            Document = area.Document
            Controls.Add(area)
            OptionsChanged()
        End Sub

        Public Overrides Property Text As String
            Get
                ' The base constructor reads Text before the text area exists.
                If ActiveTextAreaControl Is Nothing Then Return ""
                Return ActiveTextAreaControl.TextArea.Text
            End Get
            Set(value As String)
                ActiveTextAreaControl.TextArea.Text = value
            End Set
        End Property

        ' Applies the one setting a RichTextBox can show: the font.
        Public Sub OptionsChanged()
            ActiveTextAreaControl.TextArea.Font = TextEditorProperties.Font
        End Sub

        ''' <summary>
        ''' Only layout is suspended here, and that does not stop the RichTextBox from repainting as
        ''' its text changes. The library's BeginUpdate holds back the editor's redraw until the
        ''' matching EndUpdate.
        ''' </summary>
        Public Sub BeginUpdate()
            ActiveTextAreaControl.TextArea.SuspendLayout()
        End Sub

        Public Sub EndUpdate()
            ActiveTextAreaControl.TextArea.ResumeLayout()
        End Sub

        Public Shadows Function Focus() As Boolean
            Return ActiveTextAreaControl.TextArea.Focus()
        End Function

        Protected Overrides Sub OnContextMenuChanged(e As EventArgs)
            ActiveTextAreaControl.TextArea.ContextMenu = ContextMenu
            MyBase.OnContextMenuChanged(e)
        End Sub
    End Class

    Public Class TextAreaControl
        Public ReadOnly Property TextArea As TextArea

        Public Sub New(area As TextArea)
            TextArea = area
        End Sub

        Public ReadOnly Property SelectionManager As SelectionManager
            Get
                Return TextArea.SelectionManager
            End Get
        End Property

        Public ReadOnly Property Caret As Caret
            Get
                Return TextArea.Caret
            End Get
        End Property

        Public ReadOnly Property Document As DefaultDocument
            Get
                Return TextArea.Document
            End Get
        End Property
    End Class

    Public Class TextArea
        Inherits RichTextBox

        Public ReadOnly Property Document As DefaultDocument
        Public ReadOnly Property SelectionManager As SelectionManager
        Public ReadOnly Property Caret As Caret

        Public Sub New()
            Dock = DockStyle.Fill
            AcceptsTab = True
            WordWrap = False
            HideSelection = False
            DetectUrls = False
            Document = New DefaultDocument(Me)
            SelectionManager = New SelectionManager(Me)
            Caret = New Caret(Me)
        End Sub
    End Class

    Public Class SelectionManager
        Private ReadOnly area As TextArea

        Public Sub New(textArea As TextArea)
            area = textArea
        End Sub

        Public ReadOnly Property SelectedText As String
            Get
                Return area.SelectedText
            End Get
        End Property

        ' The one selection there is, or none.
        Public ReadOnly Property SelectionCollection As List(Of DefaultSelection)
            Get
                Dim d As DefaultDocument = area.Document
                Dim list As New List(Of DefaultSelection)
                If area.SelectionLength > 0 Then list.Add(New DefaultSelection(d, d.OffsetToPosition(area.SelectionStart), d.OffsetToPosition(area.SelectionStart + area.SelectionLength)))
                Return list
            End Get
        End Property

        Public Sub ClearSelection()
            area.SelectionLength = 0
        End Sub

        Public Sub SetSelection(selection As DefaultSelection)
            area.Select(selection.Offset, selection.Length)
        End Sub

        Public Sub RemoveSelectedText()
            area.SelectedText = ""
        End Sub
    End Class

    ' X is the column and Y the line, both from 0. The caret stands at the end of the selection, as
    ' the editor's does after a selection is made from left to right.
    Public Class Caret
        Private ReadOnly area As TextArea

        Public Sub New(textArea As TextArea)
            area = textArea
        End Sub

        Public ReadOnly Property Offset As Integer
            Get
                Return area.SelectionStart + area.SelectionLength
            End Get
        End Property

        Public Property Position As Point
            Get
                Return area.Document.OffsetToPosition(Offset)
            End Get
            Set(value As Point)
                area.Select(area.Document.PositionToOffset(value), 0)
            End Set
        End Property
    End Class

    Public Class TextAreaClipboardHandler
        Private ReadOnly area As TextArea

        Public Sub New(textArea As TextArea)
            area = textArea
        End Sub

        Public Sub Copy(sender As Object, e As EventArgs)
            If area.SelectionLength > 0 Then Clipboard.SetText(area.SelectedText)
        End Sub

        Public Sub SelectAll(sender As Object, e As EventArgs)
            area.SelectAll()
        End Sub
    End Class

End Namespace
