' Backs up the program's database by copying dbdata.mdb from the startup folder to ccbackup.mdb,
' with the copyprogress control showing how far the copy has got. On load it reads the first ten
' lines of ccprefs.txt into options. It then applies three of those entries to the two buttons as
' colours and a shared flat style.
Imports System.IO
Namespace WindowsApplication2
Public Class Form3
    Dim strSrcFile As String = Application.StartupPath + "\dbdata.mdb"
    Dim strDesFile As String = Application.StartupPath + "\ccbackup.mdb"
    ''' <summary>
    ''' One preference per line of ccprefs.txt goes here, but only indexes 0 to 9 are ever filled
    ''' and the rest stay Nothing.
    ''' </summary>
    Dim options(100) As String
    Dim prefs As String = Application.StartupPath + "\ccprefs.txt"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub closebutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles closebutton.Click
        Me.Close()
    End Sub



    Private Sub backupbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles backupbutton.Click
        CopyFileWithProgress(strSrcFile, strDesFile, copyprogress)
    End Sub

    Private Sub Form3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        logopic.Image = New Bitmap(Application.StartupPath + "/small.png")
        Try
            Dim j As Integer = 0
            Dim myreader As New IO.StreamReader(prefs)
            ' Reads exactly ten lines into indexes 0 through 9; if the file is shorter, ReadLine
            ' returns Nothing for each missing line.
            While j <= 9
                options(j) = myreader.ReadLine()
                j += 1
            End While

            myreader.Close()
        Catch myerror As System.Exception
            MsgBox(myerror.Message)
        End Try


        closebutton.BackColor = Color.FromArgb(CInt(options(7)))
        backupbutton.BackColor = Color.FromArgb(CInt(options(6)))
        closebutton.FlatStyle = CInt(options(0))
        backupbutton.FlatStyle = CInt(options(0))
    End Sub
End Class
End Namespace
