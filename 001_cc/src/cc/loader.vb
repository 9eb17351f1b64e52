' Startup licensing dialog that lays itself out from the global appState when it loads, then lets
' the user buy, register, or start or continue a trial. The trial button asks myAPI for a trial
' key, stores the key in myAppSettings and hands control to Form1 through AppContext.SwitchTo. The
' register button hides this form and shows RegistrationForm instead. appState must be set before
' the form loads, because both the layout and the trial button's caption depend on it.
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D

Namespace cc
Partial Public Class loader

    Public Sub New()
        MyBase.New()

        ' Double buffering with user painting keeps the custom background and button drawing from
        ' flickering, and ResizeRedraw repaints the whole form when its size changes.
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, False)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.UserPaint, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub cmdBuy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuy.Click
        Dim aURL As String
        ' Dropping TopMost lets the browser window opened next come in front of this dialog.
        Me.TopMost = False
        aURL = "http://www.vendor.example/order.shtml"

        ' Any failure to launch the browser is swallowed, so the click then does nothing visible.
        Try
            System.Diagnostics.Process.Start(aURL)
        Catch
        End Try
    End Sub

    Private Sub cmdTrial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTrial.Click
        ' The button is disabled before the key request so a second click cannot start another
        ' request, and DoEvents lets the disabled state repaint first.
        cmdTrial.Enabled = False
        Application.DoEvents()


        ' The caption doubles as the mode flag: loader_Load sets "&Start Trial" for FIRST_RUN, and
        ' any other caption continues an existing trial without a key request.
        If Me.cmdTrial.Text = "&Start Trial" Then
            Select Case myAPI.GetTrialKey()
                Case AppAPI.AuthStatus.AUTHORIZED
                    ' The new key is saved under "key" before AuthorizeStauts runs and the main
                    ' form takes over.
                    myAppSettings.setValue("key", myAPI.ProductKey)
                    myAPI.AuthorizeStauts()
                    appState = ApplicationState.MAIN_APP
                    AppContext.SwitchTo(New Form1(), True)
                Case AppAPI.AuthStatus.DEMO_EXPIRED, AppAPI.AuthStatus.FAILED_SERIAL
                    MsgBox("Unable to start trial period. Most likely this is because someone on this computer already obtained a trial key or has a register version of the software. If you believe this to be incorrect, please contact support.", MsgBoxStyle.Critical, "Error - Cookie Crumble")
                Case AppAPI.AuthStatus.FRAUD
                Case AppAPI.AuthStatus.FAILED_HDD_KEY
                Case AppAPI.AuthStatus.FAILED
            End Select
        Else
            appState = ApplicationState.MAIN_APP
            AppContext.SwitchTo(New Form1(), False)
        End If
    End Sub
    Private Sub cmdReg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReg.Click
        Dim f As New RegistrationForm
        Me.Hide()
        f.Show()
    End Sub

    Private Sub loader_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The background is built from the size at load time, before the FIRST_RUN and MUST_REG
        ' cases shrink Height to 155.
        Me.BackgroundImage = frmBackground(Me.Width, Me.Height)

        Select Case appState
            Case ApplicationState.FIRST_RUN
                Me.lblIntro.Text = "Welcome to Cookie Crumble. This demo version has all the functionality of the full version. However, it is limited to a three day trial."
                Me.lblTimeCap.Visible = False
                Me.lblTime.Visible = False
                ' With the time labels hidden, the buttons move up to 90 and the form is cut to
                ' 155 pixels tall.
                Me.cmdBuy.Top = 90
                Me.cmdReg.Top = 90
                Me.cmdTrial.Top = 90
                Me.Height = 155
                Me.cmdTrial.Text = "&Start Trial"
            Case ApplicationState.MUST_REG
                Me.lblIntro.Text = "We have detected this computer has been assigned a full version key. Please click 'Unlock' and enter your license key. "
                Me.lblTimeCap.Visible = False
                Me.lblTime.Visible = False
                Me.cmdBuy.Top = 90
                Me.cmdReg.Top = 90
                Me.cmdTrial.Top = 90
                Me.cmdBuy.Enabled = False
                Me.cmdTrial.Enabled = False
                Me.Height = 155
            Case ApplicationState.SHOW_TIME
                Me.lblIntro.Text = "We hope you are enjoying Cookie Crumble. Be sure to visit our website to see our other privacy products, click buy now for details."
                Me.lblTime.Text = myAPI.DemoTimeStr
            Case ApplicationState.EXPIRED
                Me.lblIntro.Text = "Your trial period has expired. Cookie management doesn’t have to stop here, click 'Buy Now' to order the full version of Cookie Crumble."
                Me.lblTime.Text = "TRIAL EXPIRED!"
                Me.lblTime.ForeColor = Color.Red
                Me.lblTime.Font = New Font(Me.lblTime.Font, FontStyle.Bold)
                Me.cmdTrial.Enabled = False
        End Select

        ' This second pass repeats settings from the first: it disables the trial button for
        ' EXPIRED and MUST_REG and sets the FIRST_RUN caption again.
        Select Case appState
            Case ApplicationState.EXPIRED, ApplicationState.MUST_REG
                Me.cmdTrial.Enabled = False
            Case ApplicationState.FIRST_RUN
                Me.cmdTrial.Text = "&Start Trial"
        End Select

        AppContext.mode = MyAppContext.appMode.NORMAL
    End Sub

    Private Sub loader_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
        e.Graphics.InterpolationMode = InterpolationMode.Bicubic

        ' The jar image is drawn at (15, 26) on every paint, on top of the background image.
        e.Graphics.DrawImage(Resources.GetImage("jar"), New Point(15, 26))
    End Sub

#Region "XP Style Button"
    ''' <summary>
    ''' A single handler serves all three buttons and passes the sender on, so DrawXPButton knows
    ''' which button to draw.
    ''' </summary>
    Private Sub PaintXPButton(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles cmdReg.Paint, _
    cmdTrial.Paint, cmdBuy.Paint

        DrawXPButton(sender, e)

    End Sub

#End Region

End Class
End Namespace
