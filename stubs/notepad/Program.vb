' Stand-in written for this project: the Notepad program that the add-in's View starts as
' "notepad.exe" with a file's path. It is a window that shows the text of that file, and nothing more.
Namespace Notepad

    Public Module Program

        <STAThread()> _
        Public Sub Main(ByVal args() As String)
            ' The path is passed unquoted, so a path with spaces arrives in parts.
            Dim file As String = String.Join(" ", args)
            Dim text As New TextBox With {.Multiline = True, .ReadOnly = True, .WordWrap = False, _
                                          .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, _
                                          .Text = IO.File.ReadAllText(file)}
            Dim window As New Form With {.Text = IO.Path.GetFileName(file) & " - Notepad", .Width = 640, .Height = 480}
            window.Controls.Add(text)
            Application.Run(window)
        End Sub

    End Module

End Namespace
