' Replacement for the payroll suite's COMLIBRARY.OleDbDataConnection (the My Number store
' connection). The Jet engine and its .mdb can't be had here: the file that the Jet connection
' string's Data Source names is an SQLite database, handed on to Mono.Data.Sqlite.
' Provider and the Jet database password are not used.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Public Class OleDbDataConnection
    Inherits DataConnection

    Public Sub New(ByVal strConnectionString As String)
        MyBase.New(New SqliteConnection(StoreConnectionString(strConnectionString)))
    End Sub

    Private Shared Function StoreConnectionString(ByVal strConnectionString As String) As String
        Dim jet As New DbConnectionStringBuilder With {.ConnectionString = strConnectionString}
        Dim store As New DbConnectionStringBuilder
        If jet.ContainsKey("Data Source") Then store("Data Source") = jet("Data Source")
        Return store.ConnectionString
    End Function

End Class
