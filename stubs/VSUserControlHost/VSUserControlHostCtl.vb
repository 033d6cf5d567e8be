' Stand-in written for this project: the user control host that a tool window is created with
' (ProgId VSUserControlHost.VSUserControlHostCtl). The add-in asks it to load one of its own user
' controls by assembly path and full type name; it creates that control and fills itself with it.
Namespace VSUserControlHostLib

    Public Interface IVSUserControlHostCtl
        Function HostUserControl(ByVal assemblyPath As String, ByVal typeName As String) As Object
    End Interface

    <ProgId("VSUserControlHost.VSUserControlHostCtl")> _
    Public Class VSUserControlHostCtl
        Inherits UserControl
        Implements IVSUserControlHostCtl

        ''' <summary>
        ''' Loads the assembly from assemblyPath (an assembly already loaded from that path comes
        ''' back as it is, so its types are the caller's own), creates the control named by
        ''' typeName, docks it to fill this control and returns it.
        ''' </summary>
        Public Function HostUserControl(ByVal assemblyPath As String, ByVal typeName As String) As Object Implements IVSUserControlHostCtl.HostUserControl
            Dim ctl As Control = CType([Assembly].LoadFrom(assemblyPath).CreateInstance(typeName), Control)
            ctl.Dock = DockStyle.Fill
            Controls.Add(ctl)
            Return ctl
        End Function

    End Class

End Namespace
