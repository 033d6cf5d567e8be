' Test helpers: each test runs on its own STA thread with a timer that answers the dialogs the
' add-in shows; Db reaches the CodeLib database that setup-db.sh made; Session starts the
' stand-in host with a profile and logs in.
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Ui

    Private ReadOnly Answers As New List(Of KeyValuePair(Of String, Action(Of Form)))
    ''' <summary>The text of every message box shown, in order.</summary>
    Public ReadOnly Messages As New List(Of String)

    ''' <summary>
    ''' Runs body on a new STA thread while a timer answers the dialogs queued with Answer and
    ''' AnswerMessage. A message box with no answer queued is closed with its first button; any
    ''' other dialog left open fails the test.
    ''' </summary>
    Public Sub Run(ByVal body As Action)
        Dim failure As Exception = Nothing
        Dim th As New Thread(Sub()
                                 Dim tm As New System.Windows.Forms.Timer With {.Interval = 40}
                                 Dim waited As Integer = 0
                                 AddHandler tm.Tick, Sub() Answer(waited)
                                 tm.Start()
                                 Try
                                     body()
                                 Catch ex As Exception
                                     failure = ex
                                 Finally
                                     ' Dialogs that the add-in leaves undisposed are finalized while
                                     ' their owner is alive: Mono's finalizer fails on a disposed owner.
                                     GC.Collect()
                                     GC.WaitForPendingFinalizers()
                                     ' A failed test still closes its host, so the next starts clean.
                                     If Session.Current IsNot Nothing AndAlso Not Session.Current.IsShutDown Then Session.Current.Shutdown()
                                     Session.Current = Nothing
                                 End Try
                                 tm.Stop()
                             End Sub)
        th.SetApartmentState(ApartmentState.STA)
        Answers.Clear()
        Messages.Clear()
        th.Start()
        th.Join()
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
        Assert.Empty(Answers.Select(Function(a) a.Key))
    End Sub

    Private Sub Answer(ByRef waited As Integer)
        Dim top As Form = Nothing
        For Each f As Form In Application.OpenForms
            If f.Visible AndAlso f.Modal Then top = f
        Next
        If top Is Nothing Then Exit Sub
        Dim typeName As String = top.GetType.Name
        If typeName = "MessageBoxForm" AndAlso top.Tag Is Nothing Then
            top.Tag = "seen"
            Messages.Add(CStr(top.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(top)))
        End If
        If Answers.Count > 0 AndAlso Answers(0).Key = typeName Then
            Dim act As Action(Of Form) = Answers(0).Value
            Answers.RemoveAt(0)
            waited = 0
            ' Run from the message loop, so a dialog that the answer opens gets its own ticks.
            top.BeginInvoke(New MethodInvoker(Sub() act(top)))
        Else
            waited += 1
            If waited > 50 Then
                waited = 0
                If typeName <> "MessageBoxForm" Then Messages.Add("unanswered " & typeName)
                top.BeginInvoke(New MethodInvoker(Sub() ClickButton(top, Nothing)))
            End If
        End If
    End Sub

    ''' <summary>Answers the next modal dialog of type T with act.</summary>
    Public Sub Answer(Of T As Form)(ByVal act As Action(Of T))
        Answers.Add(New KeyValuePair(Of String, Action(Of Form))(GetType(T).Name, Sub(f) act(CType(f, T))))
    End Sub

    ''' <summary>Answers the next message box, or another dialog by its type's name, with a button.</summary>
    Public Sub AnswerMessage(ByVal button As String, Optional ByVal typeName As String = "MessageBoxForm")
        Answers.Add(New KeyValuePair(Of String, Action(Of Form))(typeName, Sub(f) ClickButton(f, button)))
    End Sub

    ''' <summary>Clicks the button with that text, or the first button, or closes the form.</summary>
    Public Sub ClickButton(ByVal f As Form, ByVal text As String)
        For Each c As Control In f.Controls
            If TypeOf c Is Button AndAlso (text Is Nothing OrElse c.Text.Replace("&", "") = text) Then
                CType(c, Button).PerformClick()
                Exit Sub
            End If
        Next
        f.Close()
    End Sub

    ''' <summary>Lets the queued events and dialogs run.</summary>
    Public Sub Pump(Optional ByVal times As Integer = 5)
        For i As Integer = 1 To times
            Application.DoEvents()
            Thread.Sleep(10)
        Next
    End Sub

    ''' <summary>Clicks a button of the contents control's toolbar, as the toolbar does.</summary>
    Public Sub ClickToolBar(ByVal ctl As Global.CodeLibMySQLVS.CodeLibMySQLVS, ByVal button As ToolBarButton)
        GetType(ToolBar).GetMethod("OnButtonClick", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(ctl.ToolBar1, New Object() {New ToolBarButtonClickEventArgs(button)})
    End Sub

    ''' <summary>Raises a control's protected event method, as a user's action does.</summary>
    Public Sub Raise(ByVal target As Object, ByVal method As String, ByVal e As EventArgs)
        Dim m As MethodInfo = Nothing
        Dim t As Type = target.GetType
        While m Is Nothing
            m = t.GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            t = t.BaseType
        End While
        m.Invoke(target, New Object() {e})
    End Sub

End Module

Friend Module Db

    Public Const ConnectionString As String = "DRIVER={MySQL ODBC 3.51 Driver};DATABASE=CodeLib;SERVER=localhost;UID=codelib;PASSWORD=codelib;OPTION=2091;"

    Public Function Exec(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using conn As New OdbcConnection(ConnectionString)
            conn.Open()
            Using cmd As New OdbcCommand(sql, conn)
                For Each v As Object In values
                    cmd.Parameters.AddWithValue("p" & cmd.Parameters.Count, v)
                Next
                If sql.StartsWith("SELECT") Then Return cmd.ExecuteScalar
                Return cmd.ExecuteNonQuery
            End Using
        End Using
    End Function

    ''' <summary>Makes an empty code table laid out as General, opened at start when bCheck.</summary>
    Public Sub NewTable(ByVal name As String, ByVal bCheck As Boolean)
        For Each part As String In New String() {"Items", "Files", "Links"}
            Exec("DROP TABLE IF EXISTS `" & part & name & "`")
            Exec("CREATE TABLE `" & part & name & "` LIKE `" & part & "General`")
        Next
        Exec("DELETE FROM CodeTable WHERE TableName = ?", name)
        Exec("INSERT INTO CodeTable (TableName, bCheck, CreateTime) VALUES (?, ?, NOW())", name, If(bCheck, 1, 0))
    End Sub

    Public Function AddItem(ByVal table As String, ByVal parentID As Integer, ByVal description As String, _
                            Optional ByVal bChild As Boolean = True, Optional ByVal notes As String = "", _
                            Optional ByVal code As String = "", Optional ByVal password As String = Nothing) As Integer
        Exec("INSERT INTO `Items" & table & "` (ParentID, Description, bChild, DateAdded, NotesText, Code, Password) VALUES (?, ?, ?, NOW(), ?, ?, ?)", _
             parentID, description, If(bChild, 1, 0), notes, code, If(password Is Nothing, CObj(DBNull.Value), EncryptString(password, AppKey)))
        Return CInt(Exec("SELECT MAX(ID) FROM `Items" & table & "`"))
    End Function

    Public Sub AddUser(ByVal name As String, ByVal password As String, ByVal rights As Integer)
        Exec("DELETE FROM CodeUsers WHERE Username = ?", name)
        Exec("INSERT INTO CodeUsers (Username, Password, Rights) VALUES (?, ?, ?)", name, EncryptString(password, AppKey), rights)
    End Sub

End Module

Friend Module Session

    Public Const CommandName As String = "CodeLibMySQLVS.Connect.CodeLibMySQLVS"
    Public Const User As String = "tester"
    Public Const Password As String = "secret"
    ''' <summary>The host of the running test.</summary>
    Public Current As Host.HostApplication

    ''' <summary>
    ''' Clears what other tests left: tables opened at start, saved state, profiles. The user
    ''' tester (read-write) is made anew.
    ''' </summary>
    Public Sub Reset(Optional ByVal defaultProfile As Boolean = True)
        Db.Exec("UPDATE CodeTable SET bCheck = 0")
        Db.Exec("DELETE FROM CodeLink")
        Db.AddUser(User, Password, Permit.ReadWrite)
        SaveSetting(AppName, "Settings", "SaveState", "False")
        Dim profiles As String = ""
        If defaultProfile Then
            profiles = "<item name=""Joe's"" selected=""1""><UserName>codelib</UserName><Password>" & _
                       EncryptString("codelib", AppKey) & "</Password><ServerName>localhost</ServerName></item>"
        End If
        IO.File.WriteAllText(xmlPath, "<?xml version=""1.0"" encoding=""utf-8""?><CodeLib><ConnectionProfileList>" & profiles & "</ConnectionProfileList></CodeLib>")
    End Sub

    ''' <summary>Queues the login dialog's answer.</summary>
    Public Sub AnswerLogin(Optional ByVal name As String = User, Optional ByVal pass As String = Password)
        Ui.Answer(Of frmLogin)(Sub(f)
                                   f.txtUsername.Text = name
                                   f.txtPassword.Text = pass
                                   f.btnOK.PerformClick()
                               End Sub)
    End Sub

    ''' <summary>Starts the host and runs the add-in's command, logging in as tester.</summary>
    Public Function Start() As Host.HostApplication
        Dim app As New Host.HostApplication()
        Current = app
        AnswerLogin()
        app.Click(CommandName)
        Ui.Pump()
        Return app
    End Function

    Public ReadOnly Property Contents() As Global.CodeLibMySQLVS.CodeLibMySQLVS
        Get
            Return gVariables._CodeLibMySQLVS
        End Get
    End Property

    ''' <summary>The tree node of an item, by table and ID.</summary>
    Public Function Node(ByVal table As String, ByVal id As Integer) As TreeNode
        Return CType(CType(collTabPages(table), ChildPage).CurNodeKeys(CStr(id)), TreeNode)
    End Function

End Module
