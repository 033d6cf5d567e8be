' Provides a find-and-replace dialog that works on one of two targets: a RichTextBox when Mode is
' "Notes", or a TextEditorControl for any other Mode. Each constructor stores only its own target,
' so the caller must set Mode to match it and must set Mode and bReadOnly before the form loads.
' The button handlers and F3 check the search text, disable the buttons, call the DoFindReplace or
' DoReplaceAll overload for the target, then enable the buttons again. Find and Replace move
' forward from the current selection and wrap to the top; Replace All rewrites the whole text.
Option Strict On
Imports System.Text.RegularExpressions

Public Class frmFind

#Region " Constructors "

    Public Sub New(ByVal rtb As RichTextBox)
        MyBase.New()

        ' Only rtbNotes is set, so tacCode stays Nothing and this instance works only while Mode
        ' is "Notes". The TextChanged call after InitializeComponent sets the starting button
        ' state: with the box still empty, all three buttons start disabled.
        rtbNotes = rtb

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        txtFind_TextChanged(Nothing, Nothing)
    End Sub

    Public Sub New(ByVal tac As ICSharpCode.TextEditor.TextEditorControl)
        MyBase.New()

        ' Only tacCode is set, so rtbNotes stays Nothing and Mode must be something other than
        ' "Notes".
        tacCode = tac

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        txtFind_TextChanged(Nothing, Nothing)
    End Sub

#End Region

    Private rtbNotes As RichTextBox

    Private tacCode As ICSharpCode.TextEditor.TextEditorControl

    ''' <summary>
    ''' Word characters for the editor's whole-word checks, ASCII letters and digits only, so an
    ''' underscore or accented letter next to a match counts as a boundary; the RichTextBox paths
    ''' rely on RichTextBoxFinds.WholeWord instead.
    ''' </summary>
    Private Const WordCharacter As String = "[A-Za-z0-9]"

    ''' <summary>
    ''' "Notes" sends every action to the RichTextBox; any other value, including Nothing, sends it
    ''' to the text editor.
    ''' </summary>
    Public Mode As String

    ''' <summary>
    ''' Read only in Load, so it has to be set before the form is shown.
    ''' </summary>
    Public bReadOnly As Boolean

#Region " Control Events "

    Private Sub frmFind_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' When read-only, Panel3 is hidden and the form shrinks by its height so no empty band is
        ' left.
        If bReadOnly Then
            Me.Text = "Find"
            Me.Height -= Panel3.Height
            Panel3.Visible = False
        Else
            Me.Text = "Find / Replace"
        End If

        ' Assigning the selection to txtFind raises TextChanged, which enables the buttons when
        ' the selection is not empty.
        If Mode = "Notes" Then
            txtFind.Text = rtbNotes.SelectedText
            chkMatchCase.Visible = True
            chkMatchWord.Visible = True
        Else
            txtFind.Text = tacCode.ActiveTextAreaControl.SelectionManager.SelectedText
            chkMatchCase.Visible = True
            chkMatchWord.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' The buttons stay disabled while the search runs and are enabled again afterwards, whether or
    ''' not a match was found.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        If txtFind.Text = "" Then
            MessageBox.Show("You must type in the text you want to find.", "Find?", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            btnReplace.Enabled = False
            btnReplaceAll.Enabled = False
            btnFind.Enabled = False

            If Mode = "Notes" Then
                DoFindReplace(rtbNotes, txtFind.Text, chkMatchCase.Checked, chkMatchWord.Checked, "Find")
            Else
                DoFindReplace(tacCode, txtFind.Text, chkMatchCase.Checked, chkMatchWord.Checked, "Find")
            End If

            btnFind.Enabled = True
            btnReplace.Enabled = True
            btnReplaceAll.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Same flow as Find, but the match is also overwritten with txtReplace.Text.
    ''' </summary>
    Private Sub btnReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReplace.Click

        If txtFind.Text = "" Then
            MessageBox.Show("You must type in the text you want to find.", "Find?", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            btnReplace.Enabled = False
            btnReplaceAll.Enabled = False
            btnFind.Enabled = False

            If Mode = "Notes" Then
                DoFindReplace(rtbNotes, txtFind.Text, chkMatchCase.Checked, chkMatchWord.Checked, "Replace")
            Else
                DoFindReplace(tacCode, txtFind.Text, chkMatchCase.Checked, chkMatchWord.Checked, "Replace")
            End If

            btnFind.Enabled = True
            btnReplace.Enabled = True
            btnReplaceAll.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Replaces every occurrence in one call; the rewritten text keeps no selection of the replaced
    ''' matches.
    ''' </summary>
    Private Sub btnReplaceAll_Click(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs) Handles btnReplaceAll.Click

        If txtFind.Text = "" Then
            MessageBox.Show("You must type in the text you want to find.", "Find?", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            btnReplace.Enabled = False
            btnReplaceAll.Enabled = False
            btnFind.Enabled = False

            If Mode = "Notes" Then
                DoReplaceAll(rtbNotes, txtFind.Text, txtReplace.Text, _
                             chkMatchCase.Checked, chkMatchWord.Checked)
            Else
                DoReplaceAll(tacCode, txtFind.Text, txtReplace.Text, _
                             chkMatchCase.Checked, chkMatchWord.Checked)
            End If

            btnFind.Enabled = True
            btnReplace.Enabled = True
            btnReplaceAll.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' All three actions need search text, so they are enabled together exactly when txtFind is not
    ''' empty.
    ''' </summary>
    Private Sub txtFind_TextChanged(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs) Handles txtFind.TextChanged

        If txtFind.Text = "" Then
            btnFind.Enabled = False
            btnReplace.Enabled = False
            btnReplaceAll.Enabled = False
        Else
            btnFind.Enabled = True
            btnReplace.Enabled = True
            btnReplaceAll.Enabled = True
        End If

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

#End Region

#Region " Subs and Functions "

    ''' <summary>
    ''' Searches the RichTextBox with its own Find, wraps to the start once, selects the hit, and in
    ''' Replace mode overwrites it.
    ''' </summary>
    Private Sub DoFindReplace(ByVal txtBox As RichTextBox, _
                              ByVal SearchText As String, _
                              ByVal MatchCase As Boolean, _
                              ByVal WholeWord As Boolean, _
                              ByVal Mode As String)

        If SearchText Is Nothing Then Exit Sub

        Dim Index As Integer
        Dim Options As RichTextBoxFinds
        Dim Ex As Exception

        If MatchCase = True And WholeWord = True Then
            Options = RichTextBoxFinds.MatchCase Or RichTextBoxFinds.WholeWord
        ElseIf MatchCase = True Then
            Options = RichTextBoxFinds.MatchCase
        ElseIf WholeWord = True Then
            Options = RichTextBoxFinds.WholeWord
        Else
            Options = RichTextBoxFinds.None
        End If

        ' Replace searches from the selection start, so a match already selected by the last Find
        ' is the one replaced. Find starts one character later to step past it: with "abcabc" and
        ' 0..3 selected, Find returns 3, while Replace returns 0.
        If Mode = "Replace" Then
            Index = txtBox.Find(SearchText, rtbNotes.SelectionStart, Options)
        Else
            ' A start one past the end of the text makes Find throw; that is treated as no match
            ' so the search wraps.
            Try
                Index = txtBox.Find(SearchText, rtbNotes.SelectionStart + 1, Options)
            Catch Ex
                Index = -1
            End Try
        End If

        ' Wrap once to offset 0; the message appears only if the text has no match anywhere.
        If Index = -1 Then
            Index = txtBox.Find(SearchText, 0, Options)

            If Index = -1 Then
                MessageBox.Show("The specified text was not found.", "Find", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If

        ' Mono's RichTextBox.Find returns the match without selecting it.
        If Index <> -1 Then txtBox.Select(Index, SearchText.Length)

        If Index <> -1 AndAlso _
           Mode = "Replace" Then
            txtBox.SelectedText = txtReplace.Text
        End If

    End Sub

    ''' <summary>
    ''' Searches the editor text as a plain string from the caret, checking whole-word boundaries
    ''' itself and moving the caret past each rejected candidate until one passes or the end is
    ''' reached, then wraps once to the top.
    ''' </summary>
    Private Sub DoFindReplace(ByRef txtBox As ICSharpCode.TextEditor.TextEditorControl, _
                              ByVal SearchText As String, _
                              ByVal MatchCase As Boolean, _
                              ByVal WholeWord As Boolean, _
                              ByVal Mode As String)

        Dim Index As Integer
        Dim m As Match
        Dim regex As Regex = New Regex(WordCharacter, RegexOptions.Compiled)
        Dim iStart As Integer
        Dim iEnd As Integer
        Dim iWrapStart As Integer
        Dim iWrapEnd As Integer
        Dim bWrapped As Boolean
        Dim ex As Exception

        If SearchText Is Nothing Then Exit Sub

        ' Moving the caret back to the start of the current selection lets Replace find and
        ' overwrite the match that Find just selected.
        If Mode = "Replace" AndAlso txtBox.ActiveTextAreaControl.SelectionManager.SelectionCollection.Count > 0 Then
            txtBox.ActiveTextAreaControl.Caret.Position = txtBox.Document.OffsetToPosition(txtBox.ActiveTextAreaControl.SelectionManager.SelectionCollection(0).Offset)
        End If

        Do
            If MatchCase Then
                ' Case-insensitive mode upper-cases both strings and searches from the caret
                ' offset, so offsets are used as if they refer to the original text.
                Index = txtBox.Document.TextContent.IndexOf(SearchText, tacCode.ActiveTextAreaControl.Caret.Offset)
            Else
                Index = txtBox.Document.TextContent.ToUpper().IndexOf(SearchText.ToUpper(), tacCode.ActiveTextAreaControl.Caret.Offset)
            End If

            If Index = -1 Then
                ' A whole word is looked for once more from the top by the passes above, so a
                ' first match inside a longer word does not hide a later whole word.
                If WholeWord AndAlso Not bWrapped Then
                    bWrapped = True
                    txtBox.ActiveTextAreaControl.Caret.Position = txtBox.Document.OffsetToPosition(0)
                    Continue Do
                End If

                'Nothing after the caret, so start again at the top
                If MatchCase Then
                    Index = txtBox.Document.TextContent.IndexOf(SearchText, 0)
                Else
                    Index = txtBox.Document.TextContent.ToUpper().IndexOf(SearchText.ToUpper(), 0)
                End If

                ' Clamped so a failed search (-1) gives 0 and no offset passes the end of the
                ' document.
                iWrapStart = Math.Min(txtBox.Document.TextLength, Math.Max(0, Index))
                iWrapEnd = Math.Min(txtBox.Document.TextLength, iWrapStart + SearchText.Length)

                txtBox.ActiveTextAreaControl.Caret.Position = txtBox.Document.OffsetToPosition(iWrapEnd)

                ' Same boundary test as in the main loop, but a rejection here ends the search
                ' with the not-found message instead of looping.
                If WholeWord Then
                    If iWrapStart > 0 Then
                        m = regex.Match(txtBox.Document.TextContent.Substring(iWrapStart - 1, 1))
                        If m.Success Then
                            Index = -1
                        End If
                    End If

                    If Index <> -1 AndAlso iWrapEnd < txtBox.Document.TextLength Then
                        Try
                            ' The caret was just placed at iWrapEnd, so this reads the character
                            ' right after the match.
                            m = regex.Match(txtBox.Document.TextContent.Substring(tacCode.ActiveTextAreaControl.Caret.Offset, 1))
                            If m.Success Then
                                Index = -1
                            End If
                        Catch ex
                            Index = -1
                        End Try
                    End If
                End If

                If Index = -1 Then
                    MessageBox.Show("The specified text was not found.", "Find", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    txtBox.ActiveTextAreaControl.TextArea.SelectionManager.ClearSelection()
                    txtBox.ActiveTextAreaControl.TextArea.SelectionManager.SetSelection( _
                        New ICSharpCode.TextEditor.Document.DefaultSelection(txtBox.Document, _
                                                                             txtBox.Document.OffsetToPosition(iWrapStart), _
                                                                             txtBox.Document.OffsetToPosition(iWrapEnd)))
                    txtBox.Refresh()

                    ' The selection is removed and the replacement inserted at its start offset.
                    If Mode = "Replace" Then
                        txtBox.ActiveTextAreaControl.SelectionManager.RemoveSelectedText()
                        txtBox.Document.Insert(iWrapStart, txtReplace.Text)
                    End If
                End If

                ' The wrap path always ends the call, found or not, so the loop cannot wrap twice.
                Exit Sub
            End If

            ' iStart and iEnd bound the candidate match, clamped to the document length.
            iStart = Math.Min(txtBox.Document.TextLength, Math.Max(0, Index))
            iEnd = Math.Min(txtBox.Document.TextLength, iStart + SearchText.Length)

            ' The caret goes past each candidate, so a rejected one makes the next pass search
            ' from iEnd. This advances only because search text is non-empty, which the click
            ' handlers guarantee.
            txtBox.ActiveTextAreaControl.Caret.Position = txtBox.Document.OffsetToPosition(iEnd)

            ' With "cat concat cat" and search "cat", the hit at 7 has 'n' before it and is
            ' rejected; the caret moves to 10 and the next pass accepts 11..14 because a space
            ' precedes it and the text ends after it.
            If WholeWord Then
                If iStart > 0 Then
                    m = regex.Match(txtBox.Document.TextContent.Substring(iStart - 1, 1))
                    If m.Success Then
                        Index = -1
                    End If
                End If

                If Index <> -1 AndAlso iEnd < txtBox.Document.TextLength Then
                    m = regex.Match(txtBox.Document.TextContent.Substring(tacCode.ActiveTextAreaControl.Caret.Offset, 1))
                    If m.Success Then
                        Index = -1
                    End If
                End If
            End If
        Loop While Index = -1

        txtBox.ActiveTextAreaControl.TextArea.SelectionManager.ClearSelection()
        txtBox.ActiveTextAreaControl.TextArea.SelectionManager.SetSelection( _
            New ICSharpCode.TextEditor.Document.DefaultSelection(txtBox.Document, _
                                                                 txtBox.Document.OffsetToPosition(iStart), _
                                                                 txtBox.Document.OffsetToPosition(iEnd)))
        txtBox.Refresh()

        ' BeginUpdate and EndUpdate wrap the removal and insertion so the editor redraws once.
        If Mode = "Replace" Then
            txtBox.BeginUpdate()
            txtBox.ActiveTextAreaControl.SelectionManager.RemoveSelectedText()
            txtBox.Document.Insert(iStart, txtReplace.Text)
            txtBox.EndUpdate()
        End If

    End Sub

    ''' <summary>
    ''' Replaces every match in the RichTextBox one at a time with Find, moving forward from offset
    ''' 0.
    ''' </summary>
    Private Sub DoReplaceAll(ByRef txtBox As RichTextBox, _
                             ByVal SearchText As String, _
                             ByVal ReplaceText As String, _
                             ByVal MatchCase As Boolean, _
                             ByVal WholeWord As Boolean)

        Dim Index As Integer
        Dim LastIndex As Integer
        Dim Options As RichTextBoxFinds

        If SearchText Is Nothing Then Exit Sub

        Select Case True
            Case MatchCase And WholeWord
                Options = RichTextBoxFinds.MatchCase Or RichTextBoxFinds.WholeWord
            Case MatchCase
                Options = RichTextBoxFinds.MatchCase
            Case WholeWord
                Options = RichTextBoxFinds.WholeWord
            Case Else
                Options = RichTextBoxFinds.None
        End Select

        ' Starting at 0 makes the pass cover the whole text no matter where the caret was.
        rtbNotes.SelectionStart = 0

        Do
            ' After SelectedText is assigned the selection start sits after the inserted text, so
            ' each search starts beyond the previous replacement and does not match inside it.
            Index = txtBox.Find(SearchText, rtbNotes.SelectionStart, Options)

            If Index <= -1 Then Exit Do

            ' A match at an earlier position than the previous one stops the loop, as does Find
            ' returning -1.
            If Index >= LastIndex Then
                LastIndex = Index
                txtBox.Select(Index, SearchText.Length)
                txtBox.SelectedText = ReplaceText
            Else
                LastIndex = -1
            End If
        Loop While LastIndex > -1

    End Sub

    ''' <summary>
    ''' Builds one regular expression for the search text and applies it to the editor's whole text.
    ''' </summary>
    Private Sub DoReplaceAll(ByRef txtBox As ICSharpCode.TextEditor.TextEditorControl, _
                             ByVal SearchText As String, _
                             ByVal ReplaceText As String, _
                             ByVal MatchCase As Boolean, _
                             ByVal WholeWord As Boolean)

        ' Match Case and Match Whole Word hold as in Find, with the same word characters.
        ' Assigning Text replaces the whole document in one step.
        Dim pattern As String = Regex.Escape(SearchText)
        ' Escape treats the search text literally, so "a.b" matches only a dot. Whole word adds
        ' lookarounds, giving "(?<![A-Za-z0-9])cat(?![A-Za-z0-9])" for "cat".
        If WholeWord Then pattern = "(?<!" & WordCharacter & ")" & pattern & "(?!" & WordCharacter & ")"
        ' The evaluator returns ReplaceText as it is, so sequences like "$1" or "$&" in it are
        ' inserted literally instead of being read as substitutions.
        txtBox.Text = Regex.Replace(txtBox.Text, pattern, Function(m As Match) ReplaceText, If(MatchCase, RegexOptions.None, RegexOptions.IgnoreCase))
    End Sub

    ''' <summary>
    ''' F3 pressed as a key down or system key down runs the same handler as the Find button,
    ''' including its empty-text message; returning True stops further handling of the key, and
    ''' every other key goes to the base class.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, _
                                               ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Const WM_KEYDOWN As Integer = &H100
        Const WM_SYSKEYDOWN As Integer = &H104

        If msg.Msg = WM_KEYDOWN OrElse msg.Msg = WM_SYSKEYDOWN Then
            Select Case keyData
                Case Keys.F3
                    btnFind_Click(Me, Nothing)
                    Return True
            End Select
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

#End Region

End Class
