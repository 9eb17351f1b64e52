Imports System.IO
Namespace WindowsApplication2
''' <summary>
''' Preferences dialog. It edits the ten lines of ccprefs.txt in the order Form1's getPrefs reads:
''' 0 button FlatStyle, 1 label BorderStyle, 2 sort key, 3 to 8 the ARGB colours of the e-mail,
''' navigation, record-control, system and info buttons and of the labels.
''' </summary>
Public Class Form4
    Dim prefs As String = Application.StartupPath + "\ccprefs.txt"
    Dim options(100) As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Function ColourButtons() As Button()
        Return New Button() {emailclr, navclr, ctrlclr, sysclr, infoclr, txtclr}
    End Function

    Private Sub Form4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim j As Integer = 0
            Dim myreader As New IO.StreamReader(prefs)
            While j <= 9
                options(j) = myreader.ReadLine()
                j += 1
            End While
            myreader.Close()
        Catch myerror As System.Exception
            MsgBox(myerror.Message)
        End Try

        btnstyle.SelectedIndex = CInt(options(0))
        txtborder.SelectedIndex = CInt(options(1))
        orderby.SelectedItem = options(2)
        For j As Integer = 0 To 5
            ColourButtons(j).BackColor = Color.FromArgb(CInt(options(3 + j)))
        Next
    End Sub

    Private Sub colour_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles emailclr.Click, navclr.Click, ctrlclr.Click, sysclr.Click, infoclr.Click, txtclr.Click
        Dim picker As New ColorDialog
        picker.Color = sender.BackColor
        If picker.ShowDialog() = DialogResult.OK Then sender.BackColor = picker.Color
    End Sub

    Private Sub okbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okbutton.Click
        Dim prefout As New StreamWriter(prefs)
        prefout.WriteLine(btnstyle.SelectedIndex)
        prefout.WriteLine(txtborder.SelectedIndex)
        prefout.WriteLine(orderby.SelectedItem)
        For Each colour As Button In ColourButtons()
            prefout.WriteLine(colour.BackColor.ToArgb)
        Next
        prefout.WriteLine()
        prefout.Close()
        Me.Close()
    End Sub

    Private Sub closebutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles closebutton.Click
        Me.Close()
    End Sub
End Class
End Namespace
