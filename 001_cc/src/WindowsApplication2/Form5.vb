' Shows the About window, loading the title, mb and logo images from the startup folder. It styles
' the close button from ccprefs.txt, displays the product version and opens a web page when the
' link is clicked. Preferences are read the same ten-line way as in the backup form, and only
' entries 0 and 7 are used here.
Imports System.IO
Namespace WindowsApplication2
Public Class Form5
    Dim prefs As String = Application.StartupPath + "\ccprefs.txt"
    ''' <summary>
    ''' Only slots 0 to 9 are filled from the file. Index 7 is the close-button colour as an ARGB
    ''' integer, and index 0 is its FlatStyle number.
    ''' </summary>
    Dim options(100) As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub Form5_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        abouttitle.Image = New Bitmap(Application.StartupPath + "/abouttitle.png")
        mbpic.Image = New Bitmap(Application.StartupPath + "/mb.png")
        logopic.Image = New Bitmap(Application.StartupPath + "/small.png")
        Try
            Dim j As Integer = 0
            Dim myreader As New IO.StreamReader(prefs)
            ' Stops after index 9, so any lines past the tenth are ignored.
            While j <= 9
                options(j) = myreader.ReadLine()
                j += 1
            End While

            myreader.Close()
        Catch myerror As System.Exception
            MsgBox(myerror.Message)
        End Try

        ' Runs even if the try block failed, converting whatever options holds at that point.
        closebutton.BackColor = Color.FromArgb(CInt(options(7)))
        closebutton.FlatStyle = CInt(options(0))
        version.Text = Application.ProductVersion
    End Sub

    Private Sub closebutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles closebutton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Process.Start given a URL lets the shell open it in the default browser.
    ''' </summary>
    Private Sub visitweb_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles visitweb.LinkClicked
        System.Diagnostics.Process.Start("http://www.brightleaf.example/")
    End Sub

End Class
End Namespace
