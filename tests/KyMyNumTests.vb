' KyMyNum against the PostgreSQL database that KYU_CONNECTION_STRING names, in a schema of the
' tests' own made from the shipped payroll schema, and a store file made from the shipped store schema.
' KyMyNum keeps its state in Shared members, so the tests stay in one class and run one by one.
Imports System.IO
Imports COMLIBRARY
Imports Npgsql
Imports OBVOVAN
Imports Xunit

''' <summary>
''' xUnit builds a new instance per test, whose constructor rebuilds schema kymynum_test, points
''' SF003's 格納デバイス at a new temporary store file, loads the store schema into it and then constructs
''' KyMyNum; Dispose deletes the file. Tests call KyMyNum's Shared methods and check the store's
''' DbCtl and DbNum and the payroll SF005 and SF004 through Rows.
''' </summary>
Public Class KyMyNumTests
    Implements IDisposable

    ''' <summary>
    ''' Npgsql's Search Path makes every unqualified table name on this connection, including the
    ''' raw NpgsqlConnection below, resolve in the test schema.
    ''' </summary>
    Private ReadOnly _strPayroll As String = CKRBASELIBRARY.ELREZOConnectionInfo.ConnectionStringKyu & ";Search Path=kymynum_test"
    ''' <summary>
    ''' GetTempFileName leaves an empty file, which SQLite opens as a new database.
    ''' </summary>
    Private ReadOnly _strStore As String = Path.GetTempFileName()
    Private ReadOnly _payroll As New DataConnection(_strPayroll)
    Private ReadOnly _store As New OleDbDataConnection("Data Source=" & _strStore)

    Public Sub New()
        _payroll.ExecuteNonQuery("DROP SCHEMA IF EXISTS kymynum_test CASCADE; CREATE SCHEMA kymynum_test")
        _payroll.ExecuteNonQuery(Schema("payroll.sql"))
        ' A parameter carries the path, which DataConnection can only take as literal SQL; with no
        ' WHERE every SF003 row gets it.
        Using connection As New NpgsqlConnection(_strPayroll), command As New NpgsqlCommand("UPDATE SF003 SET 格納デバイス = @device", connection)
            command.Parameters.AddWithValue("device", _strStore)
            connection.Open()
            command.ExecuteNonQuery()
        End Using
        _store.ExecuteNonQuery(Schema("mynumber.sql"))

        ' The instance is discarded; construction is what reads SF003, so it must follow the
        ' update above.
        Dim clsMyNum As New KyMyNum(_payroll)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(_strStore)
    End Sub

    <Fact>
    Public Sub OpenReadsSF003AndPointsTheStoreAtItsFile()
        Assert.Equal(_strStore, KyMyNum.strDevice)
        Assert.Equal(1, KyMyNum.f_clsConGen.GetTableSchema("SELECT * FROM DbCtl", True).Rows.Count)
    End Sub

    <Fact>
    Public Sub WriteIssuesTheNextSQAndKeepsFlagAndLog()
        Dim intSyainSQ As Integer = 0
        ' The lower bound starts a second early so a logged time stored without fractions still
        ' falls in range.
        Dim dtmStart As Date = Date.Now.AddSeconds(-1)

        Assert.True(KyMyNum.MyNumWrite(intSyainSQ, 1001, KyMyNum.MyNumberKind.mine, "1234", "5678", "9012"))
        Assert.Equal(1, intSyainSQ)
        ' Store integers come back from SQLite as Long, hence 1L here, while payroll columns
        ' compare with Integer.
        Assert.Equal(1L, Rows(_store, "SELECT * FROM DbCtl").Single()("発行済みSQ"))
        Assert.Equal(1L, Rows(_store, "SELECT * FROM DbNum").Single()("SQ"))
        Assert.Equal(0, Rows(_payroll, "SELECT * FROM SF005").Single()("配偶者FLG"))
        Dim log As DataRow = Rows(_payroll, "SELECT * FROM SF004").Single()
        Assert.Equal(1001, log("社員CD"))
        Assert.Equal("追加", log("操作内容"))
        Assert.InRange(CDate(log("操作日時")), dtmStart, Date.Now)

        ' Rewriting the same SQ issues no new SQ and adds no DbNum row, but the partner write sets
        ' 配偶者FLG to 1.
        Assert.True(KyMyNum.MyNumWrite(intSyainSQ, 1001, KyMyNum.MyNumberKind.partner, "1111", "2222", "3333"))
        Assert.True(KyMyNum.MyNumWrite(intSyainSQ, 1001, KyMyNum.MyNumberKind.mine, "4321", "8765", "2109"))
        Assert.Equal(1, intSyainSQ)
        Assert.Equal(1L, Rows(_store, "SELECT * FROM DbCtl").Single()("発行済みSQ"))
        Assert.Single(Rows(_store, "SELECT * FROM DbNum"))
        Assert.Equal(1, Rows(_payroll, "SELECT * FROM SF005").Single()("配偶者FLG"))
        Assert.Equal({"追加", "配偶者マイナンバー更新", "更新"}, Rows(_payroll, "SELECT * FROM SF004").Select(Function(row) row("操作内容").ToString()))
    End Sub

    <Fact>
    Public Sub ReadGivesTheNumberBackOnlyForAFlaggedKind()
        Dim intSyainSQ As Integer = 0
        Dim strNum1 As String = "", strNum2 As String = "", strNum3 As String = ""
        KyMyNum.MyNumWrite(intSyainSQ, 1001, KyMyNum.MyNumberKind.mine, "1234", "5678", "9012")

        ' If MyNumRead appended to the ByRef strings, the second pass would give 24 digits and
        ' fail.
        For intTimes As Integer = 1 To 2     '同じ変数で読み直す
            Assert.True(KyMyNum.MyNumRead(intSyainSQ, 1001, KyMyNum.MyNumberKind.mine, "Test", strNum1, strNum2, strNum3))
            Assert.Equal("123456789012", strNum1 & strNum2 & strNum3)
        Next
        Assert.Equal("Testから問合", Rows(_payroll, "SELECT * FROM SF004").Last()("操作内容"))

        ' support1 was never written and SQ 2 does not exist, so both reads give False.
        Assert.False(KyMyNum.MyNumRead(intSyainSQ, 1001, KyMyNum.MyNumberKind.support1, "Test", strNum1, strNum2, strNum3))
        Assert.False(KyMyNum.MyNumRead(intSyainSQ + 1, 1002, KyMyNum.MyNumberKind.mine, "Test", strNum1, strNum2, strNum3))
    End Sub

    <Fact>
    Public Sub DeleteClearsOneKindOrTheWholeEmployee()
        Dim intSyainSQ As Integer = 0
        KyMyNum.MyNumWrite(intSyainSQ, 1001, KyMyNum.MyNumberKind.mine, "1234", "5678", "9012")
        KyMyNum.MyNumWrite(intSyainSQ, 1001, KyMyNum.MyNumberKind.partner, "1111", "2222", "3333")

        ' Deleting partner blanks only the partner columns and clears the flag; deleting mine
        ' removes both the DbNum and SF005 rows.
        Assert.True(KyMyNum.MyNumDel(intSyainSQ, 1001, KyMyNum.MyNumberKind.partner))
        Dim number As DataRow = Rows(_store, "SELECT * FROM DbNum").Single()
        Assert.Equal("", number("配偶者_マイナンバー1"))
        Assert.NotEqual("", number("マイナンバー1"))
        Assert.Equal(0, Rows(_payroll, "SELECT * FROM SF005").Single()("配偶者FLG"))

        Assert.True(KyMyNum.MyNumDel(intSyainSQ, 1001, KyMyNum.MyNumberKind.mine))
        Assert.Empty(Rows(_store, "SELECT * FROM DbNum"))
        Assert.Empty(Rows(_payroll, "SELECT * FROM SF005"))
        Assert.Equal("削除", Rows(_payroll, "SELECT * FROM SF004").Last()("操作内容"))
    End Sub

    <Fact>
    Public Sub ShikiIdWriteThenReadGivesItBack()
        Dim strShikiId As String = ""
        Assert.True(KyMyNum.ShikiIdWrite("12345"))
        Assert.True(KyMyNum.ShikiIdRead(strShikiId))
        Assert.Equal("12345", strShikiId)
    End Sub

    Private Shared Function Schema(ByVal strName As String) As String
        Return File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sql", strName))
    End Function

    Private Shared Function Rows(ByVal connection As DataConnection, ByVal strSql As String) As DataRow()
        ' DataRowCollection is not generic, so Cast is needed for Single, Last and Select in the
        ' tests.
        Return connection.GetTableSchema(strSql, True).Rows.Cast(Of DataRow)().ToArray()
    End Function

End Class
