Imports System.Reflection
Imports cc

''' <summary>
''' The licence screens, started as Sub Main starts them (AppStart.Init), on the licence-service
''' stand-in, which refuses everything.
''' </summary>
<Collection("forms")>
Public Class LicenceTests
    ''' <summary>
    ''' Deleted before each test, so unless a test writes a key, Init finds none and chooses
    ''' FIRST_RUN.
    ''' </summary>
    Shared ReadOnly Settings As String = Path.Combine(Application.StartupPath, "ccsettings.txt")

    Public Sub New()
        File.Delete(Settings)
    End Sub

    ''' <summary>
    ''' Runs act, answering the message box it opens, and gives back that box's caption.
    ''' </summary>
    Friend Shared Function MessageCaption(ByVal act As Action) As String
        ' The WinForms Timer ticks on the UI thread, and it keeps ticking while the modal box runs
        ' its own message loop inside act. Each 200 ms tick looks for an open form whose type name
        ' contains "MessageBox", then records its caption and closes it. Stopping the timer before
        ' Close keeps a later tick from closing another form. If no box appears, the caption stays
        ' Nothing.
        Dim caption As String = Nothing
        Dim answer As New Timer With {.Interval = 200}
        AddHandler answer.Tick, Sub()
                                    For Each open As Form In Application.OpenForms
                                        If open.GetType().Name.Contains("MessageBox") Then
                                            caption = open.Text
                                            answer.Stop()
                                            open.Close()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        answer.Start()
        act()
        ' This second Stop covers an act that opened no box.
        answer.Stop()
        Return caption
    End Function

    ''' <summary>
    ''' Raises a protected On* method by its name, e.g. "OnKeyDown", so tests can feed made-up key
    ''' events.
    ''' </summary>
    Private Shared Sub Raise(ByVal target As Control, ByVal handler As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, New Object() {e})
    End Sub

    Private Shared Function OpenRegistration() As RegistrationForm
        Dim form As New RegistrationForm
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub FirstRunStartTrialIsRefused()
        ' A stored key does not help: AuthorizeStauts answers FAILED_SERIAL, which falls to Case
        ' Else and gives FIRST_RUN.
        File.WriteAllText(Settings, "key=AAAA-BBBB-CCCC-DDDD-EEEE-FFFF")
        AppStart.Init()
        Dim screen As loader = Assert.IsType(Of loader)(AppStart.AppContext.MainForm)
        Assert.Equal(ApplicationState.FIRST_RUN, AppStart.appState)
        Assert.Equal("&Start Trial", screen.cmdTrial.Text)
        Assert.False(screen.lblTime.Visible)

        Assert.Equal("Error - Cookie Crumble", MessageCaption(Sub() AddressBookTests.Click(screen.cmdTrial)))
        ' A refused trial must leave the loader as the main form.
        Assert.Same(screen, AppStart.AppContext.MainForm)
        Assert.NotEqual(ApplicationState.MAIN_APP, AppStart.appState)
        screen.Close()
    End Sub

    <Fact>
    Public Sub UnlockOpensTheRegistrationForm()
        AppStart.Init()
        Dim screen As Form = AppStart.AppContext.MainForm
        ' The loader hides while the registration form is open and shows again when it closes.
        AddressBookTests.Click(CType(screen, loader).cmdReg)
        Assert.False(screen.Visible)
        Dim registration As RegistrationForm = Application.OpenForms.OfType(Of RegistrationForm)().Single()
        registration.Close()
        Assert.True(screen.Visible)
        screen.Close()
    End Sub

    <Fact>
    Public Sub AWholeKeyPastedIntoOneBoxFillsAllSix()
        Dim form As RegistrationForm = OpenRegistration()
        ' Lower-case on the clipboard: TextBoxPaste upper-cases it before matching, so the six
        ' groups arrive as AB12 … KL12.
        Clipboard.SetText("ab12-CD34-EF56-GH78-IJ90-KL12")
        Dim paste As New KeyEventArgs(Keys.Control Or Keys.V)
        ' The paste goes into Part3, not Part1, yet all six boxes must be filled and the raw paste
        ' suppressed.
        Raise(form.Part3, "OnKeyDown", paste)
        Assert.True(paste.SuppressKeyPress)
        Assert.Equal({"AB12", "CD34", "EF56", "GH78", "IJ90", "KL12"}, {form.Part1.Text, form.Part2.Text, form.Part3.Text, form.Part4.Text, form.Part5.Text, form.Part6.Text})
        form.Dispose()
    End Sub

    <Fact>
    Public Sub ATypedKeyIsSentAndRefused()
        ' Init creates myAPI, which the verify button uses. SetKey refuses, so the form stays
        ' usable, and no setValue call writes ccsettings.txt.
        AppStart.Init()
        Dim form As RegistrationForm = OpenRegistration()
        For Each part As TextBox In {form.Part1, form.Part2, form.Part3, form.Part4, form.Part5, form.Part6}
            part.Text = "AB12"
        Next
        Assert.Equal("Invalid Key", MessageCaption(Sub() AddressBookTests.Click(form.cmdVer)))
        Assert.True(form.cmdVer.Enabled)
        Assert.True(form.Part1.Enabled)
        Assert.False(File.Exists(Settings))
        form.Dispose()
        AppStart.AppContext.MainForm.Close()
    End Sub

    <Fact>
    Public Sub TheKeyFilterRejectsOtherCharacters()
        Dim form As RegistrationForm = OpenRegistration()
        ' The filter marks the dash as handled, which drops it. A digit passes through.
        Dim dash As New KeyPressEventArgs("-"c)
        Raise(form.Part1, "OnKeyPress", dash)
        Assert.True(dash.Handled)
        Dim digit As New KeyPressEventArgs("7"c)
        Raise(form.Part1, "OnKeyPress", digit)
        Assert.False(digit.Handled)
        form.Dispose()
    End Sub

    <Fact>
    Public Sub TheLoaderShowsEachLicenceState()
        ' Init creates AppContext. Each new loader then reads the appState set just before it is
        ' built.
        AppStart.Init()
        AppStart.appState = ApplicationState.SHOW_TIME
        Dim screen As New loader
        screen.Show()
        Assert.True(screen.lblTime.Visible)
        Assert.Equal("&Continue Trial", screen.cmdTrial.Text)
        Assert.True(screen.cmdTrial.Enabled)
        screen.Close()

        AppStart.appState = ApplicationState.EXPIRED
        screen = New loader
        screen.Show()
        Assert.Equal("TRIAL EXPIRED!", screen.lblTime.Text)
        Assert.False(screen.cmdTrial.Enabled)
        Assert.True(screen.cmdBuy.Enabled)
        screen.Close()

        AppStart.appState = ApplicationState.MUST_REG
        screen = New loader
        screen.Show()
        Assert.False(screen.lblTime.Visible)
        Assert.False(screen.cmdBuy.Enabled)
        Assert.False(screen.cmdTrial.Enabled)
        Assert.True(screen.cmdReg.Enabled)
        screen.Close()
        ' This closes the loader that Init opened as the main form.
        AppStart.AppContext.MainForm.Close()
    End Sub
End Class
