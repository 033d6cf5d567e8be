' Lists the connection profiles stored under /CodeLib/ConnectionProfileList/item in a shared XML
' document and lets the user add, edit, delete, mark as default or open one. Every handler works
' on the module-level objDOC, objNode and objNodeList rather than on its own copy, and saves to
' xmlPath after each change. loadListview rebuilds the rows from the XML after any change and then
' re-syncs the button states. Opening a profile builds connString from that profile's node,
' updates ProfileName and sets DialogResult to OK, so a caller that showed this form as a dialog
' can read connString afterwards.
Imports System.Xml
Imports CodeLibMySQLVS.gVariables
Public Class frmConnMgr

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private _connString As String
    ''' <summary>
    ''' Stays Nothing until a profile is opened; the caller should read it only after an OK result.
    ''' </summary>
    Public ReadOnly Property connString() As String
        Get
            Return _connString
        End Get
    End Property

#Region "event handlers"
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Dim cf As New frmConn
        ' A new profile is shown selected after the reload, because frmConn reports the name it
        ' saved through ProfileName.
        If cf.ShowDialog = DialogResult.OK Then
            loadListview(cf.ProfileName)
        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is released here.
        cf.Dispose()
    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        ' btnEdit is enabled only while a row is selected, so item 0 exists; its first column
        ' holds the profile name.
        Dim ObjSub As ListViewItem.ListViewSubItemCollection = ListView1.SelectedItems.Item(0).SubItems
        Dim CF As New frmConn(ObjSub(0).Text)
        If CF.ShowDialog = DialogResult.OK Then
            loadListview(CF.ProfileName)
        End If
        CF.Dispose()

    End Sub

    Friend WithEvents imageList2 As System.Windows.Forms.ImageList  'define a new imageList control at run-time

    Private Sub frmConnMgr_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'define a new imageList control at run-time
        imageList2 = New ImageList()

        With imageList2
            ' choose a color depth for the images
            .ColorDepth = ColorDepth.Depth32Bit
            'set the images size
            .ImageSize = New Size(16, 16)
            'add images from our resources
            .Images.Add(My.Resources.DBconnect)
            .Images.Add(My.Resources.DBdisconnect)
            .Images.Add(My.Resources.Default_win32_shortcut)
            .TransparentColor = Color.Transparent
        End With  'add the .NET image list to the small image list of the ListView control
        ' Index 0 marks the currently open profile and index 1 marks every other profile in
        ' loadListview.
        ListView1.SmallImageList = imageList2

        'load the profile list
        loadListview()
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        ' Also called directly by loadListview with e = Nothing so the buttons match the selection
        ' after a reload.
        If Not ListView1.SelectedItems Is Nothing Then
            Select Case ListView1.SelectedItems.Count
                Case 0
                    btnEdit.Enabled = False
                    btnDelete.Enabled = False
                    btnOpen.Enabled = False
                    btnDefault.Enabled = False
                Case Else
                    btnEdit.Enabled = True
                    btnDelete.Enabled = True
                    btnOpen.Enabled = True
                    btnDefault.Enabled = True
            End Select
        Else
            btnEdit.Enabled = False
            btnDelete.Enabled = False
            btnOpen.Enabled = False
            btnDefault.Enabled = False
        End If
    End Sub

#End Region

    ''' <summary>
    ''' SelectName, when given, selects the row whose name matches exactly; with the default empty
    ''' value nothing is selected.
    ''' </summary>
    Private Sub loadListview(Optional ByVal SelectName As String = "")
        'load the profile list
        ListView1.BeginUpdate()
        ' Rows are rebuilt from the XML on each call, so the list always mirrors the document
        ' rather than earlier edits.
        objNodeList = objNode.SelectNodes("/CodeLib/ConnectionProfileList/item")
        ListView1.Items.Clear()
        For n As Integer = 0 To objNodeList.Count - 1
            ' Items whose name is blank or whitespace get no row.
            If objNodeList.Item(n).Attributes("name").InnerText.Trim = "" Then
                GoTo Nextn
            Else
                'Put the XmlNodes in the correct listview collumns.
                With ListView1.Items.Add(objNodeList(n).Attributes("name").InnerText)
                    .SubItems.Add(objNodeList(n)("ServerName").InnerText)
                    .SubItems.Add(objNodeList(n)("UserName").InnerText)

                    'select the requested profile
                    If SelectName <> "" Then
                        Select Case objNodeList(n).Attributes("name").InnerText = SelectName
                            Case True
                                .Selected = True
                        End Select
                    End If

                    'if the profile name is the same as the name of the open profile make it brown,
                    'otherwise make the profile name a light gray color, and a different icon
                    If ProfileName = objNodeList(n).Attributes("name").InnerText Then
                        .ForeColor = Color.Brown
                        .ImageIndex = 0
                    Else
                        .ForeColor = Color.Gray
                        .ImageIndex = 1
                    End If

                    ' The fourth column shows "Yes" only for the item flagged as default with
                    ' selected="1".
                    Select Case objNodeList(n).Attributes("selected").InnerText
                        Case "1"
                            .SubItems.Add("Yes")
                        Case Else
                            .SubItems.Add("")
                    End Select
                End With
            End If
Nextn:
        Next
        ' Clearing the items drops the selection, so the buttons are disabled unless SelectName
        ' matched a row.
        ListView1_SelectedIndexChanged(Me, Nothing)
        btnOpen.Focus()
        ListView1.EndUpdate()
    End Sub

    ''' <summary>
    ''' Wraps a value as an XPath string literal. O'Neil has no double quote, so it becomes
    ''' "O'Neil". a'b"c has both kinds of quote, so it becomes concat('a', "'", 'b"c').
    ''' </summary>
    Friend Shared Function QuoteXPath(ByVal value As String) As String
        If Not value.Contains("'") Then Return "'" & value & "'"
        If Not value.Contains("""") Then Return """" & value & """"
        Return "concat('" & value.Replace("'", "', ""'"", '") & "')"
    End Function

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim msg As String
        Dim Response As DialogResult
        msg = "Are you sure you want to delete " & Chr(13) & Chr(10)
        With ListView1
            msg = msg & .SelectedItems(0).SubItems.Item(0).Text & " Profile?"
        End With
        Response = MessageBox.Show(msg, "Confirm Profile Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)    ' Get user response.
        If Response <> DialogResult.Yes Then   ' User chose No.
            GoTo skipdel
        Else
            ' Every item with the selected name is removed, so duplicate names are deleted
            ' together.
            objNodeList = objNode.SelectNodes("/CodeLib/ConnectionProfileList/item" & "[@name=" & QuoteXPath(ListView1.SelectedItems(0).SubItems.Item(0).Text) & "]")
            For i As Integer = 0 To objNodeList.Count - 1
                Dim oldChild As XmlNode = objNodeList.Item(i)
                oldChild.ParentNode.RemoveChild(objNodeList(i))
            Next
            objDOC.Save(xmlPath)
        End If

        ' Reached only after Yes; the No path jumps past this, so the row stays.
        ListView1.SelectedItems.Item(0).Remove()
skipdel:
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        With ListView1.SelectedItems.Item(0).SubItems
            objNodeList = objNode.SelectNodes("/CodeLib/ConnectionProfileList/item" & "[@name=" & QuoteXPath(.Item(0).Text) & "]")
            If objNodeList.Count > 0 Then
                ' Server and user come from the node as stored; the password is kept encrypted in
                ' the XML and is decrypted here with AppKey.
                _connString = "DRIVER={MySQL ODBC 3.51 Driver};DATABASE=CodeLib;"
                _connString += "SERVER=" & objNodeList(0)("ServerName").InnerText & ";"
                _connString += "UID=" & objNodeList(0)("UserName").InnerText & ";"
                _connString += "PASSWORD=" & DecryptString(objNodeList(0)("Password").InnerText, AppKey) & ";"
                _connString += "OPTION=2091;"
                ProfileName = objNodeList(0).Attributes("name").InnerText
                ' Setting DialogResult on a modal form closes it and returns OK to the caller.
                Me.DialogResult = DialogResult.OK
            End If
        End With
    End Sub

    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        ' A double-click opens the row under the same rules as the Open button.
        btnOpen_Click(Me, Nothing)
    End Sub

    Private Sub btnDefault_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDefault.Click
        'toggle the default flag of the selected profile and clear all the others
        objNodeList = objNode.SelectNodes("/CodeLib/ConnectionProfileList/item")
        For i As Integer = 0 To objNodeList.Count - 1
            ' If the clicked profile is already the default, it toggles back to "0", which leaves
            ' no default; all other items are always cleared to "0".
            If ListView1.SelectedItems(0).SubItems(0).Text = objNodeList(i).Attributes("name").InnerText Then
                If objNodeList(i).Attributes("selected").InnerText = "1" Then
                    objNodeList(i).Attributes("selected").InnerText = "0"
                Else
                    objNodeList(i).Attributes("selected").InnerText = "1"
                End If
            Else
                objNodeList(i).Attributes("selected").InnerText = "0"
            End If
        Next
        objDOC.Save(xmlPath)

        'reload the list and select the row again
        With ListView1.SelectedItems(0).SubItems
            ' The reload clears the rows, so the name is read first and passed in to select the
            ' same profile again.
            loadListview(.Item(0).Text)
        End With
    End Sub
End Class
