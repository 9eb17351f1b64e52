Imports System.IO
Namespace cc
''' <summary>
''' The program's own settings: one key=value pair a line in a text file, written at each change.
''' </summary>
Public Class AppSettings
    Private ReadOnly file As String
    Private ReadOnly values As New Dictionary(Of String, String)

    Public Sub New(ByVal path As String)
        file = path
        If IO.File.Exists(file) Then
            For Each line As String In IO.File.ReadAllLines(file)
                Dim cut As Integer = line.IndexOf("="c)
                If cut > 0 Then values(line.Substring(0, cut)) = line.Substring(cut + 1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The stored value, or "" when there is none.
    ''' </summary>
    Public Function getValue(ByVal name As String) As String
        Dim value As String = ""
        values.TryGetValue(name, value)
        Return value
    End Function

    Public Sub setValue(ByVal name As String, ByVal value As String)
        values(name) = value
        IO.File.WriteAllLines(file, values.Select(Function(p) p.Key & "=" & p.Value).ToArray())
    End Sub
End Class
End Namespace
