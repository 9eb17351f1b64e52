Namespace cc
''' <summary>
''' Shown when the licence service answers that the key belongs to another computer. Closing it
''' ends the program.
''' </summary>
Public Class badkey
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblMessage As New Label
    Friend WithEvents cmdClose As New Button

    Public Sub New()
        Me.Text = "Key Not Valid On This Computer"
        Me.ClientSize = New Size(360, 110)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        lblMessage.SetBounds(12, 12, 336, 50)
        lblMessage.Text = "The license key you entered is registered to another computer. Please contact support to move your license to this computer."
        cmdClose.SetBounds(272, 72, 76, 24)
        cmdClose.Text = "Close"
        Me.Controls.AddRange(New Control() {lblMessage, cmdClose})
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
End Namespace
