Imports System.Reflection
Imports Mono.Data.Sqlite

''' <summary>
''' The address book works on the files beside the program (Application.StartupPath): each test
''' lays the shipped database and images there afresh, without ccprefs.txt.
''' </summary>
<Collection("forms")>
Public Class AddressBookTests
    ''' <summary>
    ''' Application.StartupPath is the folder that Form1, Form3, Form4 and Form6 read and write, so
    ''' every fixture file is laid there rather than left only in the test assembly's BaseDirectory.
    ''' </summary>
    Shared ReadOnly Home As String = Application.StartupPath

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test. Copying with
    ''' overwrite undoes edits left by earlier tests. Deleting ccprefs.txt and ccbackup.mdb makes
    ''' Form1 write default preferences and leaves Form6 with no backup. File.Delete does not throw
    ''' when the file is missing.
    ''' </summary>
    Public Sub New()
        For Each name As String In New String() {"dbdata.mdb", "title.png", "small.png", "helptitle.png", "abouttitle.png", "mb.png", "readme.txt"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), Path.Combine(Home, name), True)
        Next
        File.Delete(Path.Combine(Home, "ccprefs.txt"))
        File.Delete(Path.Combine(Home, "ccbackup.mdb"))
    End Sub

    ''' <summary>
    ''' Reflection calls the protected Control.OnClick, which runs the control's Click handlers as a
    ''' user click would, with no mouse input or focus needed.
    ''' </summary>
    Friend Shared Sub Click(ByVal button As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(button, New Object() {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Show is needed because the Load handler, where Form1 reads the database and the preferences,
    ''' runs only when the form is first shown.
    ''' </summary>
    Private Shared Function OpenBook() As Form1
        Dim book As New Form1
        book.Show()
        Return book
    End Function

    ''' <summary>
    ''' Opens its own SQLite connection, so it sees only what Form1 has written to the file.
    ''' ExecuteScalar returns the first column of the first row, and SQLite gives COUNT(*) as a
    ''' Long, hence 5L and 4L below.
    ''' </summary>
    Private Shared Function Query(ByVal sql As String) As Object
        Using db As New SqliteConnection("Data Source=" & Path.Combine(Home, "dbdata.mdb"))
            db.Open()
            Using cmd As New SqliteCommand(sql, db)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The fixture holds four records, Adams first and Young last in the default sort. First and
    ''' previous are disabled on record 1, and next and last on record 4.
    ''' </summary>
    <Fact>
    Public Sub BrowsingMovesTheCounterAndTheButtonStates()
        Dim book As Form1 = OpenBook()
        Assert.Equal("Now Viewing record 1 of 4", book.recordcounter.Text)
        Assert.Equal("Adams", book.lastname.Text)
        Assert.False(book.firstbutton.Enabled)
        Assert.False(book.prevbutton.Enabled)
        Click(book.nextbutton)
        Assert.Equal("Now Viewing record 2 of 4", book.recordcounter.Text)
        Assert.True(book.prevbutton.Enabled)
        Click(book.lastbutton)
        Assert.Equal("Now Viewing record 4 of 4", book.recordcounter.Text)
        Assert.Equal("Young", book.lastname.Text)
        Assert.False(book.nextbutton.Enabled)
        Assert.False(book.lastbutton.Enabled)
        Click(book.prevbutton)
        Click(book.firstbutton)
        Assert.Equal("Now Viewing record 1 of 4", book.recordcounter.Text)
        book.Close()
    End Sub

    <Fact>
    Public Sub EditAddDeleteAndSaveReachTheDatabase()
        Dim book As Form1 = OpenBook()
        Click(book.editbutton)
        Assert.False(book.city.ReadOnly)
        book.city.Text = "Denver"
        ' Leaving the box validates it, which writes its text into the bound row.
        book.ValidateChildren()
        Click(book.savebutton)
        Assert.True(book.city.ReadOnly)
        Assert.Equal("Denver", Query("SELECT cccity FROM ccdata WHERE cclast = 'Adams'"))

        ' The new row is in the file at once, before any Save, and it becomes record 1 of 5.
        Click(book.addbutton)
        Assert.Equal(5L, Query("SELECT COUNT(*) FROM ccdata"))
        Assert.Equal("Now Viewing record 1 of 5", book.recordcounter.Text)

        ' Deleting the last record (Young) leaves 4 of 4 on screen, but the row leaves the file
        ' only after Save.
        Click(book.lastbutton)
        Click(book.deletebutton)
        Assert.Equal("Now Viewing record 4 of 4", book.recordcounter.Text)
        Click(book.savebutton)
        Assert.Equal(4L, Query("SELECT COUNT(*) FROM ccdata"))
        Assert.Equal(0L, Query("SELECT COUNT(*) FROM ccdata WHERE cclast = 'Young'"))

        Click(book.clearbutton)
        Assert.Equal("", book.firstname.Text)
        Assert.False(book.savebutton.Enabled)
        book.Close()
    End Sub

    <Fact>
    Public Sub FileExitAsksToSaveAChangedBookThenClosesIt()
        Dim book As Form1 = OpenBook()
        Click(book.editbutton)
        ' Edit marks the book as changed, so menuexit asks first. MessageCaption closes the box,
        ' and the form must still end up disposed.
        Assert.Equal("Save before exit?", LicenceTests.MessageCaption(Sub() book.menuexit.PerformClick()))
        Assert.True(book.IsDisposed)
    End Sub

    <Fact>
    Public Sub GoFindsTheFamilyName()
        Dim book As Form1 = OpenBook()
        ' Go uses the last word of "Zoe Young" as the family name and lands on record 4.
        book.quickselect.Text = "Zoe Young"
        Click(book.gobutton)
        Assert.Equal("Zoe", book.firstname.Text)
        Assert.Equal("Now Viewing record 4 of 4", book.recordcounter.Text)
        book.Close()
    End Sub

    <Fact>
    Public Sub BackupAndRestoreCopyTheDatabaseFile()
        ' Started from another folder, the program still works on the files beside its exe.
        Environment.CurrentDirectory = Path.GetTempPath()
        OpenBook().Close()
        Dim backup As New Form3
        Click(backup.backupbutton)
        Assert.Equal(100, backup.copyprogress.Value)
        Assert.Equal(File.ReadAllBytes(Path.Combine(Home, "dbdata.mdb")), File.ReadAllBytes(Path.Combine(Home, "ccbackup.mdb")))

        ' Overwriting the database with text shows that the count of 4 below can only come from
        ' the restored backup.
        File.WriteAllText(Path.Combine(Home, "dbdata.mdb"), "damaged")
        Dim restore As New Form6
        Click(restore.restorebutton)
        Assert.Equal(100, restore.restoreprogress.Value)
        Assert.Equal(4L, Query("SELECT COUNT(*) FROM ccdata"))
    End Sub

    <Fact>
    Public Sub RestoreWithoutBackupIsRefused()
        ' The constructor deleted ccbackup.mdb, so there is nothing to restore from.
        Dim restore As New Form6
        Click(restore.restorebutton)
        Assert.False(restore.restorebutton.Enabled)
        Assert.StartsWith("You cannot restore", restore.restorelabel.Text)
    End Sub

    <Fact>
    Public Sub MissingPreferencesAreCreatedWithTheDefaults()
        OpenBook().Close()
        Dim lines() As String = File.ReadAllLines(Path.Combine(Home, "ccprefs.txt"))
        Assert.Equal(10, lines.Length)
        Assert.Equal("2", lines(0))
        Assert.Equal("dblast", lines(2))
        Assert.Equal(Color.LightBlue.ToArgb.ToString, lines(3))
    End Sub

    <Fact>
    Public Sub PreferencesAreWrittenByForm4AndAppliedByForm1()
        OpenBook().Close()
        Dim prefs As New Form4
        prefs.Show()
        prefs.btnstyle.SelectedIndex = FlatStyle.Flat
        prefs.txtborder.SelectedIndex = BorderStyle.Fixed3D
        prefs.orderby.SelectedItem = "dbspouse"
        prefs.navclr.BackColor = Color.Orange
        Click(prefs.okbutton)

        Dim lines() As String = File.ReadAllLines(Path.Combine(Home, "ccprefs.txt"))
        Assert.Equal(New String() {"0", "2", "dbspouse"}, lines.Take(3).ToArray())
        Assert.Equal(Color.Orange.ToArgb.ToString, lines(4))

        Dim book As Form1 = OpenBook()
        Assert.Equal(FlatStyle.Flat, book.nextbutton.FlatStyle)
        Assert.Equal(Color.Orange.ToArgb, book.nextbutton.BackColor.ToArgb)
        Assert.Equal(BorderStyle.Fixed3D, book.recordcounter.BorderStyle)
        ' Sorted by dbspouse, the last record's spouse is Jane.
        Click(book.lastbutton)
        Assert.Equal("Jane", book.spousename.Text)
        book.Close()
    End Sub
End Class
