Imports System.Text.RegularExpressions
Namespace cc
''' <summary>
''' Watches one part box of the registration form: when a whole key XXXX-XXXX-XXXX-XXXX-XXXX-XXXX
''' is pasted into it, the paste is held back and OnPasteKey hands on the six groups instead.
''' </summary>
Public Class TextBoxPaste
    Private Shared ReadOnly WholeKey As New Regex("^\s*([A-Z0-9]{4})-([A-Z0-9]{4})-([A-Z0-9]{4})-([A-Z0-9]{4})-([A-Z0-9]{4})-([A-Z0-9]{4})\s*$")

    Public Event OnPasteKey(ByVal Groups As GroupCollection)

    Public Sub New(ByVal box As TextBox)
        AddHandler box.KeyDown, AddressOf box_KeyDown
    End Sub

    Private Sub box_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyData = (Keys.Control Or Keys.V) Or e.KeyData = (Keys.Shift Or Keys.Insert) Then
            Dim key As Match = WholeKey.Match(Clipboard.GetText().ToUpperInvariant())
            If key.Success Then
                e.SuppressKeyPress = True
                RaiseEvent OnPasteKey(key.Groups)
            End If
        End If
    End Sub
End Class
End Namespace
