Namespace WindowsApplication2
Partial Public Class Form2

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Holds preference lines by index; the load handler fills only indexes 0 through 9.
    ''' </summary>
    Dim options(100) As String
    Dim prefs As String = Application.StartupPath + "\ccprefs.txt"
    Dim infobtnclr As Integer

    Private Sub Form2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        helptitle.Image = New Bitmap(Application.StartupPath + "/helptitle.png")

        Try
            Dim x As Integer = 0
            Dim objReader As New System.IO.StreamReader(prefs)
            ' Reads the first ten lines of the preferences file in order, so each setting's
            ' meaning comes from its line position.
            Do While x <= 9

                options(x) = objReader.ReadLine()
                x += 1
            Loop
            objReader.Close()

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
        ' The eighth line (index 7) is read as an integer ARGB value for the OK button's
        ' background.
        okbutton.BackColor = Color.FromArgb(CInt(options(7)))
        ' The first line (index 0) is converted to an integer and applied as the button's
        ' FlatStyle.
        okbutton.FlatStyle = CInt(options(0))

        Dim readmePath As String
        readmePath = Application.StartupPath + "\readme.txt"


        Try
            Dim objReader As New System.IO.StreamReader(readmePath)
            RichTextBox1.Text = objReader.ReadToEnd()
            objReader.Close()
            ' Caret to the start keeps the text at the top.
            RichTextBox1.Select(0, 0)
        Catch ex As Exception
            ' Any failure to open or read the readme shows this message in the text box instead.
            RichTextBox1.Text = "Cannot Find README.TXT  Please backup your database and reinstall the program."
        End Try

    End Sub

    Private Sub okbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okbutton.Click
        Me.Close()
    End Sub
End Class
End Namespace
