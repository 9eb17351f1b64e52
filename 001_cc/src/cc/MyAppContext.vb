Namespace cc
''' <summary>
''' Runs the program on whichever form is its main form now: the loader, then the registration
''' result or the address book. The program ends when the current main form closes.
''' </summary>
Public Class MyAppContext
    Inherits ApplicationContext

    Public Enum appMode
        NORMAL
        REGISTERED
    End Enum

    Public mode As appMode = appMode.NORMAL

    ''' <summary>
    ''' Makes form the main form and shows it, closing the one before. registered tells that the
    ''' licence service has just accepted a trial or a key.
    ''' </summary>
    Public Sub SwitchTo(ByVal form As Form, ByVal registered As Boolean)
        Dim previous As Form = MainForm
        If registered Then mode = appMode.REGISTERED
        MainForm = form
        form.Show()
        If previous IsNot Nothing Then previous.Close()
    End Sub
End Class
End Namespace
