' Stand-in written for this project: starts the stand-in host (HostApplication) and runs its main
' window's message loop.
Namespace Host

    Public Module Program

        <STAThread()> _
        Public Sub Main()
            Application.EnableVisualStyles()
            Dim host As New HostApplication()
            Application.Run(host.MainForm)
        End Sub

    End Module

End Namespace
