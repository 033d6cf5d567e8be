Imports System.Drawing.Drawing2D

Public Class frmPassword
   Public Sub New(ByVal enterMode As Mode)
      MyBase.New()

      _Mode = Mode.SetupPass

      'This call is required by the Windows Form Designer.
      InitializeComponent()

      'Add any initialization after the InitializeComponent() call

      _Mode = enterMode
   End Sub

   Enum Mode
      SetupPass
      CheckPass
   End Enum

   Dim _Mode As Mode

   Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
      If _Mode = Mode.SetupPass Then
         Dim sPassword As String = tbNew.Text.Trim
         ' Both entries are trimmed, so leading and trailing spaces never count. On mismatch
         ' DialogResult stays unset and the dialog stays open.
         If Not sPassword = tbConfirm.Text.Trim Then
            tbNew.Clear()
            tbConfirm.Clear()
            MessageBox.Show("The password was not correctly confirmed." & vbNewLine _
             & vbNewLine & "Please ensure that the password and confirmation match exactly.", _
             "Password Protection", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tbNew.Focus()
         Else
            Me.DialogResult = DialogResult.OK
         End If
      Else
         ' CheckPass closes with OK without checking anything here.
         Me.DialogResult = DialogResult.OK
      End If
   End Sub

   Private Sub frmPassword_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      If Not _Mode = Mode.CheckPass Then 'handles form set up for Password setup
         lblPass.Text = "New password:"
         lblConfirm.Text = "Confirm password:"
         ' The AutoSize label resizes after its text changes, so the boxes sit 10 pixels past it.
         tbConfirm.Left = (lblConfirm.Left + lblConfirm.Width) + 10
         tbNew.Left = tbConfirm.Left
      Else 'set up for checking existing password
         lblPass.Text = "Password:"
         lblConfirm.Visible = False
         tbConfirm.Visible = False
         lblMsg.Visible = True
         ' Stacks below lblMsg: 8 + 26 + 10 puts lblPass at 44 and tbNew at 41.
         lblPass.Top = lblMsg.Top + lblMsg.Height + 10
         tbNew.Top = lblPass.Top - 3
         tbNew.Left = lblPass.Left + lblPass.Width + 3
         tbNew.Width += 30
      End If
   End Sub

   Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
      ' LinearGradientBrush throws on a zero-width or zero-height rectangle.
      If Me.DisplayRectangle.Height > 0 Then
         If Me.DisplayRectangle.Width > 0 Then
            Dim br As New LinearGradientBrush(Me.DisplayRectangle, Color.FromArgb(255, 230, 227, 210), Color.FromArgb(255, 255, 253, 240), LinearGradientMode.Vertical)
            pevent.Graphics.FillRectangle(br, Me.DisplayRectangle)
            br.Dispose()
         End If
      End If
   End Sub

   ''' <summary>
   ''' Enter confirms in tbConfirm, and in tbNew only when it is the one box (CheckPass), so in
   ''' SetupPass the match check waits for the confirmation. btnOK_Click never reads the Nothing
   ''' EventArgs.
   ''' </summary>
   Private Sub tbConfirm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
   Handles tbNew.KeyDown, tbConfirm.KeyDown
      Select Case e.KeyCode
         Case Keys.Enter
            If sender Is tbConfirm OrElse _Mode = Mode.CheckPass Then btnOK_Click(Me, Nothing)
      End Select
   End Sub
End Class
