Imports System.Data.Odbc

Public Class frmLogin

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Looks the user up in CodeUsers over the open connection. An unknown user, a wrong
    ''' password or a disabled user keeps the dialog open; a good login sets the user's
    ''' globals, marks the user logged in and closes with OK.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The name is kept trimmed and lower-cased, as the control's Dispose writes it.
        Dim sUser As String = txtUsername.Text.Trim.ToLower
        Dim sPassword As String = ""
        Dim iRights As Integer
        Dim bFound As Boolean
        Try
            OdbcComm = New OdbcCommand("SELECT `Password`, `Rights` FROM `CodeUsers` WHERE `Username` = ?", OdbcConn)
            OdbcComm.Parameters.AddWithValue("Username", sUser)
            OdbcReader = OdbcComm.ExecuteReader
            bFound = OdbcReader.Read
            If bFound Then
                sPassword = OdbcReader("Password").ToString
                iRights = CInt(OdbcReader("Rights"))
            End If
            OdbcReader.Close()
            OdbcComm.Dispose()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        If Not bFound Then
            MessageBox.Show(Me, "Unknown user '" & sUser & "'.", "Login", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf sPassword <> EncryptString(txtPassword.Text, AppKey) Then
            MessageBox.Show(Me, "The password is incorrect.", "Login", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf (iRights And Permit.Disabled) = Permit.Disabled Then
            MessageBox.Show(Me, "The user '" & sUser & "' is disabled.", "Login", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            lUsername = sUser
            lPassword = txtPassword.Text
            lRights = iRights
            ReadWrite = ((iRights And Permit.ReadWrite) = Permit.ReadWrite)
            OdbcComm = New OdbcCommand("UPDATE `CodeUsers` SET `Logged` = 1, `Accessed` = ? WHERE `Username` = ?", OdbcConn)
            OdbcComm.Parameters.AddWithValue("Accessed", Date.Now)
            OdbcComm.Parameters.AddWithValue("Username", sUser)
            OdbcComm.ExecuteNonQuery()
            OdbcComm.Dispose()
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

End Class
