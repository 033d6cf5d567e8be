' Lists the code tables that have no CodeLink row for the current user, and returns the names the
' user picks. On load, a parameterised query runs through the shared gVariables connection,
' command and reader. Each row fills ListView1 with its name, last-open time and create time, and
' the first row is selected. OK or a double-click copies the selected names into ReturnValues,
' while Cancel leaves it empty.
Imports System.Data.Odbc

Public Class frmOpen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the picked table names. Only btnOK_Click adds to it and Cancel clears it, so an empty
    ''' list means no pick was made.
    ''' </summary>
    Dim _RetVal As New ArrayList

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

    Public ReadOnly Property ReturnValues() As ArrayList
        Get
            Return _RetVal
        End Get
    End Property

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Emptying the list here lets callers read an empty ReturnValues as a cancel.
        _RetVal.Clear()
        Me.Close()
    End Sub

    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        ' Runs the OK logic, so a double-click returns every selected row, not only the clicked
        ' one.
        btnOK_Click(Me, Nothing)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The focused row only gates the action; the names returned come from all selected rows.
        If ListView1.FocusedItem IsNot Nothing AndAlso ListView1.FocusedItem.SubItems(0).Text <> "" Then
            For i As Integer = 0 To ListView1.SelectedItems.Count - 1
                _RetVal.Add(ListView1.SelectedItems(i).Text)
            Next
            Me.Close()
            Return
        End If
        ' Reached when no row is focused or its name is empty; the form stays open.
        MessageBox.Show(Me, "Nothing Selected!")
    End Sub

    Private Sub frmOpen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With Me.ListView1.Columns
            .Add("Name", 108, HorizontalAlignment.Left)
            .Add("LastOpenTime", 142, HorizontalAlignment.Left)
        End With

        Me.ListView1.Columns.Add("CreateTime", 142, HorizontalAlignment.Left)

        'Fetch the records from the connection
        gVariables.OdbcComm = New OdbcCommand( _
                                    "SELECT TableName, bCheck, CreateTime, LastOpenTime" & _
                                    " FROM `CodeTable` WHERE NOT EXISTS(SELECT * FROM `CodeLink` WHERE " & _
                                    "TableName=CodeTable.TableName AND Username=?)", gVariables.OdbcConn)
        ' ODBC binds ? placeholders by position, so this parameter fills Username by its order,
        ' not by its name.
        gVariables.OdbcComm.Parameters.AddWithValue("@Username", gVariables.lUsername)

        gVariables.OdbcReader = gVariables.OdbcComm.ExecuteReader()
        Dim li As ListViewItem

        While gVariables.OdbcReader.Read
            ' The table name becomes the item text, which btnOK_Click returns.
            li = Me.ListView1.Items.Add(gVariables.OdbcReader("TableName").ToString)
            li.SubItems.Add(gVariables.OdbcReader("LastOpenTime").ToString)
            li.SubItems.Add(gVariables.OdbcReader("CreateTime").ToString)

            ' Rows whose bCheck converts to True are drawn in brown.
            If CBool(gVariables.OdbcReader("bCheck")) Then
                li.ForeColor = Color.Brown
            End If
            li.ImageIndex = 0
        End While

        gVariables.OdbcReader.Close()
        gVariables.OdbcComm.Dispose()

        ' With no rows, nothing is selected and btnOK keeps its designer state.
        If Me.ListView1.Items.Count > 0 Then
            Me.ListView1.Items(0).Selected = True
            btnOK.Enabled = True
        End If
    End Sub
End Class
