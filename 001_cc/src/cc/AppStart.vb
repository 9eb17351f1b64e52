Namespace cc
''' <summary>
''' Where the program stands with its licence, as the loader shows it.
''' </summary>
Public Enum ApplicationState
    FIRST_RUN
    MUST_REG
    SHOW_TIME
    EXPIRED
    MAIN_APP
End Enum

''' <summary>
''' The program's start and the state that the licence screens share.
''' </summary>
Public Module AppStart
    Public appState As ApplicationState
    Public myAppSettings As AppSettings
    Public myAPI As AppAPI
    Public AppContext As MyAppContext

    <STAThread()> _
    Public Sub Main()
        Init()
        Application.Run(AppContext)
    End Sub

    ''' <summary>
    ''' Asks the licence service about the stored key and opens the screen that its answer calls for:
    ''' the address book once authorized, the loader otherwise.
    ''' </summary>
    Public Sub Init()
        myAppSettings = New AppSettings(Application.StartupPath + "\ccsettings.txt")
        myAPI = New AppAPI()
        AppContext = New MyAppContext()
        Dim key As String = myAppSettings.getValue("key")
        If key = "" Then
            appState = ApplicationState.FIRST_RUN
        Else
            myAPI.ProductKey = key
            Select Case myAPI.AuthorizeStauts()
                Case AppAPI.AuthStatus.AUTHORIZED
                    appState = If(myAPI.DemoTimeStr = "", ApplicationState.MAIN_APP, ApplicationState.SHOW_TIME)
                Case AppAPI.AuthStatus.DEMO_EXPIRED
                    appState = ApplicationState.EXPIRED
                Case AppAPI.AuthStatus.FAILED_HDD_KEY
                    appState = ApplicationState.MUST_REG
                Case Else
                    appState = ApplicationState.FIRST_RUN
            End Select
        End If
        If appState = ApplicationState.MAIN_APP Then
            AppContext.SwitchTo(New Form1(), False)
        Else
            AppContext.SwitchTo(New loader(), False)
        End If
    End Sub
End Module
End Namespace
