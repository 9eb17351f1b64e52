Namespace WindowsApplication2
Partial Public Class Form2
    Inherits System.Windows.Forms.Form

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

    Friend WithEvents okbutton As System.Windows.Forms.Button
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents helptitle As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form2))
        Me.okbutton = New System.Windows.Forms.Button
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox
        Me.helptitle = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'okbutton
        '
        Me.okbutton.Location = New System.Drawing.Point(264, 392)
        Me.okbutton.Name = "okbutton"
        Me.okbutton.TabIndex = 0
        Me.okbutton.Text = "OK"
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Location = New System.Drawing.Point(24, 80)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ReadOnly = True
        Me.RichTextBox1.Size = New System.Drawing.Size(552, 288)
        Me.RichTextBox1.TabIndex = 1
        Me.RichTextBox1.Text = ""
        '
        'helptitle
        '
        Me.helptitle.Image = CType(resources.GetObject("helptitle.Image"), System.Drawing.Image)
        Me.helptitle.Location = New System.Drawing.Point(0, 8)
        Me.helptitle.Name = "helptitle"
        Me.helptitle.Size = New System.Drawing.Size(592, 56)
        Me.helptitle.TabIndex = 2
        Me.helptitle.TabStop = False
        '
        'Form2
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(600, 430)
        Me.Controls.Add(Me.helptitle)
        Me.Controls.Add(Me.RichTextBox1)
        Me.Controls.Add(Me.okbutton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form2"
        Me.Text = "Contact Container Help"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
