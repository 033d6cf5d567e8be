' Hooks the Code Library add-in into the development environment through its extensibility and
' command interfaces. OnConnection stores the environment and add-in objects in gVariables and, at
' startup, registers a named command and adds a tagged icon button for it to the Standard command
' bar. When that command runs, Exec creates the contents tool window the first time, hosts the
' CodeLibMySQLVS user control in it and initializes it; after that it only shows the window.
' Shutdown and disconnection close the three tool windows, delete the command and dispose the
' control.
Imports Microsoft.Office.Core
Imports EnvDTE
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Reflection
Imports System.Diagnostics
Imports System.Runtime.InteropServices

''' <summary>
''' Derives from AxHost to reach its protected shared conversions between Image and the OLE picture
''' type; AxHost has no parameterless constructor, so the Friend constructor passes it a class id
''' string.
''' </summary>
Public Class ImageConverter
    Inherits System.Windows.Forms.AxHost

    Friend Sub New()
        MyBase.New("63109182-966B-4e3c-A8B2-8BC4A88D221C")
    End Sub
    Public Shared Function PictureDispToImage(ByVal disp As stdole.IPictureDisp) As Image
        PictureDispToImage = AxHost.GetPictureFromIPicture(disp)
    End Function
    ''' <summary>
    ''' Used by OnConnection to turn the composed bitmap into the picture a command bar button
    ''' takes.
    ''' </summary>
    Public Shared Function ImageToPictureDisp(ByVal img As Image) As stdole.IPictureDisp
        ImageToPictureDisp = CType(AxHost.GetIPictureDispFromPicture(img), stdole.IPictureDisp)
    End Function

End Class

<GuidAttribute("4ED61A74-D24D-4e4c-B037-C5D96355F5B2"), ProgId("CodeLibMySQLVS.Connect")> Public Class Connect
    Implements Extensibility.IDTExtensibility2
    Implements IDTCommandTarget

    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        gVariables.applicationObject = CType(application, _DTE)
        gVariables.addInInstance = CType(addInInst, AddIn)
        ' The command and button are set up only in the Startup and AfterStartup modes; other
        ' connect modes just store the two objects above.
        If connectMode = Extensibility.ext_ConnectMode.ext_cm_AfterStartup OrElse connectMode = Extensibility.ext_ConnectMode.ext_cm_Startup Then
            ' An empty array, passed to AddNamedCommand as its list of context GUIDs.
            Dim AllButtons(-1) As Object
            Dim objCmd As Command
            Dim objCmdBars As EnvDTE.Commands = gVariables.applicationObject.Commands
            Dim objBars As _CommandBars = gVariables.applicationObject.CommandBars
            ' Add the command to the menu
            Try
                Dim objBar As CommandBar = objBars.Item("Standard")
                Dim nControlCount As Integer = objBar.Controls.Count
                ' Look for a button marked by an earlier load
                Dim objCmdButton As CommandBarButton = CType(objBar.FindControl(Missing.Value, Missing.Value, "CodeLibMySQLVS", Missing.Value, Missing.Value), CommandBarButton)
                ' A button found by its tag means an earlier load already set it up, so nothing is
                ' added and no duplicate button appears.
                If objCmdButton Is Nothing Then
                    ' The environment prefixes the name with the add-in's ProgId, so the full
                    ' command name becomes "CodeLibMySQLVS.Connect.CodeLibMySQLVS", the string
                    ' Exec, QueryStatus and OnDisconnection match. The status flags are separate
                    ' bits, so adding them gives the same value as Or.
                    objCmd = objCmdBars.AddNamedCommand(gVariables.addInInstance, "CodeLibMySQLVS", "CodeLibMySQLVS", "Executes the command for Code Library", True, 0, AllButtons, vsCommandStatus.vsCommandStatusSupported + vsCommandStatus.vsCommandStatusEnabled)
                    ' Add button
                    Dim bm As New Bitmap(16, 16)
                    ' The 16 by 16 canvas is cleared to the control colour first, so any part the
                    ' resource image leaves undrawn matches the toolbar background.
                    Dim bmGraphics As Graphics = Graphics.FromImage(bm)
                    bmGraphics.Clear(SystemColors.Control)
                    ' Loads the bitmap from the resources embedded alongside Connect's type.
                    bmGraphics.DrawImage(New Bitmap(Me.GetType, "CodeLibMySQL.bmp"), 0, 0)
                    bmGraphics.Dispose()
                    objCmdButton = CType(objCmd.AddControl(objBar, nControlCount), CommandBarButton)
                    With objCmdButton
                        .Style = MsoButtonStyle.msoButtonIcon
                        .Picture = ImageConverter.ImageToPictureDisp(bm)
                    End With
                    ' Mark the button so we can find it later
                    objCmdButton.Tag = "CodeLibMySQLVS"
                    ' The canvas can be released once it has been converted to the button picture.
                    bm.Dispose()
                End If
            Catch e As Exception
                ' Don't add anything
            End Try
        End If
    End Sub

    Public Sub OnDisconnection(ByVal disconnectMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        Select Case disconnectMode
            ' The windows, command and control are torn down only when the host shuts down or the
            ' user unloads the add-in.
            Case Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Extensibility.ext_DisconnectMode.ext_dm_UserClosed
                If (ViewerWindow IsNot Nothing) Then
                    ViewerWindow.Close(vsSaveChanges.vsSaveChangesYes)
                End If

                If (SearchWindow IsNot Nothing) Then
                    SearchWindow.Close(vsSaveChanges.vsSaveChangesYes)
                End If

                If (ContentsWindow IsNot Nothing) Then
                    ContentsWindow.Close(vsSaveChanges.vsSaveChangesYes)
                End If

                Try
                    Dim cmds As EnvDTE.Commands = gVariables.applicationObject.Commands

                    Dim cmd As EnvDTE.Command

                    ' Looks the command up by the full name AddNamedCommand produced in
                    ' OnConnection.
                    cmd = cmds.Item("CodeLibMySQLVS.Connect.CodeLibMySQLVS", 1)
                    If cmd IsNot Nothing Then
                        Try
                            cmd.Delete()
                        Catch e As Exception
                        End Try
                        cmd = Nothing
                    End If

                    If (_CodeLibMySQLVS IsNot Nothing) Then
                        Try
                            _CodeLibMySQLVS.Dispose()
                        Catch e As Exception
                        End Try
                        _CodeLibMySQLVS = Nothing
                    End If
                Catch e As Exception
                Finally
                    GC.Collect() ' This is put here to force the deletion of any forms from the form collection used in the unmanaged dll.
                End Try
        End Select
        ' The window references are cleared in every disconnect mode, so a later Exec creates the
        ' contents window again.
        ViewerWindow = Nothing
        SearchWindow = Nothing
        ContentsWindow = Nothing
    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
    End Sub

    ''' <summary>
    ''' Closes the tool windows before disconnection and clears the references, so on a normal
    ''' shutdown OnDisconnection finds them Nothing and skips closing them again.
    ''' </summary>
    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
        If (ViewerWindow IsNot Nothing) Then
            ViewerWindow.Close(vsSaveChanges.vsSaveChangesYes)
        End If

        If (SearchWindow IsNot Nothing) Then
            SearchWindow.Close(vsSaveChanges.vsSaveChangesYes)
        End If

        If (ContentsWindow IsNot Nothing) Then
            ContentsWindow.Close(vsSaveChanges.vsSaveChangesYes)
        End If

        ViewerWindow = Nothing
        SearchWindow = Nothing
        ContentsWindow = Nothing
    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
    End Sub

    Public Sub Exec(ByVal commandName As String, ByVal executeOption As vsCommandExecOption, ByRef varIn As Object, ByRef varOut As Object, ByRef handled As Boolean) Implements IDTCommandTarget.Exec
        ' handled becomes True only for a default execution of this add-in's own command.
        handled = False
        If (executeOption = vsCommandExecOption.vsCommandExecOptionDoDefault) Then
            Select Case commandName
                Case "CodeLibMySQLVS.Connect.CodeLibMySQLVS"
                    If (ContentsWindow Is Nothing) Then
                        Dim o As Object = Nothing
                        Dim createFail As Boolean = False

                        ' Runs at most twice: a NotImplementedException on the first pass sets
                        ' createFail and retries once, and any other exception, or a second
                        ' NotImplementedException, shows a message and leaves with handled False.
                        Do
                            Try
                                Try
                                    ' CreateToolWindow returns the new host control through o,
                                    ' which the next steps cast to the host interface.
                                    ContentsWindow = gVariables.applicationObject.Windows.CreateToolWindow(gVariables.addInInstance, "VSUserControlHost.VSUserControlHostCtl", ContentsCaption, "{15C23011-A407-4fab-8EDE-25B509CD0F68}", o)
                                Catch ex As Exception
                                    ' Assembly not registered as COM control
                                    Dim p As New System.Diagnostics.Process()
                                    ' If creating the window throws, the host DLL is registered
                                    ' silently and the wait ensures registration has finished
                                    ' before the one retry below; if that retry fails too, the
                                    ' outer Catch blocks handle it.
                                    With p
                                        .StartInfo.FileName = "regsvr32"
                                        .StartInfo.Arguments = "/s VSUserControlHost.dll"
                                        .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                                        .Start()
                                        .WaitForExit()
                                        .Dispose()
                                    End With
                                    ContentsWindow = gVariables.applicationObject.Windows.CreateToolWindow(gVariables.addInInstance, "VSUserControlHost.VSUserControlHostCtl", ContentsCaption, "{15C23011-A407-4fab-8EDE-25B509CD0F68}", o)
                                End Try

                                ContentsWindow.Visible = True

                                Dim ucAddInHostCtl As VSUserControlHostLib.IVSUserControlHostCtl = CType(o, VSUserControlHostLib.IVSUserControlHostCtl)

                                ' o is reused: the host control now loads the CodeLibMySQLVS type
                                ' from this assembly's file and returns the hosted instance.
                                o = ucAddInHostCtl.HostUserControl(System.Reflection.Assembly.GetExecutingAssembly.Location, "CodeLibMySQLVS.CodeLibMySQLVS")

                                _CodeLibMySQLVS = CType(o, CodeLibMySQLVS)

                                ContentsWindow.Visible = True

                                ' InitControls runs only after the control is hosted and its
                                ' window is visible.
                                _CodeLibMySQLVS.InitControls()
                            Catch notImplEx As NotImplementedException
                                If Not createFail Then
                                    createFail = True
                                    Continue Do
                                End If
                                MessageBox.Show(notImplEx.ToString())
                                handled = False
                                Exit Sub
                            Catch hostEx As Exception
                                MessageBox.Show(hostEx.ToString())
                                handled = False
                                Exit Sub
                            End Try
                            ' Leaves the loop after a successful pass; without it the Do loop
                            ' would create the window again.
                            Exit Do
                        Loop
                    Else
                        ' The window already exists, so it is only shown again.
                        ContentsWindow.Visible = True
                    End If

                    handled = True
            End Select
        End If
    End Sub

    Public Sub QueryStatus(ByVal commandName As String, ByVal neededText As vsCommandStatusTextWanted, ByRef status As vsCommandStatus, ByRef commandText As Object) Implements IDTCommandTarget.QueryStatus
        ' The status is set only when no text is requested.
        If (neededText = vsCommandStatusTextWanted.vsCommandStatusTextWantedNone) Then
            Select Case commandName
                Case "CodeLibMySQLVS.Connect.CodeLibMySQLVS"
                    status = vsCommandStatus.vsCommandStatusEnabled
            End Select
            ' Supported is Or'ed in for every command name that reaches here, so this add-in's
            ' command reports Enabled plus Supported, and any other name keeps its incoming status
            ' with Supported added.
            status = status Or vsCommandStatus.vsCommandStatusSupported
        End If
    End Sub

    ''' <summary>
    ''' Adds the tool window to the main window's linked windows, but only when the main window has
    ''' a LinkedWindows collection and the tool window is not set to auto-hide.
    ''' </summary>
    Public Shared Sub LinkToMainWindow(ByVal toolWindow As Window, ByVal dte As _DTE)
        Dim w As Window = dte.MainWindow
        Dim links As LinkedWindows = w.LinkedWindows
        If (links IsNot Nothing) Then
            If toolWindow.AutoHides = False Then
                links.Add(toolWindow)
            End If
        End If
    End Sub

End Class
