Namespace WindowsApplication2
Partial Class Form3
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents tasklabel As System.Windows.Forms.Label
    Friend WithEvents backupbutton As System.Windows.Forms.Button
    Friend WithEvents closebutton As System.Windows.Forms.Button
    Friend WithEvents copyprogress As System.Windows.Forms.ProgressBar
    Friend WithEvents logopic As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form3))
        Me.copyprogress = New System.Windows.Forms.ProgressBar
        Me.logopic = New System.Windows.Forms.PictureBox
        Me.tasklabel = New System.Windows.Forms.Label
        Me.backupbutton = New System.Windows.Forms.Button
        Me.closebutton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'copyprogress
        '
        Me.copyprogress.Location = New System.Drawing.Point(120, 56)
        Me.copyprogress.Name = "copyprogress"
        Me.copyprogress.Size = New System.Drawing.Size(328, 23)
        Me.copyprogress.TabIndex = 0
        '
        'logopic
        '
        Me.logopic.Image = CType(resources.GetObject("logopic.Image"), System.Drawing.Image)
        Me.logopic.Location = New System.Drawing.Point(24, 24)
        Me.logopic.Name = "logopic"
        Me.logopic.Size = New System.Drawing.Size(64, 64)
        Me.logopic.TabIndex = 1
        Me.logopic.TabStop = False
        '
        'tasklabel
        '
        Me.tasklabel.Location = New System.Drawing.Point(128, 16)
        Me.tasklabel.Name = "tasklabel"
        Me.tasklabel.Size = New System.Drawing.Size(312, 32)
        Me.tasklabel.TabIndex = 2
        Me.tasklabel.Text = "Click ""Backup"" to back up yoru database.  This text will change during the proces" & _
            "s."
        Me.tasklabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'backupbutton
        '
        Me.backupbutton.Location = New System.Drawing.Point(168, 96)
        Me.backupbutton.Name = "backupbutton"
        Me.backupbutton.TabIndex = 3
        Me.backupbutton.Text = "Backup"
        '
        'closebutton
        '
        Me.closebutton.Location = New System.Drawing.Point(328, 96)
        Me.closebutton.Name = "closebutton"
        Me.closebutton.TabIndex = 4
        Me.closebutton.Text = "OK"
        '
        'Form3
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(496, 134)
        Me.Controls.Add(Me.closebutton)
        Me.Controls.Add(Me.backupbutton)
        Me.Controls.Add(Me.tasklabel)
        Me.Controls.Add(Me.logopic)
        Me.Controls.Add(Me.copyprogress)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form3"
        Me.Text = "Backup The Database"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
