' Stand-in for AppAPI, the client of the licence service (outside code, not to be had here). It
' reaches no service and always refuses: no trial, no key, never AUTHORIZED.
Public Class AppAPI
    Public Enum AuthStatus
        AUTHORIZED
        DEMO_EXPIRED
        FAILED_SERIAL
        FAILED_HDD_KEY
        FRAUD
        FAILED
    End Enum

    Public ProductKey As String = ""
    Public ReadOnly DemoTimeStr As String = ""

    ''' <summary>Asks for a trial key: refused.</summary>
    Public Function GetTrialKey() As AuthStatus
        Return AuthStatus.FAILED_SERIAL
    End Function

    ''' <summary>Checks ProductKey: refused.</summary>
    Public Function AuthorizeStauts() As AuthStatus
        Return AuthStatus.FAILED_SERIAL
    End Function

    ''' <summary>Registers a key: refused.</summary>
    Public Function SetKey(ByVal key As String) As AuthStatus
        Return AuthStatus.FAILED_SERIAL
    End Function
End Class
