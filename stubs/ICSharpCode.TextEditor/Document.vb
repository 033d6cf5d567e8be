' Stand-in for the editor control, written for this project, with only the members the add-in calls.
' Offsets count the characters of the text area's Text: a line break is "\n" on .NET and may be "\r\n" on Mono.
Namespace ICSharpCode.TextEditor.Document

    Public Enum IndentStyle
        None = 0
        Auto = 1
        Smart = 2
    End Enum

    Public Class DefaultDocument
        Private ReadOnly area As TextArea

        Public Sub New(textArea As TextArea)
            area = textArea
        End Sub

        Public ReadOnly Property TextContent As String
            Get
                Return area.Text
            End Get
        End Property

        Public ReadOnly Property TextLength As Integer
            Get
                Return area.TextLength
            End Get
        End Property

        ' X is the column and Y the line, both from 0.
        Public Function OffsetToPosition(offset As Integer) As Point
            Dim text As String = TextContent.Substring(0, Math.Min(Math.Max(offset, 0), TextLength))
            Dim lineStart As Integer = text.LastIndexOf(ControlChars.Lf) + 1
            Return New Point(text.Length - lineStart, text.Length - text.Replace(ControlChars.Lf, "").Length)
        End Function

        ' A column past the end of its line stops at the line end; a line past the last stops at the text end.
        Public Function PositionToOffset(position As Point) As Integer
            Dim text As String = TextContent
            Dim lineStart As Integer = 0
            For line As Integer = 1 To position.Y
                Dim lf As Integer = text.IndexOf(ControlChars.Lf, lineStart)
                If lf < 0 Then Return text.Length
                lineStart = lf + 1
            Next
            Dim lineEnd As Integer = text.IndexOf(ControlChars.Lf, lineStart)
            If lineEnd < 0 Then lineEnd = text.Length
            If lineEnd > lineStart AndAlso text(lineEnd - 1) = ControlChars.Cr Then lineEnd -= 1
            Return lineStart + Math.Min(Math.Max(position.X, 0), lineEnd - lineStart)
        End Function

        Public Sub Insert(offset As Integer, text As String)
            area.Select(offset, 0)
            area.SelectedText = text
        End Sub
    End Class

    Public Class DefaultSelection
        Public ReadOnly Property Offset As Integer
        Public ReadOnly Property Length As Integer

        Public Sub New(document As DefaultDocument, startPosition As Point, endPosition As Point)
            Offset = document.PositionToOffset(startPosition)
            Length = document.PositionToOffset(endPosition) - Offset
        End Sub
    End Class

    ' Holds the settings; TextEditorControl.OptionsChanged applies the font.
    Public Class DefaultTextEditorProperties
        Public Property AllowCaretBeyondEOL As Boolean
        Public Property AutoInsertCurlyBracket As Boolean
        Public Property ConvertTabsToSpaces As Boolean
        Public Property EnableFolding As Boolean
        Public Property Font As Font = New Font("Courier New", 10)
        Public Property HideMouseCursor As Boolean
        Public Property IndentStyle As IndentStyle = IndentStyle.Smart
        Public Property ShowEOLMarker As Boolean
        Public Property ShowHorizontalRuler As Boolean
        Public Property ShowInvalidLines As Boolean
        Public Property ShowLineNumbers As Boolean
        Public Property ShowMatchingBracket As Boolean
        Public Property ShowSpaces As Boolean
        Public Property ShowTabs As Boolean
        Public Property ShowVerticalRuler As Boolean
        Public Property TabIndent As Integer = 4
        Public Property UseAntiAliasedFont As Boolean
        Public Property VerticalRulerRow As Integer = 80
    End Class

    Public Class SyntaxMode
        Public ReadOnly Property Name As String
        Public ReadOnly Property FileName As String

        Public Sub New(fileName As String, name As String)
            Me.FileName = fileName
            Me.Name = name
        End Sub
    End Class

    ' One SyntaxMode for each *.xshd file in the folder, named by its root element's name attribute.
    Public Class FileSyntaxModeProvider
        Public ReadOnly Property SyntaxModes As New List(Of SyntaxMode)

        Public Sub New(folder As String)
            If Not Directory.Exists(folder) Then folder = folder.Replace("\"c, Path.DirectorySeparatorChar)
            If Not Directory.Exists(folder) Then Return
            For Each file As String In Directory.GetFiles(folder, "*.xshd")
                SyntaxModes.Add(New SyntaxMode(file, If(ReadName(file), Path.GetFileNameWithoutExtension(file))))
            Next
        End Sub

        Private Shared Function ReadName(file As String) As String
            Try
                Using reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(file)
                    reader.MoveToContent()
                    Return reader.GetAttribute("name")
                End Using
            Catch ex As System.Xml.XmlException
                Return Nothing
            End Try
        End Function
    End Class

End Namespace
