' Stand-in for the Jet OLE DB provider (System.Data.OleDb), which does not exist off Windows and
' whose Mono classes throw at construction. Compiled into App.vbproj only where the OS is not
' Windows; it holds just the OleDb members that Form1 calls and does their work on SQLite through
' Mono.Data.Sqlite. The connection string's Data Source is the SQLite file.
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb
Public Class OleDbConnection
    Friend Sqlite As SqliteConnection

    Public Sub New()
    End Sub

    Public Sub New(ByVal connectString As String)
        Dim jet As New System.Data.Common.DbConnectionStringBuilder()
        jet.ConnectionString = connectString
        ' SQLite opens the file itself, so the path's backslashes are made native.
        Dim file As String = CStr(jet("Data Source")).Replace("\"c, IO.Path.DirectorySeparatorChar)
        Sqlite = New SqliteConnection("Data Source=" & file & ";FailIfMissing=True")
    End Sub
End Class

Public Class OleDbDataAdapter
    Friend Sqlite As SqliteDataAdapter

    Public Sub New()
    End Sub

    Public Sub New(ByVal selectCommandText As String, ByVal connectString As String)
        Sqlite = New SqliteDataAdapter(selectCommandText, New OleDbConnection(connectString).Sqlite)
    End Sub

    Public Function Fill(ByVal dataSet As DataSet) As Integer
        Return Sqlite.Fill(dataSet)
    End Function

    Public Function Update(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
        Return Sqlite.Update(dataSet, srcTable)
    End Function
End Class

Public Class OleDbCommandBuilder
    Public Sub New(ByVal adapter As OleDbDataAdapter)
        Dim builder As New SqliteCommandBuilder(adapter.Sqlite)
    End Sub
End Class

Public Class OleDbException
    Inherits Exception
End Class
End Namespace
