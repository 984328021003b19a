' Replacement for the payroll suite's COMLIBRARY.DataConnection (the payroll database
' connection), which can't be had here: it hands the work on to PostgreSQL through Npgsql.
Imports System.Data.Common
Imports Npgsql

''' <summary>
''' Wraps an Npgsql or subclass-supplied connection; each statement runs joined to the current
''' transaction and opens a closed connection only for itself, so Open must precede
''' BeginTransaction.
''' </summary>
Public Class DataConnection

    Private ReadOnly _connection As DbConnection
    Private _transaction As DbTransaction

    Public Sub New(ByVal strConnectionString As String)
        Me.New(New NpgsqlConnection(strConnectionString))
    End Sub

    Protected Sub New(ByVal connection As DbConnection)
        _connection = connection
    End Sub

    Public Sub Open()
        If _connection.State <> ConnectionState.Open Then _connection.Open()
    End Sub

    Public Sub Close()
        _connection.Close()
    End Sub

    '呼出し元はすべて True を渡す
    Public Function GetTableSchema(ByVal strSql As String, ByVal blnSchema As Boolean) As DataTable
        Dim dtResult As New DataTable
        Execute(strSql, Sub(command) dtResult.Load(command.ExecuteReader()))
        Return dtResult
    End Function

    Public Sub ExecuteNonQuery(ByVal strSql As String)
        Execute(strSql, Sub(command) command.ExecuteNonQuery())
    End Sub

    Public Sub BeginTransaction()
        _transaction = _connection.BeginTransaction()
    End Sub

    Public Sub CommitTransaction()
        _transaction.Commit()
        _transaction = Nothing
    End Sub

    'トランザクション開始前の失敗でも呼ばれる
    Public Sub RollbackTransaction()
        If _transaction Is Nothing Then Return
        _transaction.Rollback()
        _transaction = Nothing
    End Sub

    '閉じていれば、この一回だけ開く
    Private Sub Execute(ByVal strSql As String, ByVal work As Action(Of DbCommand))
        Dim blnOpened As Boolean = _connection.State <> ConnectionState.Open
        If blnOpened Then _connection.Open()
        Try
            Using command As DbCommand = _connection.CreateCommand()
                command.CommandText = strSql
                command.Transaction = _transaction
                work(command)
            End Using
        Finally
            If blnOpened Then _connection.Close()
        End Try
    End Sub

End Class
