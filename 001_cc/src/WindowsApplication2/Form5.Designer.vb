Namespace WindowsApplication2
Partial Class Form5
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
    Friend WithEvents logopic As System.Windows.Forms.PictureBox
    Friend WithEvents mbpic As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents version As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents closebutton As System.Windows.Forms.Button
    Friend WithEvents abouttitle As System.Windows.Forms.PictureBox
    Friend WithEvents visitweb As System.Windows.Forms.LinkLabel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form5))
        Me.logopic = New System.Windows.Forms.PictureBox
        Me.mbpic = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.version = New System.Windows.Forms.Label
        Me.abouttitle = New System.Windows.Forms.PictureBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.closebutton = New System.Windows.Forms.Button
        Me.visitweb = New System.Windows.Forms.LinkLabel
        Me.SuspendLayout()
        '
        'logopic
        '
        Me.logopic.Image = CType(resources.GetObject("logopic.Image"), System.Drawing.Image)
        Me.logopic.Location = New System.Drawing.Point(8, 8)
        Me.logopic.Name = "logopic"
        Me.logopic.Size = New System.Drawing.Size(64, 64)
        Me.logopic.TabIndex = 0
        Me.logopic.TabStop = False
        '
        'mbpic
        '
        Me.mbpic.Image = CType(resources.GetObject("mbpic.Image"), System.Drawing.Image)
        Me.mbpic.Location = New System.Drawing.Point(488, 8)
        Me.mbpic.Name = "mbpic"
        Me.mbpic.Size = New System.Drawing.Size(96, 56)
        Me.mbpic.TabIndex = 1
        Me.mbpic.TabStop = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(32, 96)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 23)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Product Version:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(392, 96)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(192, 23)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Copyright (c) 2005-2006 Brightleaf Software"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'version
        '
        Me.version.Location = New System.Drawing.Point(120, 96)
        Me.version.Name = "version"
        Me.version.TabIndex = 4
        Me.version.Text = "VersionInfo"
        Me.version.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'abouttitle
        '
        Me.abouttitle.Image = CType(resources.GetObject("abouttitle.Image"), System.Drawing.Image)
        Me.abouttitle.Location = New System.Drawing.Point(88, 16)
        Me.abouttitle.Name = "abouttitle"
        Me.abouttitle.Size = New System.Drawing.Size(384, 50)
        Me.abouttitle.TabIndex = 5
        Me.abouttitle.TabStop = False
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(64, 128)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(472, 16)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Further help with Contact Container can be reached by selecting ""Help"" from the ma" & _
            "in menu."
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'closebutton
        '
        Me.closebutton.Location = New System.Drawing.Point(256, 160)
        Me.closebutton.Name = "closebutton"
        Me.closebutton.TabIndex = 7
        Me.closebutton.Text = "OK"
        '
        'visitweb
        '
        Me.visitweb.Location = New System.Drawing.Point(480, 72)
        Me.visitweb.Name = "visitweb"
        Me.visitweb.Size = New System.Drawing.Size(112, 16)
        Me.visitweb.TabIndex = 8
        Me.visitweb.TabStop = True
        Me.visitweb.Text = "Visit Brightleaf Online"
        Me.visitweb.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Form5
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(600, 198)
        Me.Controls.Add(Me.visitweb)
        Me.Controls.Add(Me.closebutton)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.abouttitle)
        Me.Controls.Add(Me.version)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.mbpic)
        Me.Controls.Add(Me.logopic)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form5"
        Me.Text = "About Contact Container v.1.0"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
