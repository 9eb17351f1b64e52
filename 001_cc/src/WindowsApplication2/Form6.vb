' Restores the contact database by copying a backup file over the live one, after asking the user
' to confirm. On load it reads ten lines of a preferences text file into an array and uses entries
' 0, 6 and 7 to style both buttons. The restore button copies the backup with a progress bar, or
' explains and disables itself when no backup exists.
Imports System.IO
Namespace WindowsApplication2
Partial Public Class Form6

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Dim strSrcFile As String = Application.StartupPath + "\ccbackup.mdb"
    Dim strDesFile As String = Application.StartupPath + "\dbdata.mdb"
    Dim prefs As String = Application.StartupPath + "\ccprefs.txt"
    Dim options(100) As String
    Private Sub Form6_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        logopic.Image = New Bitmap(Application.StartupPath + "/small.png")
        ' Style 4 shows Yes and No buttons; a No answer returns 7.
        Dim result As Integer = MsgBox("You will lose any new contacts added after last backup, do you want to procede?", 4 + 0, "WARNING")
        If result = 7 Then
            Me.Close()
        End If

        Try
            Dim i As Integer = 0
            Dim fs As New StreamReader(prefs)

            While i <= 9
                options(i) = fs.ReadLine
                i = i + 1
            End While
            fs.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ' Each color line holds an integer ARGB value that VB converts from text.
        closebutton.BackColor = System.Drawing.Color.FromArgb(options(7))
        restorebutton.BackColor = System.Drawing.Color.FromArgb(options(6))
        closebutton.FlatStyle = options(0)
        restorebutton.FlatStyle = options(0)
    End Sub

    Private Sub restorebutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles restorebutton.Click
        If IO.File.Exists(strSrcFile) Then
            CopyFileWithProgress(strSrcFile, strDesFile, restoreprogress)
        Else
            restorelabel.Text = "You cannot restore this database.  Either the database has never been backed up or the created backup file has been deleted."
            ' Disabling stops repeated attempts while this form stays open.
            restorebutton.Enabled = False
        End If
    End Sub

    Private Sub closebutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles closebutton.Click
        Me.Close()
    End Sub
End Class
End Namespace
