' Shows contact records from the ccdata table of a Jet database beside the executable, one record
' at a time, and lets the user browse, edit, add, delete and save them through a data adapter. At
' load it makes sure a ten-line preferences text file exists, reads it into style, sort and color
' fields, and applies them to the controls. It then fills a DataSet in the chosen sort order and
' binds each text box to one column. The navigation buttons and menu items move the shared binding
' position of the "table" member and then call Count, which refreshes the record counter and turns
' the first, previous, next and last controls on or off. The changed flag is set by edit, clear,
' add and delete, and the exit handler checks it before offering to save.
Imports System.Data.OleDb
Namespace WindowsApplication2
Public Class Form1
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' STAThread puts the main thread in a single-threaded apartment, which Windows Forms and its
    ''' COM-based parts expect. Application.Run shows Form1 and pumps messages until that form
    ''' closes.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New Form1)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region
#Region "Database Connection String "
    Dim DbConnCC As OleDbConnection = New OleDbConnection()
    Dim DbAdaptCC As New OleDbDataAdapter()
    Dim DbDataCC As New DataSet()
    Dim querySQL As String
    ''' <summary>
    ''' Jet 4.0 provider string for dbdata.mdb in the startup folder. The adapter built from it
    ''' opens and closes its own connection for each Fill and Update.
    ''' </summary>
    Dim connectString As String = "Provider= Microsoft.Jet.OLEDB.4.0;Data Source=" + Application.StartupPath + "\dbdata.mdb"
    Dim cm As CurrencyManager
    ''' <summary>
    ''' Records and Current change only inside Count. Current is one-based, so binding position 0
    ''' shows as record 1, and gobutton_Click uses both values as its loop bounds.
    ''' </summary>
    Dim Records As Integer
    Dim Current As Integer
    ''' <summary>
    ''' options receives lines read from the preferences file, and setnew holds the defaults written
    ''' when that file is missing. Each array has slots 0 to 100, but only indexes 0 to 9 are ever
    ''' touched.
    ''' </summary>
    Dim options(100) As String
    Dim setnew(100) As String
    ''' <summary>
    ''' 1 means the bound data may hold unsaved edits. savebutton_Click resets it to 0, and
    ''' exitbutton_Click reads it.
    ''' </summary>
    Dim changed As Integer = 0
    ''' <summary>
    ''' Class-level counter used only by the default-file write loop in Form1_Load. It is still 0
    ''' when that loop starts because getPrefs uses its own local i.
    ''' </summary>
    Dim i As Integer
    Dim prefs As String = Application.StartupPath + "\ccprefs.txt"
    ''' <summary>
    ''' btnstyle and txtborder hold the numeric values of FlatStyle and BorderStyle. They are
    ''' assigned straight to those enum properties through implicit conversion.
    ''' </summary>
    Dim btnstyle As Integer
    Dim txtborder As Integer
    Dim orderby As String
    ''' <summary>
    ''' These six fields hold ARGB integers for, in order: the email buttons, the navigation
    ''' buttons, the add/clear/delete/edit buttons, the save/restore/backup buttons, the exit/go
    ''' buttons, and the field labels.
    ''' </summary>
    Dim emailclrfrom As Integer
    Dim navclrfrom As Integer
    Dim ctrlclrfrom As Integer
    Dim sysclrfrom As Integer
    Dim infoclrfrom As Integer
    Dim txtclrfrom As Integer
#End Region
#Region " Private Subs "
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The title image is read from the startup folder. Windows path handling accepts the
        ' forward slash.
        Me.titlepic.Image = New Bitmap(Application.StartupPath + "/title.png")
        'Preferences Setup
        If System.IO.File.Exists(prefs) = False Then
            ' File.Create returns an open stream, which must be closed before a StreamWriter can
            ' open the same path.
            Dim prefstream As System.IO.FileStream = System.IO.File.Create(prefs)
            prefstream.Close()

            'We need the StreamWriter class to do text writing.
            Dim dbout As System.IO.StreamWriter

            'Defines the default color settings for the file.
            setnew(0) = 2
            ' Line layout: 0 is the button FlatStyle (2 = Standard), 1 is the label BorderStyle (1
            ' = FixedSingle), 2 is the sort key, and 3 to 8 are colors in the order getPrefs reads
            ' them. The numbers are stored as text because setnew is a String array.
            setnew(1) = 1
            setnew(2) = "dblast"
            ' ToArgb packs the color into one signed Integer, written as decimal text, and
            ' Color.FromArgb rebuilds the same color from it.
            setnew(3) = System.Drawing.Color.LightBlue.ToArgb
            setnew(4) = System.Drawing.Color.LightSteelBlue.ToArgb
            setnew(5) = System.Drawing.Color.LightGreen.ToArgb
            setnew(6) = System.Drawing.Color.Thistle.ToArgb
            setnew(7) = System.Drawing.Color.Lavender.ToArgb
            setnew(8) = System.Drawing.Color.Lavender.ToArgb

            'Write the preferences to the file.
            Try
                dbout = New System.IO.StreamWriter(prefs)
                ' i runs from 0 to 9, so ten lines are written. setnew(9) is never assigned, so
                ' the tenth line is empty, which keeps the count equal to the ten lines getPrefs
                ' reads.
                While i <= 9
                    dbout.WriteLine(setnew(i))
                    i = i + 1
                End While
                dbout.Close()
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
        'Initialization
        getPrefs()
        ' Order matters. getPrefs must fill orderby and the color fields before AssignNewPrefs and
        ' Connection use them. SpouseCheck needs the check box already bound to the first record,
        ' and Count needs the rows loaded.
        AssignNewPrefs()
        Connection()
        ReadOnlyOn()
        SpouseCheck()
        Count()
    End Sub
    ''' <summary>
    ''' Builds the sorted SELECT, fills the DataSet and binds the controls. It must run only once:
    ''' adding a second binding to an already bound property throws, and a second Fill would append
    ''' the rows again.
    ''' </summary>
    Private Sub Connection()
        Try
            If orderby = "dbfirst" Then
                querySQL = "SELECT * FROM ccdata ORDER BY ccfirst"
            ElseIf orderby = "dbspouse" Then
                querySQL = "SELECT * FROM ccdata ORDER BY ccspouse"
            ElseIf orderby = "dblast" Then
                querySQL = "SELECT * FROM ccdata ORDER BY cclast"
            ElseIf orderby = "dbfamily" Then
                querySQL = "SELECT * FROM ccdata ORDER BY ccfamily"
            Else
                querySQL = "SELECT * FROM ccdata ORDER BY cclast"
            End If
            DbConnCC = New OleDbConnection(connectString)
            DbAdaptCC = New OleDbDataAdapter(querySQL, connectString)
            ' Fill without a table name loads the rows into the default table named "Table". The
            ' "table.column" binding paths and BindingContext(DbDataCC, "table") address that
            ' table.
            DbAdaptCC.Fill(DbDataCC)
            cm = CType(BindingContext(DbDataCC), CurrencyManager)

            'ccspousecheck

            ckspouse.DataBindings.Add("Checked", DbDataCC, "table.ccspouseck")
            lastname.DataBindings.Add("text", DbDataCC, "table.cclast")
            firstname.DataBindings.Add("text", DbDataCC, "table.ccfirst")
            spousename.DataBindings.Add("text", DbDataCC, "table.ccspouse")
            familyname.DataBindings.Add("text", DbDataCC, "table.ccfamily")
            address.DataBindings.Add("text", DbDataCC, "table.ccaddress")
            city.DataBindings.Add("text", DbDataCC, "table.cccity")
            state.DataBindings.Add("text", DbDataCC, "table.ccstate")
            zipcode.DataBindings.Add("text", DbDataCC, "table.cczip")
            emailadd1.DataBindings.Add("text", DbDataCC, "table.ccemail1")
            emailadd2.DataBindings.Add("text", DbDataCC, "table.ccemail2")
            homephone.DataBindings.Add("text", DbDataCC, "table.cchphone")
            cellphone1.DataBindings.Add("text", DbDataCC, "table.cccphone1")
            cellphone2.DataBindings.Add("text", DbDataCC, "table.cccphone2")
            workphone.DataBindings.Add("text", DbDataCC, "table.ccwphone")
            ' The combo box is bound to the DataTable object itself rather than through the
            ' DataSet path, so it keeps its own position. Choosing an entry does not move the
            ' form's record; gobutton_Click searches for it. ccfamily supplies the shown text.
            quickselect.DataSource = DbDataCC.Tables(0)
            quickselect.DisplayMember = DbDataCC.Tables(0).Columns("ccfamily").ToString
        Catch oleDbExcep As OleDbException
            MsgBox(oleDbExcep.Message)
        Catch excptGenl As Exception
            MsgBox(excptGenl.Message)
        End Try
    End Sub
    Private Sub Count()
        Try
            Records = BindingContext(DbDataCC, "table").Count
            ' Position is zero-based and is -1 when there are no rows, so Current becomes 0 in
            ' that case.
            Current = BindingContext(DbDataCC, "table").Position + 1
            recordcounter.Text = ("Now Viewing record " + CStr(Current) + " of " + CStr(Records))
        Catch exception As Exception
            MsgBox(exception.Message)
        End Try
        'Utilized If/Then loops to disable buttons and move up and down the buttons.
        If Current = 1 Then
            firstbutton.Enabled = False
            prevbutton.Enabled = False
        Else
            firstbutton.Enabled = True
            prevbutton.Enabled = True
        End If
        If Current = Records Then
            nextbutton.Enabled = False
            lastbutton.Enabled = False
        Else
            nextbutton.Enabled = True
            lastbutton.Enabled = True
        End If
        ' The menu items follow the same rules as the buttons, so both routes stay in step.
        If Current = 1 Then
            menufirst.Enabled = False
            menuprev.Enabled = False
        Else
            menufirst.Enabled = True
            menuprev.Enabled = True
        End If
        If Current = Records Then
            menunext.Enabled = False
            menulast.Enabled = False
        Else
            menunext.Enabled = True
            menulast.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Rereads the file and reapplies styling only. The sort key is used only by Connection, which
    ''' runs at load, so a new sort order does not reorder the rows already loaded.
    ''' </summary>
    Public Sub RefreshPrefs()
        getPrefs()
        AssignNewPrefs()
    End Sub
    ''' <summary>
    ''' Locks all fourteen text boxes. ckspouse is not among them, so the check box stays clickable
    ''' and SpouseCheck still reacts to it.
    ''' </summary>
    Private Sub ReadOnlyOn()
        firstname.ReadOnly = True
        lastname.ReadOnly = True
        spousename.ReadOnly = True
        familyname.ReadOnly = True
        address.ReadOnly = True
        city.ReadOnly = True
        state.ReadOnly = True
        zipcode.ReadOnly = True
        emailadd1.ReadOnly = True
        emailadd2.ReadOnly = True
        homephone.ReadOnly = True
        cellphone1.ReadOnly = True
        cellphone2.ReadOnly = True
        workphone.ReadOnly = True
    End Sub
    ''' <summary>
    ''' Unlocks the same fourteen boxes. It is called by edit, clear and add so the bound fields can
    ''' be typed into.
    ''' </summary>
    Private Sub ReadOnlyOff()
        firstname.ReadOnly = False
        lastname.ReadOnly = False
        spousename.ReadOnly = False
        familyname.ReadOnly = False
        address.ReadOnly = False
        city.ReadOnly = False
        state.ReadOnly = False
        zipcode.ReadOnly = False
        emailadd1.ReadOnly = False
        emailadd2.ReadOnly = False
        homephone.ReadOnly = False
        cellphone1.ReadOnly = False
        cellphone2.ReadOnly = False
        workphone.ReadOnly = False
    End Sub
    Private Sub SpouseCheck()
        'Utilized an If/Then loop to enable/disable controls.
        If ckspouse.Checked = Nothing Then
            spousename.Visible = False
            emailadd2.Visible = False
            emailbutton2.Visible = False
            lblspouse.Visible = False
            lblspouse.BackColor = Color.White
            lblspouse.BorderStyle = BorderStyle.None
            lblemail2.Visible = False
            lblemail2.BorderStyle = BorderStyle.None
            lblemail2.BackColor = Color.White
        Else
            ' Setting Checked to the True it already has raises no CheckedChanged event, so this
            ' does not re-enter SpouseCheck.
            ckspouse.Checked = True	  'recheck to make checkmark appear
            spousename.Visible = True
            emailadd2.Visible = True
            emailbutton2.Visible = True
            lblspouse.Visible = True
            ' The labels were turned white above when the box was unchecked, so txtclrfrom and
            ' txtborder are reapplied here to match AssignNewPrefs.
            lblspouse.BackColor = Color.FromArgb(txtclrfrom)
            lblspouse.BorderStyle = txtborder
            lblemail2.Visible = True
            lblemail2.BorderStyle = txtborder
            lblemail2.BackColor = Color.FromArgb(txtclrfrom)
        End If
    End Sub
    Private Sub Save()
        Dim dbCB As OleDbCommandBuilder
        ' The command builder attaches to the adapter and supplies the insert, update and delete
        ' commands, derived from the SELECT, that Update needs.
        dbCB = New OleDbCommandBuilder(DbAdaptCC)
        ' Commits the values in the bound controls to the current row. Without this step, an edit
        ' still in progress on the current record would not be in the DataSet when Update runs.
        BindingContext(DbDataCC, "table").EndCurrentEdit()
        ' Update writes every added, modified and deleted row of "Table" back to ccdata.
        DbAdaptCC.Update(DbDataCC, "table")
        ReadOnlyOn()
    End Sub
    Private Sub Textbox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles firstname.TextChanged, lastname.TextChanged, _
        familyname.TextChanged, emailadd1.TextChanged, emailadd2.TextChanged
            ' And binds tighter than Or, and TextLength = Nothing compares with 0. Save is
            ' therefore disabled when the first name is empty, or when last and family are both
            ' empty. Example: first "Ann", last "", family "" disables it; first "Ann", last "Lee"
            ' enables it.
            If firstname.TextLength = Nothing Or lastname.TextLength = Nothing And _
            familyname.TextLength = Nothing Then savebutton.Enabled = False Else savebutton.Enabled = True
            ' An empty address box disables its mail button, so Process.Start never receives a
            ' bare "mailto:" from a button the user can click.
            If emailadd1.TextLength = Nothing Then emailbutton1.Enabled = False Else emailbutton1.Enabled = True
            If emailadd2.TextLength = Nothing Then emailbutton2.Enabled = False Else emailbutton2.Enabled = True
    End Sub
    Private Sub getPrefs()
        Try
            ' This local i hides the class field, so reading the file leaves the counter used by
            ' Form1_Load alone.
            Dim i As Integer = 0
            Dim prefstream As New System.IO.StreamReader(prefs)
            ' Reads the same ten lines Form1_Load writes. ReadLine returns Nothing past the end of
            ' a shorter file.
            While i <= 9
                options(i) = prefstream.ReadLine
                i = i + 1
            End While
            prefstream.Close()
        Catch prefexcept As Exception
            MsgBox(prefexcept.Message)
        End Try
        btnstyle = options(0)
        txtborder = options(1)
        orderby = options(2)
        emailclrfrom = options(3)
        navclrfrom = options(4)
        ctrlclrfrom = options(5)
        sysclrfrom = options(6)
        infoclrfrom = options(7)
        txtclrfrom = options(8)
    End Sub
    ''' <summary>
    ''' Pushes the preference fields onto the controls: button style and group color to each button,
    ''' then border style and text color to each field label and to the record counter.
    ''' </summary>
    Private Sub AssignNewPrefs()
        'Button Preferences
        emailbutton1.FlatStyle = btnstyle
        emailbutton2.FlatStyle = btnstyle
        firstbutton.FlatStyle = btnstyle
        prevbutton.FlatStyle = btnstyle
        nextbutton.FlatStyle = btnstyle
        lastbutton.FlatStyle = btnstyle
        addbutton.FlatStyle = btnstyle
        clearbutton.FlatStyle = btnstyle
        deletebutton.FlatStyle = btnstyle
        editbutton.FlatStyle = btnstyle
        savebutton.FlatStyle = btnstyle
        restorebutton.FlatStyle = btnstyle
        backupbutton.FlatStyle = btnstyle
        exitbutton.FlatStyle = btnstyle
        gobutton.FlatStyle = btnstyle
        ' Color.FromArgb turns the stored ARGB integer back into a color. The alpha byte travels
        ' with it, so a stored color keeps its opacity.
        emailbutton1.BackColor = Color.FromArgb(emailclrfrom)
        emailbutton2.BackColor = Color.FromArgb(emailclrfrom)
        firstbutton.BackColor = Color.FromArgb(navclrfrom)
        prevbutton.BackColor = Color.FromArgb(navclrfrom)
        nextbutton.BackColor = Color.FromArgb(navclrfrom)
        lastbutton.BackColor = Color.FromArgb(navclrfrom)
        addbutton.BackColor = Color.FromArgb(ctrlclrfrom)
        clearbutton.BackColor = Color.FromArgb(ctrlclrfrom)
        deletebutton.BackColor = Color.FromArgb(ctrlclrfrom)
        editbutton.BackColor = Color.FromArgb(ctrlclrfrom)
        savebutton.BackColor = Color.FromArgb(sysclrfrom)
        restorebutton.BackColor = Color.FromArgb(sysclrfrom)
        backupbutton.BackColor = Color.FromArgb(sysclrfrom)
        exitbutton.BackColor = Color.FromArgb(infoclrfrom)
        gobutton.BackColor = Color.FromArgb(infoclrfrom)
        'Text Effects
        lblfirst.BorderStyle = txtborder
        lblfirst.BackColor = Color.FromArgb(txtclrfrom)
        lbllast.BorderStyle = txtborder
        lbllast.BackColor = Color.FromArgb(txtclrfrom)
        ' lblspouse and lblemail2 are styled here even when hidden. SpouseCheck also overrides
        ' their colors whenever the check box changes.
        lblspouse.BorderStyle = txtborder
        lblspouse.BackColor = Color.FromArgb(txtclrfrom)
        lblfamily.BorderStyle = txtborder
        lblfamily.BackColor = Color.FromArgb(txtclrfrom)
        lbladdress.BorderStyle = txtborder
        lbladdress.BackColor = Color.FromArgb(txtclrfrom)
        lblcity.BorderStyle = txtborder
        lblcity.BackColor = Color.FromArgb(txtclrfrom)
        lblstate.BorderStyle = txtborder
        lblstate.BackColor = Color.FromArgb(txtclrfrom)
        lblzip.BorderStyle = txtborder
        lblzip.BackColor = Color.FromArgb(txtclrfrom)
        lblemail1.BorderStyle = txtborder
        lblemail1.BackColor = Color.FromArgb(txtclrfrom)
        lblemail2.BorderStyle = txtborder
        lblemail2.BackColor = Color.FromArgb(txtclrfrom)
        lblhphone.BorderStyle = txtborder
        lblhphone.BackColor = Color.FromArgb(txtclrfrom)
        lblcphone1.BorderStyle = txtborder
        lblcphone1.BackColor = Color.FromArgb(txtclrfrom)
        lblcphone2.BorderStyle = txtborder
        lblcphone2.BackColor = Color.FromArgb(txtclrfrom)
        lblwphone.BorderStyle = txtborder
        lblwphone.BackColor = Color.FromArgb(txtclrfrom)
        recordcounter.BorderStyle = txtborder
        recordcounter.BackColor = Color.FromArgb(txtclrfrom)
    End Sub
#End Region
#Region "-Button Controls-"
    Private Sub nextbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nextbutton.Click
        ' CurrencyManager clamps Position to the valid range, so pressing next on the last record
        ' leaves it there. ReadOnlyOn ends edit mode on every move, and Count refreshes the
        ' counter and buttons.
        BindingContext(DbDataCC, "table").Position = BindingContext(DbDataCC, "table").Position + 1
        ReadOnlyOn()
        Count()
    End Sub

    Private Sub prevbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles prevbutton.Click
        BindingContext(DbDataCC, "table").Position = BindingContext(DbDataCC, "table").Position - 1
        ReadOnlyOn()
        Count()
    End Sub

    Private Sub lastbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lastbutton.Click
        ' Count is one past the last index, so the clamp lands on index Count - 1, which is the
        ' last record.
        BindingContext(DbDataCC, "table").Position = BindingContext(DbDataCC, "table").Count
        ReadOnlyOn()
        Count()
    End Sub

    Private Sub firstbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles firstbutton.Click
        ' Index 0 is the first row in the ORDER BY order that Connection chose.
        BindingContext(DbDataCC, "table").Position = 0
        ReadOnlyOn()
        Count()
    End Sub
    Private Sub ckspouse_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckspouse.CheckedChanged
        ' Keeps the spouse fields' visibility in line with the check box, whether it changes from
        ' a click or from a record move through its binding.
        SpouseCheck()
    End Sub
    Private Sub editbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles editbutton.Click
        ' Only marks the data as possibly changed and unlocks the boxes. Nothing is written until
        ' Save.
        changed = 1
        ReadOnlyOff()
    End Sub
    Private Sub deletebutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles deletebutton.Click
        ' The guard skips RemoveAt when the table is empty. The removal touches only the DataSet
        ' until Save sends it to the database.
        If BindingContext(DbDataCC, "table").Count > 0 Then
            BindingContext(DbDataCC, "table").RemoveAt(BindingContext(DbDataCC, "table").Position)
            ReadOnlyOn()
            Count()
            changed = 1
        End If
    End Sub
    ''' <summary>
    ''' Blanks the controls bound to the current record. It creates no new row; that is done by
    ''' addbutton_Click.
    ''' </summary>
    Private Sub clearbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles clearbutton.Click
        'Clear all text elements and booleans
        ckspouse.Checked = False
        firstname.Text = ""
        lastname.Text = ""
        spousename.Text = ""
        familyname.Text = ""
        address.Text = ""
        city.Text = ""
        state.Text = ""
        zipcode.Text = ""
        emailadd1.Text = ""
        emailadd2.Text = ""
        homephone.Text = ""
        cellphone1.Text = ""
        cellphone2.Text = ""
        workphone.Text = ""
        ReadOnlyOff()
        changed = 1
    End Sub
    ''' <summary>
    ''' Adds a blank row and saves it at once. It then reloads so the new row takes its place in the
    ''' ORDER BY order, and unlocks the boxes so it can be filled in.
    ''' </summary>
    Private Sub addbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles addbutton.Click
        Dim newrow As DataRow
        Dim dbCB As OleDbCommandBuilder = New OleDbCommandBuilder(DbAdaptCC)
        newrow = DbDataCC.Tables("table").NewRow
        DbDataCC.Tables("table").Rows.Add(newrow)
        Save()
        ' Fill adds rows to the existing table, so the table is emptied first to avoid duplicating
        ' every record.
        DbDataCC.Clear()
        DbAdaptCC.Fill(DbDataCC)
        Count()
        ReadOnlyOff()
        changed = 1
    End Sub
    Private Sub savebutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles savebutton.Click
        Save()
        changed = 0
    End Sub
    ''' <summary>
    ''' Shared by the exit button and the exit menu item. The prompt appears only when changed is 1,
    ''' and choosing No closes without saving. Closing Form1 ends Application.Run and the program.
    ''' </summary>
    Private Sub exitbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles exitbutton.Click, menuexit.Click
        If changed = 1 Then
            Dim result As Integer = MsgBox("Do you want to save changes before you exit?", MsgBoxStyle.YesNo, "Save before exit?")
            If result = MsgBoxResult.Yes Then
                Save()
            End If
        End If
        Me.Close()
    End Sub
    Private Sub emailbutton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles emailbutton1.Click
        ' The mailto URI is handed to the shell, which opens the default mail program with this
        ' address filled in.
        Process.Start("mailto:" + emailadd1.Text)
    End Sub

    Private Sub emailbutton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles emailbutton2.Click
        Process.Start("mailto:" + emailadd2.Text)
    End Sub

    Private Sub helpmebutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim screen2 As New Form2
        screen2.Show()
    End Sub
    Private Sub aboutbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim splashscreen As New Form5
        splashscreen.Show()
    End Sub
    Private Sub gobutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gobutton.Click
        ' Linear search by family name. Example with 3 rows and no match: Count sets Current to 1,
        ' then 2, then 3. On the last pass Position + 1 is clamped to 2, and Current = Records = 3
        ' shows the message, so every row is compared first.
        BindingContext(DbDataCC, "table").Position = 0 'Resets position to start at top. 
        Do While Current <= Records
            ' Count must run before the comparison because it updates Current, which the loop
            ' condition and the end check read.
            Count()
            ' familyname shows the row at the current position, so a match leaves the form on that
            ' record with the counter and buttons already refreshed.
            If familyname.Text = quickselect.Text Then
                Exit Do
            End If
            'If not found record position is advanced 1
            BindingContext(DbDataCC, "table").Position = BindingContext(DbDataCC, "table").Position + 1
            If Current = Records Then
                MsgBox("Something went horribly wrong!  No record was found! This error should not happen.(chr(13))Please report this error so it can be corrected.")
                Exit Do
            End If
        Loop
    End Sub
    Private Sub backupbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles backupbutton.Click
        ' Form3 opens without a dialog, so the main form stays usable while it is shown.
        Dim screen3 As New Form3
        screen3.Show()
    End Sub

    Private Sub restorebutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles restorebutton.Click
        Dim screen6 As New Form6
        screen6.Show()
    End Sub
    
#End Region
#Region "Pop-Up Descriptions"
    ''' <summary>
    ''' Each mouse-enter handler writes a hint for the hovered field into helpbox. The text stays
    ''' there until another field is hovered.
    ''' </summary>
    Private Sub firstname_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles firstname.MouseEnter
        helpbox.Text = "Enter the primary contact's first name in this field."
    End Sub
    Private Sub spousename_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles spousename.MouseEnter
        ' The spouse hints are set only while those fields are visible, which SpouseCheck decides.
        If spousename.Visible = True Then helpbox.Text = "Enter the spouses name in this field. This is a required entry in order to save this contact."
    End Sub
    Private Sub lastname_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lastname.MouseEnter
        helpbox.Text = "Enter the last name (surname) of the contact or family.  This is a required entry in order to save this contact."
    End Sub

    Private Sub familyname_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles familyname.MouseEnter
        helpbox.Text = "Enter a unique name for this field. (e.g. Smith, John and Jane Or Jane Doe)" + _
        "This will help you later if you need to search for this contact."
    End Sub

    Private Sub address_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles address.MouseEnter
        helpbox.Text = "Enter the street address or P.O. Box for this contact.  Include Apartment number if applicable."
    End Sub

    Private Sub city_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles city.MouseEnter
        helpbox.Text = "Enter the city."
    End Sub

    Private Sub state_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles state.MouseEnter
        helpbox.Text = "Enter the contact's state of residence. The full name or 2 letter abbreviation is OK."
    End Sub
    Private Sub zipcop_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles zipcode.MouseEnter
        helpbox.Text = "Enter the five (12345) or 10 (12345-6789) digit zip code."
    End Sub
    Private Sub email1_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles emailadd1.MouseEnter
        helpbox.Text = "Enter the primary contact's e-mail address.  No information in this field will disable the e-mail button next to it."
    End Sub
    Private Sub dbemail2_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles emailadd2.MouseEnter
        If emailadd2.Visible = True Then helpbox.Text = "Enter the spouses e-mail address. No information in this field will disable the e-mail button next to it."
    End Sub
    Private Sub homephone_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles homephone.MouseEnter
        helpbox.Text = "Enter the 7 (123-4567) or 10 (123-456-7890) digit home phone number.  A text value of 'None' can be entered."
    End Sub
    Private Sub dbcellphone1_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cellphone1.MouseEnter
        helpbox.Text = "Enter 7 (123-4567) or 10 (123-456-7890) digit cell phone number.  A text value of 'None' can be entered."
    End Sub
    Private Sub cellphone2_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cellphone2.MouseEnter
        helpbox.Text = "Enter 7 (123-4567) or 10 (123-456-7890) digit cell phone number.  A text value of 'None' can be entered."
    End Sub
    Private Sub workphone_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles workphone.MouseEnter
        helpbox.Text = "Enter 7 (123-4567) or 10 (123-456-7890) digit cell phone number.  A text value of 'None' can be entered."
    End Sub
    ''' <summary>
    ''' The hint describes the two-step search: pick an entry in quickselect, then press GO, because
    ''' the combo box does not move the record on its own.
    ''' </summary>
    Private Sub dbcbquick_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles quickselect.MouseEnter
        helpbox.Text = "Select the family name to jump straight to that contact.  Press GO to advance to that record."
    End Sub
#End Region
#Region "Main Menu Event Handlers"
    ''' <summary>
    ''' Same as editbutton_Click.
    ''' </summary>
    Private Sub menuedit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuedit.Click
        changed = 1
        ReadOnlyOff()
    End Sub
    ''' <summary>
    ''' Same as clearbutton_Click: only the controls bound to the current record are blanked.
    ''' </summary>
    Private Sub menuclear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuclear.Click
        'Clear all text elements and booleans
        ckspouse.Checked = False
        firstname.Text = ""
        lastname.Text = ""
        spousename.Text = ""
        familyname.Text = ""
        address.Text = ""
        city.Text = ""
        state.Text = ""
        zipcode.Text = ""
        emailadd1.Text = ""
        emailadd2.Text = ""
        homephone.Text = ""
        cellphone1.Text = ""
        cellphone2.Text = ""
        workphone.Text = ""
        ReadOnlyOff()
        changed = 1
    End Sub
    ''' <summary>
    ''' Same guarded removal as deletebutton_Click.
    ''' </summary>
    Private Sub menudelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menudelete.Click
        If BindingContext(DbDataCC, "table").Count > 0 Then
            BindingContext(DbDataCC, "table").RemoveAt(BindingContext(DbDataCC, "table").Position)
            ReadOnlyOn()
            Count()
            changed = 1
        End If
    End Sub
    Private Sub menusave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menusave.Click
        ' Unlike savebutton_Click, this leaves changed as it is, so exiting afterwards can still
        ' show the save prompt.
        Save()
    End Sub
    Private Sub menubackup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menubackup.Click
        Dim screen3 As New Form3
        screen3.Show()
    End Sub
    Private Sub menurestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menurestore.Click
        Dim screen6 As New Form6
        screen6.Show()
    End Sub
    ''' <summary>
    ''' The menu navigation handlers repeat the button ones, including the clamp on previous, next
    ''' and last.
    ''' </summary>
    Private Sub menufirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menufirst.Click
        BindingContext(DbDataCC, "table").Position = 0
        ReadOnlyOn()
        Count()
    End Sub
    Private Sub menuprev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuprev.Click
        BindingContext(DbDataCC, "table").Position = BindingContext(DbDataCC, "table").Position - 1
        ReadOnlyOn()
        Count()
    End Sub
    Private Sub menunext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menunext.Click
        BindingContext(DbDataCC, "table").Position = BindingContext(DbDataCC, "table").Position + 1
        ReadOnlyOn()
        Count()
    End Sub
    Private Sub menulast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menulast.Click
        BindingContext(DbDataCC, "table").Position = BindingContext(DbDataCC, "table").Count
        ReadOnlyOn()
        Count()
    End Sub
    Private Sub menuhelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuhelp.Click
        Dim screen2 As New Form2
        screen2.Show()
    End Sub
    Private Sub menuabout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuabout.Click
        Dim splashscreen As New Form5
        splashscreen.Show()
    End Sub
    Private Sub menupref_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menupref.Click
        Dim preferences As New Form4
        ' ShowDialog returns only when the preferences window closes, so RefreshPrefs reads the
        ' file after that window is gone.
        preferences.ShowDialog()
        RefreshPrefs()
    End Sub

#End Region
End Class
End Namespace
