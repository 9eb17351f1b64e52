Namespace WindowsApplication2
Partial Public Class Form6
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
    Friend WithEvents restorebutton As System.Windows.Forms.Button
    Friend WithEvents closebutton As System.Windows.Forms.Button
    Friend WithEvents restorelabel As System.Windows.Forms.Label
    Friend WithEvents restoreprogress As System.Windows.Forms.ProgressBar
    Friend WithEvents logopic As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form6))
        Me.restoreprogress = New System.Windows.Forms.ProgressBar
        Me.logopic = New System.Windows.Forms.PictureBox
        Me.restorebutton = New System.Windows.Forms.Button
        Me.closebutton = New System.Windows.Forms.Button
        Me.restorelabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'restoreprogress
        '
        Me.restoreprogress.Location = New System.Drawing.Point(128, 64)
        Me.restoreprogress.Name = "restoreprogress"
        Me.restoreprogress.Size = New System.Drawing.Size(320, 23)
        Me.restoreprogress.TabIndex = 0
        '
        'logopic
        '
        Me.logopic.Image = CType(resources.GetObject("logopic.Image"), System.Drawing.Image)
        Me.logopic.Location = New System.Drawing.Point(24, 32)
        Me.logopic.Name = "logopic"
        Me.logopic.Size = New System.Drawing.Size(64, 72)
        Me.logopic.TabIndex = 1
        Me.logopic.TabStop = False
        '
        'restorebutton
        '
        Me.restorebutton.Location = New System.Drawing.Point(176, 104)
        Me.restorebutton.Name = "restorebutton"
        Me.restorebutton.TabIndex = 2
        Me.restorebutton.Text = "Restore"
        '
        'closebutton
        '
        Me.closebutton.Location = New System.Drawing.Point(336, 104)
        Me.closebutton.Name = "closebutton"
        Me.closebutton.TabIndex = 3
        Me.closebutton.Text = "OK"
        '
        'restorelabel
        '
        Me.restorelabel.Location = New System.Drawing.Point(136, 24)
        Me.restorelabel.Name = "restorelabel"
        Me.restorelabel.Size = New System.Drawing.Size(304, 32)
        Me.restorelabel.TabIndex = 4
        Me.restorelabel.Text = "Task already confirmed!  Click ""Restore"" to restore your database."
        Me.restorelabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Form6
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(496, 134)
        Me.Controls.Add(restorelabel)
        Me.Controls.Add(closebutton)
        Me.Controls.Add(restorebutton)
        Me.Controls.Add(logopic)
        Me.Controls.Add(restoreprogress)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form6"
        Me.Text = "Restore The Database"
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
End Namespace
