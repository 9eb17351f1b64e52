Namespace WindowsApplication2
Partial Class Form4
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnstyle As System.Windows.Forms.ComboBox
    Friend WithEvents txtborder As System.Windows.Forms.ComboBox
    Friend WithEvents orderby As System.Windows.Forms.ComboBox
    Friend WithEvents emailclr As System.Windows.Forms.Button
    Friend WithEvents navclr As System.Windows.Forms.Button
    Friend WithEvents ctrlclr As System.Windows.Forms.Button
    Friend WithEvents sysclr As System.Windows.Forms.Button
    Friend WithEvents infoclr As System.Windows.Forms.Button
    Friend WithEvents txtclr As System.Windows.Forms.Button
    Friend WithEvents okbutton As System.Windows.Forms.Button
    Friend WithEvents closebutton As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnstyle = New System.Windows.Forms.ComboBox
        Me.txtborder = New System.Windows.Forms.ComboBox
        Me.orderby = New System.Windows.Forms.ComboBox
        Me.emailclr = New System.Windows.Forms.Button
        Me.navclr = New System.Windows.Forms.Button
        Me.ctrlclr = New System.Windows.Forms.Button
        Me.sysclr = New System.Windows.Forms.Button
        Me.infoclr = New System.Windows.Forms.Button
        Me.txtclr = New System.Windows.Forms.Button
        Me.okbutton = New System.Windows.Forms.Button
        Me.closebutton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'the three lists, their items in the order of the values they stand for
        '
        Me.btnstyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.btnstyle.Items.AddRange(New Object() {"Flat buttons", "Popup buttons", "Standard buttons", "System buttons"})
        Me.btnstyle.Location = New System.Drawing.Point(16, 16)
        Me.btnstyle.Name = "btnstyle"
        Me.btnstyle.Size = New System.Drawing.Size(200, 21)
        Me.txtborder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.txtborder.Items.AddRange(New Object() {"No label border", "Single label border", "3D label border"})
        Me.txtborder.Location = New System.Drawing.Point(16, 48)
        Me.txtborder.Name = "txtborder"
        Me.txtborder.Size = New System.Drawing.Size(200, 21)
        Me.orderby.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.orderby.Items.AddRange(New Object() {"dbfirst", "dblast", "dbspouse", "dbfamily"})
        Me.orderby.Location = New System.Drawing.Point(16, 80)
        Me.orderby.Name = "orderby"
        Me.orderby.Size = New System.Drawing.Size(200, 21)
        '
        'the six colour buttons
        '
        Me.emailclr.Location = New System.Drawing.Point(240, 16)
        Me.emailclr.Name = "emailclr"
        Me.emailclr.Text = "E-mail"
        Me.navclr.Location = New System.Drawing.Point(240, 48)
        Me.navclr.Name = "navclr"
        Me.navclr.Text = "Navigation"
        Me.ctrlclr.Location = New System.Drawing.Point(240, 80)
        Me.ctrlclr.Name = "ctrlclr"
        Me.ctrlclr.Text = "Records"
        Me.sysclr.Location = New System.Drawing.Point(328, 16)
        Me.sysclr.Name = "sysclr"
        Me.sysclr.Text = "System"
        Me.infoclr.Location = New System.Drawing.Point(328, 48)
        Me.infoclr.Name = "infoclr"
        Me.infoclr.Text = "Info"
        Me.txtclr.Location = New System.Drawing.Point(328, 80)
        Me.txtclr.Name = "txtclr"
        Me.txtclr.Text = "Labels"
        '
        'okbutton, closebutton
        '
        Me.okbutton.Location = New System.Drawing.Point(240, 120)
        Me.okbutton.Name = "okbutton"
        Me.okbutton.Text = "OK"
        Me.closebutton.Location = New System.Drawing.Point(328, 120)
        Me.closebutton.Name = "closebutton"
        Me.closebutton.Text = "Cancel"
        '
        'Form4
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(424, 160)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnstyle, Me.txtborder, Me.orderby, Me.emailclr, Me.navclr, Me.ctrlclr, Me.sysclr, Me.infoclr, Me.txtclr, Me.okbutton, Me.closebutton})
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form4"
        Me.Text = "Preferences"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
