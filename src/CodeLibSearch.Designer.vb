Partial Class CodeLibSearch
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lvSearch = New System.Windows.Forms.ListView
        Me.ColumnHeader8 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader9 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader10 = New System.Windows.Forms.ColumnHeader
        Me.SuspendLayout()
        '
        'lvSearch
        '
        Me.lvSearch.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader8, Me.ColumnHeader9, Me.ColumnHeader10})
        Me.lvSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvSearch.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvSearch.FullRowSelect = True
        Me.lvSearch.GridLines = True
        Me.lvSearch.Location = New System.Drawing.Point(0, 0)
        Me.lvSearch.Name = "lvSearch"
        Me.lvSearch.Size = New System.Drawing.Size(462, 120)
        Me.lvSearch.TabIndex = 1
        Me.lvSearch.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Text = "Node"
        Me.ColumnHeader8.Width = 228
        '
        'ColumnHeader9
        '
        Me.ColumnHeader9.Text = "Database"
        '
        'ColumnHeader10
        '
        Me.ColumnHeader10.Text = "Date Added"
        Me.ColumnHeader10.Width = 150
        '
        'CodeLibSearch
        '
        Me.Controls.Add(Me.lvSearch)
        Me.Name = "ctlSearch"
        Me.Size = New System.Drawing.Size(462, 120)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvSearch As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader10 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader

End Class
