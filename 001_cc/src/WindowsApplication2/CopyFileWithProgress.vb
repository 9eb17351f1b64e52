Imports System.IO
Namespace WindowsApplication2
''' <summary>
''' File copy shared by the backup (Form3) and restore (Form6) dialogs.
''' </summary>
Module FileCopy
    ''' <summary>
    ''' Copies source over destination in blocks, moving the bar from 0 to 100 percent as it goes.
    ''' </summary>
    Public Sub CopyFileWithProgress(ByVal source As String, ByVal destination As String, ByVal bar As ProgressBar)
        Dim buffer(65535) As Byte
        Dim read As Integer
        bar.Minimum = 0
        bar.Maximum = 100
        bar.Value = 0
        Using input As New FileStream(source, FileMode.Open, FileAccess.Read)
            Using output As New FileStream(destination, FileMode.Create, FileAccess.Write)
                Do
                    read = input.Read(buffer, 0, buffer.Length)
                    output.Write(buffer, 0, read)
                    If input.Length > 0 Then bar.Value = CInt(input.Position * 100 \ input.Length)
                    Application.DoEvents()
                Loop While read > 0
            End Using
        End Using
        bar.Value = 100
    End Sub
End Module
End Namespace
