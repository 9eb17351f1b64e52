Namespace WindowsApplication2
Partial Class Form1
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.firstname = New System.Windows.Forms.TextBox
        Me.lastname = New System.Windows.Forms.TextBox
        Me.emailadd1 = New System.Windows.Forms.TextBox
        Me.ckspouse = New System.Windows.Forms.CheckBox
        Me.spousename = New System.Windows.Forms.TextBox
        Me.familyname = New System.Windows.Forms.TextBox
        Me.address = New System.Windows.Forms.TextBox
        Me.city = New System.Windows.Forms.TextBox
        Me.state = New System.Windows.Forms.TextBox
        Me.zipcode = New System.Windows.Forms.TextBox
        Me.emailadd2 = New System.Windows.Forms.TextBox
        Me.homephone = New System.Windows.Forms.TextBox
        Me.cellphone1 = New System.Windows.Forms.TextBox
        Me.cellphone2 = New System.Windows.Forms.TextBox
        Me.workphone = New System.Windows.Forms.TextBox
        Me.emailbutton1 = New System.Windows.Forms.Button
        Me.emailbutton2 = New System.Windows.Forms.Button
        Me.recordcounter = New System.Windows.Forms.Label
        Me.firstbutton = New System.Windows.Forms.Button
        Me.prevbutton = New System.Windows.Forms.Button
        Me.nextbutton = New System.Windows.Forms.Button
        Me.lastbutton = New System.Windows.Forms.Button
        Me.addbutton = New System.Windows.Forms.Button
        Me.deletebutton = New System.Windows.Forms.Button
        Me.clearbutton = New System.Windows.Forms.Button
        Me.editbutton = New System.Windows.Forms.Button
        Me.lblspouse = New System.Windows.Forms.Label
        Me.lblemail2 = New System.Windows.Forms.Label
        Me.ccmenu = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.menuedit = New System.Windows.Forms.MenuItem
        Me.menuclear = New System.Windows.Forms.MenuItem
        Me.menudelete = New System.Windows.Forms.MenuItem
        Me.menusave = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.menuexit = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.menubackup = New System.Windows.Forms.MenuItem
        Me.menurestore = New System.Windows.Forms.MenuItem
        Me.MenuItem15 = New System.Windows.Forms.MenuItem
        Me.menupref = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.menufirst = New System.Windows.Forms.MenuItem
        Me.menuprev = New System.Windows.Forms.MenuItem
        Me.menunext = New System.Windows.Forms.MenuItem
        Me.menulast = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.menuhelp = New System.Windows.Forms.MenuItem
        Me.menuabout = New System.Windows.Forms.MenuItem
        Me.savebutton = New System.Windows.Forms.Button
        Me.backupbutton = New System.Windows.Forms.Button
        Me.restorebutton = New System.Windows.Forms.Button
        Me.lblemail1 = New System.Windows.Forms.Label
        Me.lblhphone = New System.Windows.Forms.Label
        Me.lblcphone1 = New System.Windows.Forms.Label
        Me.lblcphone2 = New System.Windows.Forms.Label
        Me.lblwphone = New System.Windows.Forms.Label
        Me.lblfirst = New System.Windows.Forms.Label
        Me.lbllast = New System.Windows.Forms.Label
        Me.lblfamily = New System.Windows.Forms.Label
        Me.lbladdress = New System.Windows.Forms.Label
        Me.lblcity = New System.Windows.Forms.Label
        Me.lblstate = New System.Windows.Forms.Label
        Me.lblzip = New System.Windows.Forms.Label
        Me.exitbutton = New System.Windows.Forms.Button
        Me.helpbox = New System.Windows.Forms.RichTextBox
        Me.quickselect = New System.Windows.Forms.ComboBox
        Me.titlepic = New System.Windows.Forms.PictureBox
        Me.gobutton = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'firstname
        '
        Me.firstname.Location = New System.Drawing.Point(128, 72)
        Me.firstname.Name = "firstname"
        Me.firstname.Size = New System.Drawing.Size(200, 20)
        Me.firstname.TabIndex = 2
        Me.firstname.Text = ""
        '
        'lastname
        '
        Me.lastname.Location = New System.Drawing.Point(128, 104)
        Me.lastname.Name = "lastname"
        Me.lastname.Size = New System.Drawing.Size(200, 20)
        Me.lastname.TabIndex = 3
        Me.lastname.Text = ""
        '
        'emailadd1
        '
        Me.emailadd1.Location = New System.Drawing.Point(200, 32)
        Me.emailadd1.Name = "emailadd1"
        Me.emailadd1.Size = New System.Drawing.Size(176, 20)
        Me.emailadd1.TabIndex = 10
        Me.emailadd1.Text = ""
        '
        'ckspouse
        '
        Me.ckspouse.Location = New System.Drawing.Point(16, 32)
        Me.ckspouse.Name = "ckspouse"
        Me.ckspouse.Size = New System.Drawing.Size(192, 24)
        Me.ckspouse.TabIndex = 1
        Me.ckspouse.Text = "This Contact has a Spouse"
        '
        'spousename
        '
        Me.spousename.Location = New System.Drawing.Point(128, 136)
        Me.spousename.Name = "spousename"
        Me.spousename.Size = New System.Drawing.Size(200, 20)
        Me.spousename.TabIndex = 4
        Me.spousename.Text = ""
        '
        'familyname
        '
        Me.familyname.Location = New System.Drawing.Point(128, 168)
        Me.familyname.Name = "familyname"
        Me.familyname.Size = New System.Drawing.Size(200, 20)
        Me.familyname.TabIndex = 5
        Me.familyname.Text = ""
        '
        'address
        '
        Me.address.Location = New System.Drawing.Point(128, 24)
        Me.address.Name = "address"
        Me.address.Size = New System.Drawing.Size(200, 20)
        Me.address.TabIndex = 6
        Me.address.Text = ""
        '
        'city
        '
        Me.city.Location = New System.Drawing.Point(128, 56)
        Me.city.Name = "city"
        Me.city.Size = New System.Drawing.Size(200, 20)
        Me.city.TabIndex = 7
        Me.city.Text = ""
        '
        'state
        '
        Me.state.Location = New System.Drawing.Point(128, 88)
        Me.state.Name = "state"
        Me.state.Size = New System.Drawing.Size(200, 20)
        Me.state.TabIndex = 8
        Me.state.Text = ""
        '
        'zipcode
        '
        Me.zipcode.Location = New System.Drawing.Point(128, 120)
        Me.zipcode.Name = "zipcode"
        Me.zipcode.Size = New System.Drawing.Size(200, 20)
        Me.zipcode.TabIndex = 9
        Me.zipcode.Text = ""
        '
        'emailadd2
        '
        Me.emailadd2.Location = New System.Drawing.Point(200, 64)
        Me.emailadd2.Name = "emailadd2"
        Me.emailadd2.Size = New System.Drawing.Size(176, 20)
        Me.emailadd2.TabIndex = 11
        Me.emailadd2.Text = ""
        '
        'homephone
        '
        Me.homephone.Location = New System.Drawing.Point(120, 32)
        Me.homephone.Name = "homephone"
        Me.homephone.Size = New System.Drawing.Size(192, 20)
        Me.homephone.TabIndex = 12
        Me.homephone.Text = ""
        '
        'cellphone1
        '
        Me.cellphone1.Location = New System.Drawing.Point(120, 64)
        Me.cellphone1.Name = "cellphone1"
        Me.cellphone1.Size = New System.Drawing.Size(192, 20)
        Me.cellphone1.TabIndex = 13
        Me.cellphone1.Text = ""
        '
        'cellphone2
        '
        Me.cellphone2.Location = New System.Drawing.Point(120, 96)
        Me.cellphone2.Name = "cellphone2"
        Me.cellphone2.Size = New System.Drawing.Size(192, 20)
        Me.cellphone2.TabIndex = 14
        Me.cellphone2.Text = ""
        '
        'workphone
        '
        Me.workphone.Location = New System.Drawing.Point(120, 128)
        Me.workphone.Name = "workphone"
        Me.workphone.Size = New System.Drawing.Size(192, 20)
        Me.workphone.TabIndex = 15
        Me.workphone.Text = ""
        '
        'emailbutton1
        '
        Me.emailbutton1.BackColor = System.Drawing.Color.LightBlue
        Me.emailbutton1.Location = New System.Drawing.Point(8, 24)
        Me.emailbutton1.Name = "emailbutton1"
        Me.emailbutton1.TabIndex = 30
        Me.emailbutton1.Text = "E-Mail"
        '
        'emailbutton2
        '
        Me.emailbutton2.BackColor = System.Drawing.Color.LightBlue
        Me.emailbutton2.Location = New System.Drawing.Point(8, 64)
        Me.emailbutton2.Name = "emailbutton2"
        Me.emailbutton2.TabIndex = 31
        Me.emailbutton2.Text = "E-Mail"
        '
        'recordcounter
        '
        Me.recordcounter.BackColor = System.Drawing.Color.Lavender
        Me.recordcounter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.recordcounter.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.recordcounter.Location = New System.Drawing.Point(472, 432)
        Me.recordcounter.Name = "recordcounter"
        Me.recordcounter.Size = New System.Drawing.Size(200, 24)
        Me.recordcounter.TabIndex = 0
        Me.recordcounter.Text = "Record Counter"
        Me.recordcounter.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'firstbutton
        '
        Me.firstbutton.BackColor = System.Drawing.Color.LightSteelBlue
        Me.firstbutton.Location = New System.Drawing.Point(296, 504)
        Me.firstbutton.Name = "firstbutton"
        Me.firstbutton.TabIndex = 20
        Me.firstbutton.Text = "First"
        '
        'prevbutton
        '
        Me.prevbutton.BackColor = System.Drawing.Color.LightSteelBlue
        Me.prevbutton.Location = New System.Drawing.Point(376, 504)
        Me.prevbutton.Name = "prevbutton"
        Me.prevbutton.TabIndex = 21
        Me.prevbutton.Text = "Previous"
        '
        'nextbutton
        '
        Me.nextbutton.BackColor = System.Drawing.Color.LightSteelBlue
        Me.nextbutton.Location = New System.Drawing.Point(456, 504)
        Me.nextbutton.Name = "nextbutton"
        Me.nextbutton.TabIndex = 22
        Me.nextbutton.Text = "Next"
        '
        'lastbutton
        '
        Me.lastbutton.BackColor = System.Drawing.Color.LightSteelBlue
        Me.lastbutton.Location = New System.Drawing.Point(536, 504)
        Me.lastbutton.Name = "lastbutton"
        Me.lastbutton.TabIndex = 23
        Me.lastbutton.Text = "Last"
        '
        'addbutton
        '
        Me.addbutton.BackColor = System.Drawing.Color.LightGreen
        Me.addbutton.Location = New System.Drawing.Point(296, 472)
        Me.addbutton.Name = "addbutton"
        Me.addbutton.TabIndex = 16
        Me.addbutton.Text = "Add"
        '
        'deletebutton
        '
        Me.deletebutton.BackColor = System.Drawing.Color.LightGreen
        Me.deletebutton.Location = New System.Drawing.Point(376, 472)
        Me.deletebutton.Name = "deletebutton"
        Me.deletebutton.TabIndex = 17
        Me.deletebutton.Text = "Delete"
        '
        'clearbutton
        '
        Me.clearbutton.BackColor = System.Drawing.Color.LightGreen
        Me.clearbutton.Location = New System.Drawing.Point(456, 472)
        Me.clearbutton.Name = "clearbutton"
        Me.clearbutton.TabIndex = 18
        Me.clearbutton.Text = "Clear"
        '
        'editbutton
        '
        Me.editbutton.BackColor = System.Drawing.Color.LightGreen
        Me.editbutton.Location = New System.Drawing.Point(536, 472)
        Me.editbutton.Name = "editbutton"
        Me.editbutton.TabIndex = 19
        Me.editbutton.Text = "Edit"
        '
        'lblspouse
        '
        Me.lblspouse.BackColor = System.Drawing.Color.Lavender
        Me.lblspouse.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblspouse.Location = New System.Drawing.Point(8, 136)
        Me.lblspouse.Name = "lblspouse"
        Me.lblspouse.Size = New System.Drawing.Size(104, 16)
        Me.lblspouse.TabIndex = 0
        Me.lblspouse.Text = "Spouses Name"
        Me.lblspouse.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblemail2
        '
        Me.lblemail2.BackColor = System.Drawing.Color.Lavender
        Me.lblemail2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblemail2.Location = New System.Drawing.Point(88, 64)
        Me.lblemail2.Name = "lblemail2"
        Me.lblemail2.Size = New System.Drawing.Size(100, 16)
        Me.lblemail2.TabIndex = 0
        Me.lblemail2.Text = "Spouse's E-mail"
        Me.lblemail2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ccmenu
        '
        Me.ccmenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem2, Me.MenuItem3, Me.MenuItem10})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuedit, Me.menuclear, Me.menudelete, Me.menusave, Me.MenuItem5, Me.menuexit})
        Me.MenuItem1.Text = "&File"
        '
        'menuedit
        '
        Me.menuedit.Index = 0
        Me.menuedit.Text = "&Edit"
        '
        'menuclear
        '
        Me.menuclear.Index = 1
        Me.menuclear.Text = "&Clear"
        '
        'menudelete
        '
        Me.menudelete.Index = 2
        Me.menudelete.Text = "&Delete"
        '
        'menusave
        '
        Me.menusave.Index = 3
        Me.menusave.Text = "&Save"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 4
        Me.MenuItem5.Text = "-"
        '
        'menuexit
        '
        Me.menuexit.Index = 5
        Me.menuexit.Text = "E&xit"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menubackup, Me.menurestore, Me.MenuItem15, Me.menupref})
        Me.MenuItem2.Text = "&Tools"
        '
        'menubackup
        '
        Me.menubackup.Index = 0
        Me.menubackup.Text = "&Backup Database"
        '
        'menurestore
        '
        Me.menurestore.Index = 1
        Me.menurestore.Text = "&Restore Database"
        '
        'MenuItem15
        '
        Me.MenuItem15.Index = 2
        Me.MenuItem15.Text = "-"
        '
        'menupref
        '
        Me.menupref.Index = 3
        Me.menupref.Text = "&Preferences"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 2
        Me.MenuItem3.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menufirst, Me.menuprev, Me.menunext, Me.menulast})
        Me.MenuItem3.Text = "&Navigation"
        '
        'menufirst
        '
        Me.menufirst.Index = 0
        Me.menufirst.Text = "&First Record"
        '
        'menuprev
        '
        Me.menuprev.Index = 1
        Me.menuprev.Text = "&Previous Record"
        '
        'menunext
        '
        Me.menunext.Index = 2
        Me.menunext.Text = "&Next record"
        '
        'menulast
        '
        Me.menulast.Index = 3
        Me.menulast.Text = "&Last Record"
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 3
        Me.MenuItem10.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuhelp, Me.menuabout})
        Me.MenuItem10.Text = "&Help"
        '
        'menuhelp
        '
        Me.menuhelp.Index = 0
        Me.menuhelp.Text = "&Help"
        '
        'menuabout
        '
        Me.menuabout.Index = 1
        Me.menuabout.Text = "&About"
        '
        'savebutton
        '
        Me.savebutton.BackColor = System.Drawing.Color.Thistle
        Me.savebutton.Location = New System.Drawing.Point(616, 504)
        Me.savebutton.Name = "savebutton"
        Me.savebutton.TabIndex = 24
        Me.savebutton.Text = "Save"
        '
        'backupbutton
        '
        Me.backupbutton.BackColor = System.Drawing.Color.Thistle
        Me.backupbutton.Location = New System.Drawing.Point(616, 472)
        Me.backupbutton.Name = "backupbutton"
        Me.backupbutton.TabIndex = 25
        Me.backupbutton.Text = "Back Up"
        '
        'restorebutton
        '
        Me.restorebutton.BackColor = System.Drawing.Color.Thistle
        Me.restorebutton.Location = New System.Drawing.Point(696, 472)
        Me.restorebutton.Name = "restorebutton"
        Me.restorebutton.TabIndex = 26
        Me.restorebutton.Text = "Restore"
        '
        'lblemail1
        '
        Me.lblemail1.BackColor = System.Drawing.Color.Lavender
        Me.lblemail1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblemail1.Location = New System.Drawing.Point(88, 32)
        Me.lblemail1.Name = "lblemail1"
        Me.lblemail1.Size = New System.Drawing.Size(100, 16)
        Me.lblemail1.TabIndex = 0
        Me.lblemail1.Text = "E-Mail Address"
        Me.lblemail1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblhphone
        '
        Me.lblhphone.BackColor = System.Drawing.Color.Lavender
        Me.lblhphone.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblhphone.Location = New System.Drawing.Point(8, 32)
        Me.lblhphone.Name = "lblhphone"
        Me.lblhphone.Size = New System.Drawing.Size(100, 16)
        Me.lblhphone.TabIndex = 0
        Me.lblhphone.Text = "Home Phone"
        Me.lblhphone.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblcphone1
        '
        Me.lblcphone1.BackColor = System.Drawing.Color.Lavender
        Me.lblcphone1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblcphone1.Location = New System.Drawing.Point(8, 64)
        Me.lblcphone1.Name = "lblcphone1"
        Me.lblcphone1.Size = New System.Drawing.Size(100, 16)
        Me.lblcphone1.TabIndex = 0
        Me.lblcphone1.Text = "Cell Phone 1"
        Me.lblcphone1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblcphone2
        '
        Me.lblcphone2.BackColor = System.Drawing.Color.Lavender
        Me.lblcphone2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblcphone2.Location = New System.Drawing.Point(8, 96)
        Me.lblcphone2.Name = "lblcphone2"
        Me.lblcphone2.Size = New System.Drawing.Size(100, 16)
        Me.lblcphone2.TabIndex = 0
        Me.lblcphone2.Text = "Cell Phone 2"
        Me.lblcphone2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblwphone
        '
        Me.lblwphone.BackColor = System.Drawing.Color.Lavender
        Me.lblwphone.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblwphone.Location = New System.Drawing.Point(8, 128)
        Me.lblwphone.Name = "lblwphone"
        Me.lblwphone.Size = New System.Drawing.Size(100, 16)
        Me.lblwphone.TabIndex = 0
        Me.lblwphone.Text = "Work Phone"
        Me.lblwphone.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblfirst
        '
        Me.lblfirst.BackColor = System.Drawing.Color.Lavender
        Me.lblfirst.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblfirst.Location = New System.Drawing.Point(8, 72)
        Me.lblfirst.Name = "lblfirst"
        Me.lblfirst.Size = New System.Drawing.Size(104, 16)
        Me.lblfirst.TabIndex = 0
        Me.lblfirst.Text = "First Name"
        Me.lblfirst.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbllast
        '
        Me.lbllast.BackColor = System.Drawing.Color.Lavender
        Me.lbllast.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbllast.Location = New System.Drawing.Point(8, 104)
        Me.lbllast.Name = "lbllast"
        Me.lbllast.Size = New System.Drawing.Size(104, 16)
        Me.lbllast.TabIndex = 0
        Me.lbllast.Text = "Last Name"
        Me.lbllast.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblfamily
        '
        Me.lblfamily.BackColor = System.Drawing.Color.Lavender
        Me.lblfamily.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblfamily.Location = New System.Drawing.Point(8, 168)
        Me.lblfamily.Name = "lblfamily"
        Me.lblfamily.Size = New System.Drawing.Size(104, 16)
        Me.lblfamily.TabIndex = 0
        Me.lblfamily.Text = "Family Name"
        Me.lblfamily.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbladdress
        '
        Me.lbladdress.BackColor = System.Drawing.Color.Lavender
        Me.lbladdress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbladdress.Location = New System.Drawing.Point(8, 24)
        Me.lbladdress.Name = "lbladdress"
        Me.lbladdress.Size = New System.Drawing.Size(100, 16)
        Me.lbladdress.TabIndex = 0
        Me.lbladdress.Text = "Address"
        Me.lbladdress.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblcity
        '
        Me.lblcity.BackColor = System.Drawing.Color.Lavender
        Me.lblcity.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblcity.Location = New System.Drawing.Point(8, 56)
        Me.lblcity.Name = "lblcity"
        Me.lblcity.Size = New System.Drawing.Size(100, 16)
        Me.lblcity.TabIndex = 0
        Me.lblcity.Text = "City"
        Me.lblcity.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblstate
        '
        Me.lblstate.BackColor = System.Drawing.Color.Lavender
        Me.lblstate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblstate.Location = New System.Drawing.Point(8, 88)
        Me.lblstate.Name = "lblstate"
        Me.lblstate.Size = New System.Drawing.Size(100, 16)
        Me.lblstate.TabIndex = 0
        Me.lblstate.Text = "State"
        Me.lblstate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblzip
        '
        Me.lblzip.BackColor = System.Drawing.Color.Lavender
        Me.lblzip.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblzip.Location = New System.Drawing.Point(8, 120)
        Me.lblzip.Name = "lblzip"
        Me.lblzip.Size = New System.Drawing.Size(100, 16)
        Me.lblzip.TabIndex = 0
        Me.lblzip.Text = "Zip Code"
        Me.lblzip.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'exitbutton
        '
        Me.exitbutton.BackColor = System.Drawing.Color.Lavender
        Me.exitbutton.Location = New System.Drawing.Point(696, 504)
        Me.exitbutton.Name = "exitbutton"
        Me.exitbutton.TabIndex = 29
        Me.exitbutton.Text = "Exit"
        '
        'helpbox
        '
        Me.helpbox.Location = New System.Drawing.Point(384, 360)
        Me.helpbox.Name = "helpbox"
        Me.helpbox.Size = New System.Drawing.Size(384, 56)
        Me.helpbox.TabIndex = 0
        Me.helpbox.Text = "Individual Field Help Information"
        '
        'quickselect
        '
        Me.quickselect.Location = New System.Drawing.Point(32, 24)
        Me.quickselect.Name = "quickselect"
        Me.quickselect.Size = New System.Drawing.Size(208, 21)
        Me.quickselect.TabIndex = 48
        '
        'titlepic
        '
        Me.titlepic.Image = CType(resources.GetObject("titlepic.Image"), System.Drawing.Image)
        Me.titlepic.Location = New System.Drawing.Point(0, 8)
        Me.titlepic.Name = "titlepic"
        Me.titlepic.Size = New System.Drawing.Size(824, 56)
        Me.titlepic.TabIndex = 49
        Me.titlepic.TabStop = False
        '
        'gobutton
        '
        Me.gobutton.BackColor = System.Drawing.Color.LightSteelBlue
        Me.gobutton.Location = New System.Drawing.Point(88, 56)
        Me.gobutton.Name = "gobutton"
        Me.gobutton.TabIndex = 49
        Me.gobutton.Text = "GO"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.quickselect)
        Me.GroupBox1.Controls.Add(Me.gobutton)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 448)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(272, 88)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Search Records"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.zipcode)
        Me.GroupBox2.Controls.Add(Me.lbladdress)
        Me.GroupBox2.Controls.Add(Me.lblcity)
        Me.GroupBox2.Controls.Add(Me.lblstate)
        Me.GroupBox2.Controls.Add(Me.lblzip)
        Me.GroupBox2.Controls.Add(Me.address)
        Me.GroupBox2.Controls.Add(Me.city)
        Me.GroupBox2.Controls.Add(Me.state)
        Me.GroupBox2.Location = New System.Drawing.Point(16, 280)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(352, 168)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Contact Address"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.lblhphone)
        Me.GroupBox3.Controls.Add(Me.lblcphone1)
        Me.GroupBox3.Controls.Add(Me.lblcphone2)
        Me.GroupBox3.Controls.Add(Me.lblwphone)
        Me.GroupBox3.Controls.Add(Me.cellphone2)
        Me.GroupBox3.Controls.Add(Me.cellphone1)
        Me.GroupBox3.Controls.Add(Me.workphone)
        Me.GroupBox3.Controls.Add(Me.homephone)
        Me.GroupBox3.Location = New System.Drawing.Point(384, 184)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(384, 168)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Contact Phone Numbers"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.emailadd1)
        Me.GroupBox4.Controls.Add(Me.emailadd2)
        Me.GroupBox4.Controls.Add(Me.lblemail1)
        Me.GroupBox4.Controls.Add(Me.lblemail2)
        Me.GroupBox4.Controls.Add(Me.emailbutton1)
        Me.GroupBox4.Controls.Add(Me.emailbutton2)
        Me.GroupBox4.Location = New System.Drawing.Point(384, 72)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(384, 104)
        Me.GroupBox4.TabIndex = 0
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Contact E-Mail Addresses"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.lastname)
        Me.GroupBox5.Controls.Add(Me.ckspouse)
        Me.GroupBox5.Controls.Add(Me.spousename)
        Me.GroupBox5.Controls.Add(Me.familyname)
        Me.GroupBox5.Controls.Add(Me.lblspouse)
        Me.GroupBox5.Controls.Add(Me.firstname)
        Me.GroupBox5.Controls.Add(Me.lblfirst)
        Me.GroupBox5.Controls.Add(Me.lbllast)
        Me.GroupBox5.Controls.Add(Me.lblfamily)
        Me.GroupBox5.Location = New System.Drawing.Point(16, 72)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(352, 200)
        Me.GroupBox5.TabIndex = 0
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Contact Names"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(792, 545)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.titlepic)
        Me.Controls.Add(Me.helpbox)
        Me.Controls.Add(Me.exitbutton)
        Me.Controls.Add(Me.restorebutton)
        Me.Controls.Add(Me.backupbutton)
        Me.Controls.Add(Me.savebutton)
        Me.Controls.Add(Me.editbutton)
        Me.Controls.Add(Me.clearbutton)
        Me.Controls.Add(Me.deletebutton)
        Me.Controls.Add(Me.addbutton)
        Me.Controls.Add(Me.lastbutton)
        Me.Controls.Add(Me.nextbutton)
        Me.Controls.Add(Me.prevbutton)
        Me.Controls.Add(Me.firstbutton)
        Me.Controls.Add(Me.recordcounter)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.ccmenu
        Me.Name = "Form1"
        Me.Text = "Contact Container"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents titlepic As System.Windows.Forms.PictureBox
    Friend WithEvents backupbutton As System.Windows.Forms.Button
    Friend WithEvents quickselect As System.Windows.Forms.ComboBox
    Friend WithEvents lblemail1 As System.Windows.Forms.Label
    Friend WithEvents lblemail2 As System.Windows.Forms.Label
    Friend WithEvents lblfamily As System.Windows.Forms.Label
    Friend WithEvents lbllast As System.Windows.Forms.Label
    Friend WithEvents lblfirst As System.Windows.Forms.Label
    Friend WithEvents helpbox As System.Windows.Forms.RichTextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents exitbutton As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents lblzip As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents menupref As System.Windows.Forms.MenuItem
    Friend WithEvents lblstate As System.Windows.Forms.Label
    Friend WithEvents MenuItem15 As System.Windows.Forms.MenuItem
    Friend WithEvents menuedit As System.Windows.Forms.MenuItem
    Friend WithEvents menuclear As System.Windows.Forms.MenuItem
    Friend WithEvents lblcity As System.Windows.Forms.Label
    Friend WithEvents menudelete As System.Windows.Forms.MenuItem
    Friend WithEvents menusave As System.Windows.Forms.MenuItem
    Friend WithEvents menuexit As System.Windows.Forms.MenuItem
    Friend WithEvents lbladdress As System.Windows.Forms.Label
    Friend WithEvents menubackup As System.Windows.Forms.MenuItem
    Friend WithEvents menurestore As System.Windows.Forms.MenuItem
    Friend WithEvents menuhelp As System.Windows.Forms.MenuItem
    Friend WithEvents lblwphone As System.Windows.Forms.Label
    Friend WithEvents menuabout As System.Windows.Forms.MenuItem
    Friend WithEvents firstname As System.Windows.Forms.TextBox
    Friend WithEvents lastname As System.Windows.Forms.TextBox
    Friend WithEvents lblcphone2 As System.Windows.Forms.Label
    Friend WithEvents emailadd1 As System.Windows.Forms.TextBox
    Friend WithEvents ckspouse As System.Windows.Forms.CheckBox
    Friend WithEvents spousename As System.Windows.Forms.TextBox
    Friend WithEvents familyname As System.Windows.Forms.TextBox
    Friend WithEvents address As System.Windows.Forms.TextBox
    Friend WithEvents city As System.Windows.Forms.TextBox
    Friend WithEvents state As System.Windows.Forms.TextBox
    Friend WithEvents zipcode As System.Windows.Forms.TextBox
    Friend WithEvents emailadd2 As System.Windows.Forms.TextBox
    Friend WithEvents homephone As System.Windows.Forms.TextBox
    Friend WithEvents cellphone1 As System.Windows.Forms.TextBox
    Friend WithEvents lblcphone1 As System.Windows.Forms.Label
    Friend WithEvents cellphone2 As System.Windows.Forms.TextBox
    Friend WithEvents workphone As System.Windows.Forms.TextBox
    Friend WithEvents recordcounter As System.Windows.Forms.Label
    Friend WithEvents emailbutton1 As System.Windows.Forms.Button
    Friend WithEvents emailbutton2 As System.Windows.Forms.Button
    Friend WithEvents firstbutton As System.Windows.Forms.Button
    Friend WithEvents prevbutton As System.Windows.Forms.Button
    Friend WithEvents nextbutton As System.Windows.Forms.Button
    Friend WithEvents lastbutton As System.Windows.Forms.Button
    Friend WithEvents addbutton As System.Windows.Forms.Button
    Friend WithEvents deletebutton As System.Windows.Forms.Button
    Friend WithEvents clearbutton As System.Windows.Forms.Button
    Friend WithEvents lblhphone As System.Windows.Forms.Label
    Friend WithEvents editbutton As System.Windows.Forms.Button
    Friend WithEvents gobutton As System.Windows.Forms.Button
    Friend WithEvents lblspouse As System.Windows.Forms.Label
    Friend WithEvents ccmenu As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents savebutton As System.Windows.Forms.Button
    Friend WithEvents restorebutton As System.Windows.Forms.Button
    Friend WithEvents menufirst As System.Windows.Forms.MenuItem
    Friend WithEvents menuprev As System.Windows.Forms.MenuItem
    Friend WithEvents menulast As System.Windows.Forms.MenuItem
    Friend WithEvents menunext As System.Windows.Forms.MenuItem
End Class
End Namespace
