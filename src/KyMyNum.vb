Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.IO
Imports COMLIBRARY.DataConnection
Imports COMLIBRARY.OleDbDataConnection
Imports CKRBASELIBRARY.ElrezoFunc
Imports CKRBASELIBRARY.ELREZOConnectionInfo
Imports CKRBASELIBRARY.ElrezoMessage

''' <summary>
''' Every value and connection here is a Shared member, so one constructor must run before any
''' Shared function is called. The constructor sets MainConnection, which serves the SF003, SF004
''' and SF005 tables, and f_clsConGen, the OLE DB connection to the DbNum and DbCtl tables in the
''' file named by strDevice. Each later construction replaces both connections for every caller.
''' </summary>
Public Class KyMyNum

#Region "変数"

    ''' <summary>
    ''' Identifies whose number a call handles; callers pass the value as a plain Integer (iKbn).
    ''' Dependents start at 11, so a value from 2 to 10 or above 19 matches no Case in any Select
    ''' below, and each method then takes its empty-string or default branch.
    ''' </summary>
    Public Enum MyNumberKind
        mine = 0           '自身
        partner = 1        '配偶者
        support1 = 11      '扶養１
        support2 = 12      '扶養２
        support3 = 13      '扶養３
        support4 = 14      '扶養4
        support5 = 15      '扶養5
        support6 = 16      '扶養6
        support7 = 17      '扶養7
        support8 = 18      '扶養8
        support9 = 19      '扶養9
    End Enum

    ''' <summary>
    ''' These are loaded from the SF003 row with ID 1 by Get_MyNum and overwritten on each call.
    ''' _strDevice is the file path that is checked with File.Exists and copied into
    ''' GenkaDataSource.
    ''' </summary>
    Public Shared _strDevice As String
    Public Shared _strPassword As String
    Public Shared _intKey1 As Integer
    Public Shared _intKey2 As Integer
    Public Shared _intKey3 As Integer
    ''' <summary>
    ''' Also filled by Get_MyNum, from the 法人番号 and 識別ID columns.
    ''' </summary>
    Public Shared _strComMyNumber As String
    Public Shared _strSikibetuID As String
    ''' <summary>
    ''' Filled by Get_SF005 for one employee at a time, so they describe only the employee of the
    ''' latest Get_SF005 call. WriteSF005 sets a flag to 1, DelSF005 sets it back to 0, and
    ''' MyNumRead refuses any kind whose flag is not 1.
    ''' </summary>
    Public Shared _intShainSQ As Integer
    Public Shared _intHaiguFlg As Integer
    Public Shared _dependentFlagValue1 As Integer
    Public Shared _dependentFlagValue2 As Integer
    Public Shared _dependentFlagValue3 As Integer
    Public Shared _dependentFlagValue4 As Integer
    Public Shared _dependentFlagValue5 As Integer
    Public Shared _dependentFlagValue6 As Integer
    Public Shared _dependentFlagValue7 As Integer
    Public Shared _dependentFlagValue8 As Integer
    Public Shared _dependentFlagValue9 As Integer

    ''' <summary>
    ''' This property and those below are plain wrappers over the Shared fields above; writing one
    ''' changes the value seen by every caller in the process.
    ''' </summary>
    Public Shared Property strDevice() As String
        Get
            Return _strDevice
        End Get
        Set(value As String)
            _strDevice = value
        End Set
    End Property

    Public Shared Property strPassword() As String
        Get
            Return _strPassword
        End Get
        Set(value As String)
            _strPassword = value
        End Set
    End Property

    Public Shared Property intKey1() As Integer
        Get
            Return _intKey1
        End Get
        Set(value As Integer)
            _intKey1 = value
        End Set
    End Property

    Public Shared Property intKey2() As Integer
        Get
            Return _intKey2
        End Get
        Set(value As Integer)
            _intKey2 = value
        End Set
    End Property

    Public Shared Property intKey3() As Integer
        Get
            Return _intKey3
        End Get
        Set(value As Integer)
            _intKey3 = value
        End Set
    End Property

    '法人番号
    Public Shared Property strComMyNumber() As String
        Get
            Return _strComMyNumber
        End Get
        Set(value As String)
            _strComMyNumber = value
        End Set
    End Property

    '識別ID
    Public Shared Property strSikibetuID() As String
        Get
            Return _strSikibetuID
        End Get
        Set(value As String)
            _strSikibetuID = value
        End Set
    End Property

    '社員SQ
    Public Shared Property intShainSQ() As Integer
        Get
            Return _intShainSQ
        End Get
        Set(value As Integer)
            _intShainSQ = value
        End Set
    End Property

    '配偶者
    Public Shared Property intHaiguFlg() As Integer
        Get
            Return _intHaiguFlg
        End Get
        Set(value As Integer)
            _intHaiguFlg = value
        End Set
    End Property

    '扶養1
    Public Shared Property DependentFlag1() As Integer
        Get
            Return _dependentFlagValue1
        End Get
        Set(value As Integer)
            _dependentFlagValue1 = value
        End Set
    End Property

    '扶養2
    Public Shared Property DependentFlag2() As Integer
        Get
            Return _dependentFlagValue2
        End Get
        Set(value As Integer)
            _dependentFlagValue2 = value
        End Set
    End Property

    '扶養3
    Public Shared Property DependentFlag3() As Integer
        Get
            Return _dependentFlagValue3
        End Get
        Set(value As Integer)
            _dependentFlagValue3 = value
        End Set
    End Property

    '扶養4
    Public Shared Property DependentFlag4() As Integer
        Get
            Return _dependentFlagValue4
        End Get
        Set(value As Integer)
            _dependentFlagValue4 = value
        End Set
    End Property

    '扶養5
    Public Shared Property DependentFlag5() As Integer
        Get
            Return _dependentFlagValue5
        End Get
        Set(value As Integer)
            _dependentFlagValue5 = value
        End Set
    End Property

    '扶養6
    Public Shared Property DependentFlag6() As Integer
        Get
            Return _dependentFlagValue6
        End Get
        Set(value As Integer)
            _dependentFlagValue6 = value
        End Set
    End Property

    '扶養7
    Public Shared Property DependentFlag7() As Integer
        Get
            Return _dependentFlagValue7
        End Get
        Set(value As Integer)
            _dependentFlagValue7 = value
        End Set
    End Property

    '扶養8
    Public Shared Property DependentFlag8() As Integer
        Get
            Return _dependentFlagValue8
        End Get
        Set(value As Integer)
            _dependentFlagValue8 = value
        End Set
    End Property

    '扶養9
    Public Shared Property DependentFlag9() As Integer
        Get
            Return _dependentFlagValue9
        End Get
        Set(value As Integer)
            _dependentFlagValue9 = value
        End Set
    End Property

#End Region

#Region "給与接続変数"

    ''' <summary>
    ''' Set by either constructor. WriteSF005, DelSF005 and WriteLog open it before each statement
    ''' and close it in Finally.
    ''' </summary>
    Public Shared MainConnection As COMLIBRARY.DataConnection

#End Region

#Region "原価接続変数"

    ''' <summary>
    ''' A copy of strDevice taken at construction. GetOleDbConnectionString reads it, so f_clsConGen
    ''' keeps using the file named when New last ran, even if a later Get_MyNum changes strDevice.
    ''' </summary>
    Public Shared GenkaDataSource As String
    Public Shared ConnectionStringGenkaMdb As String
    ''' <summary>
    ''' The Mdb methods open this connection and close it in Finally.
    ''' </summary>
    Public Shared f_clsConGen As COMLIBRARY.OleDbDataConnection

#End Region

#Region "識別ID"

    ''' <summary>
    ''' Each constructor clears it to an empty string.
    ''' </summary>
    Public Shared strSikiID As String

#End Region

#Region "初期"

    Public Sub New()
        ' Must be set before Get_MyNum, which queries through it.
        MainConnection = New COMLIBRARY.DataConnection(CKRBASELIBRARY.ELREZOConnectionInfo.ConnectionStringKyu)

        ' Loads strDevice, which the next line needs. If SF003 has no row with ID 1, the False
        ' result is ignored and strDevice keeps its earlier value, possibly Nothing.
        Get_MyNum()

        GenkaDataSource = strDevice

        ' Built from GenkaDataSource, so this line must follow the assignment above.
        ConnectionStringGenkaMdb = GetOleDbConnectionString()
        f_clsConGen = New COMLIBRARY.OleDbDataConnection(ConnectionStringGenkaMdb)

        strSikiID = ""

    End Sub

    ''' <summary>
    ''' Runs the same steps as the parameterless constructor but reuses the caller's connection
    ''' object instead of building one from ConnectionStringKyu. MainConnection and the caller's
    ''' variable then refer to the same connection.
    ''' </summary>
    Public Sub New(ByRef clsConKyu As COMLIBRARY.DataConnection)
        MainConnection = clsConKyu

        Get_MyNum()

        GenkaDataSource = strDevice

        ConnectionStringGenkaMdb = GetOleDbConnectionString()
        f_clsConGen = New COMLIBRARY.OleDbDataConnection(ConnectionStringGenkaMdb)

        strSikiID = ""

    End Sub

#End Region


#Region "マイナンバーマスタ取得"

    ''' <summary>
    ''' Reads the control row of SF003 into the Shared settings. It returns False, without touching
    ''' them, when no row has ID 1. If several rows match, the last one read wins. Query errors are
    ''' not caught and reach the caller.
    ''' </summary>
    Public Shared Function Get_MyNum() As Boolean

        Dim strSql As String
        Dim dtResult As DataTable

        Get_MyNum = True
        strSql = "SELECT * FROM SF003 WHERE ID = 1 "
        dtResult = MainConnection.GetTableSchema(strSql, True)

        If dtResult.Rows.Count > 0 Then

            For Each Drow As DataRow In dtResult.Rows
                strDevice = Drow("格納デバイス").ToString()
                strPassword = Drow("権限パスワード").ToString()
                intKey1 = CnvCInt(Drow("KEY1"), 0)
                intKey2 = CnvCInt(Drow("KEY2"), 0)
                intKey3 = CnvCInt(Drow("KEY3"), 0)
                strComMyNumber = Drow("法人番号").ToString()
                strSikibetuID = Drow("識別ID").ToString()
            Next
        Else
            Return False
        End If

        Return True
    End Function

#End Region


#Region "原価データベース接続設定"

    ''' <summary>
    ''' Builds the Jet 4.0 connection string for the file in GenkaDataSource. The database password
    ''' clause is appended as raw text after the builder's output, so the builder does not process
    ''' it.
    ''' </summary>
    Public Shared Function GetOleDbConnectionString() As String
        '=========================================================================
        '　関数名    : GetOleDbConnectionString
        '　機能　 : 全てのデータベースで必須の下記内容でデータベースの
        '            接続文字列を返す
        '            DataSource,Provider
        '　備考　 :
        '   
        '   Jet OLEDB:Database password=<password>
        '   ・パスワードがある場合は追加
        '=========================================================================
        Dim oConnect As OleDbConnectionStringBuilder

        '----------------------------------------------
        '   マイナンバーデータベースが空なら（未設定でも既定値が設定されている為）、空白（一応）
        '----------------------------------------------
        If GenkaDataSource = "" Then
            ' VB treats Nothing as equal to "", so an unset path also returns here, and the
            ' OleDbDataConnection is then built from an empty string.
            Return ""
        End If

        oConnect = New OleDbConnectionStringBuilder
        oConnect.DataSource = GenkaDataSource
        oConnect.Provider = "Microsoft.Jet.Oledb.4.0"


        Return oConnect.ConnectionString & ";Jet OLEDB:Database Password=<DB_PASSWORD>"

    End Function

#End Region

#Region "マイナンバー管理マスタ取得"

    ''' <summary>
    ''' Loads one employee's SF005 flag row into the Shared flag properties and returns True when
    ''' the row exists. With no row it resets every flag to 0, sets intShainSQ to the requested SQ
    ''' and returns False, so no flags are left over from another employee. For example, a row with
    ''' 配偶者FLG 1 and 扶養FLG2 1 leaves intHaiguFlg = 1, DependentFlag2 = 1 and the other eight
    ''' dependent flags at 0.
    ''' </summary>
    Public Shared Function Get_SF005(ByVal lSyainSQ As Integer) As Boolean

        Dim strSql As String
        Dim dtResult As DataTable

        Try
            ' The SQ is an Integer, so the formatted condition is always numeric text.
            strSql = String.Format("SELECT * FROM SF005 WHERE 社員SQ = {0} ", lSyainSQ)

            dtResult = MainConnection.GetTableSchema(strSql, True)

            If dtResult.Rows.Count > 0 Then

                ' If several rows share the SQ, the last one read wins.
                For Each Drow As DataRow In dtResult.Rows
                    intShainSQ = CnvCInt(Drow("社員SQ"), 0)    '社員SQ
                    intHaiguFlg = CnvCInt(Drow("配偶者FLG"), 0)    '配偶者
                    DependentFlag1 = CnvCInt(Drow("扶養FLG1"), 0)    '扶養1
                    DependentFlag2 = CnvCInt(Drow("扶養FLG2"), 0)    '扶養2
                    DependentFlag3 = CnvCInt(Drow("扶養FLG3"), 0)    '扶養3
                    DependentFlag4 = CnvCInt(Drow("扶養FLG4"), 0)    '扶養4
                    DependentFlag5 = CnvCInt(Drow("扶養FLG5"), 0)    '扶養5
                    DependentFlag6 = CnvCInt(Drow("扶養FLG6"), 0)    '扶養6
                    DependentFlag7 = CnvCInt(Drow("扶養FLG7"), 0)    '扶養7
                    DependentFlag8 = CnvCInt(Drow("扶養FLG8"), 0)    '扶養8
                    DependentFlag9 = CnvCInt(Drow("扶養FLG9"), 0)    '扶養9
                Next

            Else
                intShainSQ = lSyainSQ     '社員SQ
                intHaiguFlg = 0    '配偶者
                DependentFlag1 = 0    '扶養1
                DependentFlag2 = 0    '扶養2
                DependentFlag3 = 0    '扶養3
                DependentFlag4 = 0    '扶養4
                DependentFlag5 = 0    '扶養5
                DependentFlag6 = 0    '扶養6
                DependentFlag7 = 0    '扶養7
                DependentFlag8 = 0    '扶養8
                DependentFlag9 = 0    '扶養9
                Return False
            End If

        Catch ex As Exception
            ' Rethrows the exception with its original stack, so no error is swallowed here.
            Throw
        End Try

        Return True
    End Function

#End Region

#Region "暗号化処理"

    ''' <summary>
    ''' Shifts each character code of pStrDrg up by key(position Mod 4), cycling through the four
    ''' key entries, and appends the result to pStrEnc. Because it appends, the caller must first
    ''' set pStrEnc to "", as MyNumWrite does. lDrg only has indexes 0 to 32, so an input of 34 or
    ''' more characters raises an index error.
    ''' </summary>
    Public Shared Sub Encrypt(ByVal pStrDrg As String, ByRef pStrEnc As String)

        Dim lCnt As Integer
        Dim lDrg(32) As Long
        Dim key() As Long = {0, 0, 0, 0}

        For lCnt = 0 To pStrDrg.Length - 1
            lDrg(lCnt) = Asc(pStrDrg(lCnt))
            lDrg(lCnt) += key(lCnt Mod 4)

            pStrEnc += Chr(lDrg(lCnt))
        Next
    End Sub

#End Region

#Region "復号化処理"

    ''' <summary>
    ''' Reverses Encrypt position by position: it subtracts, instead of adding, the key entry chosen
    ''' by position Mod 4, and appends the result to pStrEnc, which MyNumRead clears beforehand. The
    ''' same 33-character limit applies.
    ''' </summary>
    Public Shared Sub Decrypt(ByVal pStrDrg As String, ByRef pStrEnc As String)

        Dim lCnt As Integer
        Dim lDrg(32) As Long
        Dim key() As Long = {0, 0, 0, 0}

        For lCnt = 0 To pStrDrg.Length - 1
            lDrg(lCnt) = Asc(pStrDrg(lCnt))
            lDrg(lCnt) -= key(lCnt Mod 4)

            pStrEnc += Chr(lDrg(lCnt))
        Next

    End Sub

#End Region

#Region "識別ID書込み"

    ''' <summary>
    ''' Writes the value into the 識別ID column of DbCtl row ID 1. The value is placed in the SQL
    ''' without quotes, so it must already be valid literal text, such as a number. The Catch
    ''' rethrows, so callers get either True or an exception.
    ''' </summary>
    Public Shared Function WriteShikiID(ByVal strShikibetsuID As String) As Boolean

        Dim strSql As String
        WriteShikiID = True
        Try
            strSql = String.Format("UPDATE DbCtl SET 識別ID = {0} WHERE ID = 1 ", strShikibetsuID)

            Call f_clsConGen.ExecuteNonQuery(strSql)

        Catch ex As Exception
            WriteShikiID = False
            Throw
        Finally

            Call f_clsConGen.Close()
        End Try

    End Function

#End Region

#Region "識別ID読込み"

    ''' <summary>
    ''' Reads 識別ID from DbCtl row ID 1 into the ByRef argument. With no such row it returns False
    ''' and leaves the argument unchanged. It calls neither Open nor Close on f_clsConGen and does
    ''' not check strDevice.
    ''' </summary>
    Public Shared Function ReadShikiID(ByRef strShikibetsuID As String) As Boolean

        Dim strSql As String
        Dim dtResult As DataTable

        strSql = "SELECT * FROM DbCtl WHERE ID = 1 "
        dtResult = f_clsConGen.GetTableSchema(strSql, True)

        If dtResult.Rows.Count > 0 Then

            For Each Drow As DataRow In dtResult.Rows
                strShikibetsuID = Drow("識別ID").ToString()
            Next
        Else
            Return False
        End If

        Return True
    End Function

#End Region

#Region "マイナンバー管理マスタ書込み"

    ''' <summary>
    ''' Records in SF005 that an employee has a number of kind iKbn. It first calls Get_SF005, which
    ''' also refreshes the Shared flags, to learn whether the row exists. It then updates that one
    ''' flag column to 1, or inserts a whole row with only that flag set. For example, support3 (13)
    ''' for an employee with no row inserts (SQ,0,0,0,1,0,0,0,0,0,0), and with a row it runs UPDATE
    ''' SF005 SET 扶養FLG3 = 1.
    ''' </summary>
    Public Shared Function WriteSF005(ByVal lSyainSQ As Integer, ByVal iKbn As Integer) As Boolean

        Dim strSql As String
        Dim flg As Boolean
        Dim str As String

        Dim iHaiguFlg As Integer = 0
        Dim iFuyoFlg1 As Integer = 0
        Dim iFuyoFlg2 As Integer = 0
        Dim iFuyoFlg3 As Integer = 0
        Dim iFuyoFlg4 As Integer = 0
        Dim iFuyoFlg5 As Integer = 0
        Dim iFuyoFlg6 As Integer = 0
        Dim iFuyoFlg7 As Integer = 0
        Dim iFuyoFlg8 As Integer = 0
        Dim iFuyoFlg9 As Integer = 0

        flg = Get_SF005(lSyainSQ)   '有無を確認

        str = ""
        ' Maps the kind to its flag column name and the matching insert value. The mine kind and
        ' unknown kinds leave str empty and every insert value at 0.
        Select Case iKbn
            Case MyNumberKind.partner
                str = "配偶者FLG"
                iHaiguFlg = 1
            Case MyNumberKind.support1
                str = "扶養FLG1"
                iFuyoFlg1 = 1
            Case MyNumberKind.support2
                str = "扶養FLG2"
                iFuyoFlg2 = 1
            Case MyNumberKind.support3
                str = "扶養FLG3"
                iFuyoFlg3 = 1
            Case MyNumberKind.support4
                str = "扶養FLG4"
                iFuyoFlg4 = 1
            Case MyNumberKind.support5
                str = "扶養FLG5"
                iFuyoFlg5 = 1
            Case MyNumberKind.support6
                str = "扶養FLG6"
                iFuyoFlg6 = 1
            Case MyNumberKind.support7
                str = "扶養FLG7"
                iFuyoFlg7 = 1
            Case MyNumberKind.support8
                str = "扶養FLG8"
                iFuyoFlg8 = 1
            Case MyNumberKind.support9
                str = "扶養FLG9"
                iFuyoFlg9 = 1
        End Select

        ' A row alone marks the employee's own number, so mine with an existing row needs no
        ' write. Mine without a row falls through and inserts an all-zero row.
        If flg = True And str = "" Then     '自身は行があればよい（立てるFLGがない）
            Return True
        End If

        Try

            MainConnection.Open()

            If flg = True Then
                ' str comes only from the fixed column names above, never from caller text.
                strSql = String.Format("UPDATE SF005 SET {0} = 1 WHERE 社員SQ = {1} ", str, lSyainSQ)

            Else
                strSql = String.Format("INSERT INTO SF005 VALUES({0},{1},{2},{3},{4},{5},{6},{7},{8},{9},{10}) ", lSyainSQ, iHaiguFlg, iFuyoFlg1, iFuyoFlg2, iFuyoFlg3, iFuyoFlg4, iFuyoFlg5, iFuyoFlg6, iFuyoFlg7, iFuyoFlg8, iFuyoFlg9)
            End If
            Call MainConnection.ExecuteNonQuery(strSql)

            flg = True

        Catch ex As Exception
            ' The exception is rethrown, so this False is never returned; callers get True or an
            ' exception.
            flg = False
            Throw
        Finally
            MainConnection.Close()
        End Try
        Return flg
    End Function

#End Region

#Region "マイナンバー管理マスタ削除"

    ''' <summary>
    ''' Reverses WriteSF005. For mine it deletes the employee's whole SF005 row; for any other kind
    ''' it sets that kind's flag back to 0. It returns False without writing when the employee has
    ''' no row, which also resets the Shared flags through Get_SF005.
    ''' </summary>
    Public Shared Function DelSF005(ByVal lSyainSQ As Integer, ByVal iKbn As Integer) As Boolean

        Dim strSql As String
        Dim flg As Boolean
        Dim str As String

        flg = Get_SF005(lSyainSQ)

        If flg = False Then
            Return False
        End If

        ' Uses the same kind-to-column mapping as WriteSF005. Mine leaves str empty because its
        ' branch deletes the row instead.
        str = ""
        Select Case iKbn
            Case MyNumberKind.partner
                str = "配偶者FLG"
            Case MyNumberKind.support1
                str = "扶養FLG1"
            Case MyNumberKind.support2
                str = "扶養FLG2"
            Case MyNumberKind.support3
                str = "扶養FLG3"
            Case MyNumberKind.support4
                str = "扶養FLG4"
            Case MyNumberKind.support5
                str = "扶養FLG5"
            Case MyNumberKind.support6
                str = "扶養FLG6"
            Case MyNumberKind.support7
                str = "扶養FLG7"
            Case MyNumberKind.support8
                str = "扶養FLG8"
            Case MyNumberKind.support9
                str = "扶養FLG9"
        End Select

        Try

            MainConnection.Open()
            ' Open must come before BeginTransaction, and CommitTransaction must come before the
            ' Close in Finally.
            MainConnection.BeginTransaction()

            ' Deleting the row removes every flag at once, so the employee's partner and
            ' dependents lose their SF005 marks as well.
            If iKbn = MyNumberKind.mine Then    '削除する時
                strSql = String.Format("DELETE FROM SF005 WHERE 社員SQ = {0} ", lSyainSQ)
            Else
                strSql = String.Format("UPDATE SF005 SET {0} = 0 WHERE 社員SQ = {1} ", str, lSyainSQ)
            End If
            Call MainConnection.ExecuteNonQuery(strSql)

            MainConnection.CommitTransaction()

            flg = True

        Catch ex As Exception
            ' Undoes the DELETE or UPDATE before the exception is rethrown to the caller.
            MainConnection.RollbackTransaction()
            flg = False
            Throw
        Finally
            MainConnection.Close()
        End Try
        Return flg
    End Function

#End Region

#Region "マイナンバーマスタ書込み"

    ''' <summary>
    ''' Stores three already-encrypted strings for one kind in DbNum, creating the employee's row
    ''' when none exists. A new row takes the next SQ from the 発行済みSQ counter in DbCtl, which is
    ''' written back and returned through intSyainSQ. iSyoriFlg reports 1 after an insert and 2
    ''' after an update, and WriteLog turns it into the operation text. The method returns False
    ''' when the file at strDevice is missing or DbCtl has no row with ID 1, and rethrows any
    ''' database error.
    ''' </summary>
    Public Shared Function WriteMyNumMdb(ByRef intSyainSQ As Integer, ByVal iKbn As Integer, ByVal strMyNum1 As String, ByVal strMyNum2 As String, ByVal strMyNum3 As String, ByRef iSyoriFlg As Integer) As Boolean

        Dim strSql As String
        Dim dtReader As DataTable

        WriteMyNumMdb = True

        Try

            ' Set before the file check, so an early False return leaves 2 in iSyoriFlg.
            iSyoriFlg = 2   '更新のはず
            ' Checks the path loaded by the latest Get_MyNum, while f_clsConGen was built from the
            ' path that held at construction.
            If File.Exists(strDevice) = False Then
                ShowInfomation("マイナンバー情報が登録されていません。" & vbCrLf & vbCrLf & vbCrLf & "「給与システム」－「特殊処理」－「コントロール設定」にて        " & vbCrLf & vbCrLf & "マイナンバー情報を設定してください。" & vbCrLf & "　")

                Return False

            End If

            ' Doubling single quotes keeps each value inside its '...' literal, because the
            ' strings are embedded between single quotes in the SQL below.
            strMyNum1 = Replace(strMyNum1, "'", "''")
            strMyNum2 = Replace(strMyNum2, "'", "''")
            strMyNum3 = Replace(strMyNum3, "'", "''")

            f_clsConGen.Open()

            ' DbNum holds one row per employee, keyed by SQ. Zero rows leads to an insert; any
            ' other count leads to an update.
            strSql = String.Format("SELECT * FROM DbNum WHERE SQ = {0} ", intSyainSQ)

            dtReader = f_clsConGen.GetTableSchema(strSql, True)

            Select Case dtReader.Rows.Count
                Case 0
                    '新規追加時

                    strSql = "SELECT * FROM DbCtl WHERE ID = 1 "

                    dtReader = f_clsConGen.GetTableSchema(strSql, True)

                    If dtReader.Rows.Count > 0 Then
                        For Each Drow As DataRow In dtReader.Rows

                            Dim lastSqNum As Integer
                            ' For example, a 発行済みSQ of 41 becomes 42, DbCtl is updated to 42, and
                            ' the new DbNum row and the caller both receive SQ 42.
                            lastSqNum = CInt(Drow("発行済みSQ").ToString())
                            lastSqNum = lastSqNum + 1
                            strSql = String.Format("UPDATE DbCtl SET 発行済みSQ = {0} WHERE ID = 1 ", lastSqNum)
                            Call f_clsConGen.ExecuteNonQuery(strSql)

                            intSyainSQ = lastSqNum
                        Next
                    Else
                        Return False

                    End If

                    ' DbNum has SQ followed by 33 text columns, three per kind in enum order:
                    ' mine, partner, then dependents 1 to 9. Each insert puts the three values in
                    ' its kind's slot and '' everywhere else. Counting SQ as column 1, support1
                    ' fills columns 8 to 10.
                    Dim strSql1 As String = ""      '追加SQL

                    Select Case iKbn
                        Case MyNumberKind.mine
                            strSql1 = String.Format("INSERT INTO DbNum VALUES({0},'{1}','{2}','{3}','','','','','','','','','','','','','','','','','','','','','','','','','','','','','','')", intSyainSQ, strMyNum1, strMyNum2, strMyNum3)
                        Case MyNumberKind.partner
                            strSql1 = String.Format("INSERT INTO DbNum VALUES({0},'','','','{1}','{2}','{3}','','','','','','','','','','','','','','','','','','','','','','','','','','','')", intSyainSQ, strMyNum1, strMyNum2, strMyNum3)
                        Case MyNumberKind.support1
                            strSql1 = String.Format("INSERT INTO DbNum VALUES({0},'','','','','','','{1}','{2}','{3}','','','','','','','','','','','','','','','','','','','','','','','','')", intSyainSQ, strMyNum1, strMyNum2, strMyNum3)
                        Case MyNumberKind.support2
                            strSql1 = String.Format("INSERT INTO DbNum VALUES({0},'','','','','','','','','','{1}','{2}','{3}','','','','','','','','','','','','','','','','','','','','','')", intSyainSQ, strMyNum1, strMyNum2, strMyNum3)
                        Case MyNumberKind.support3
                            strSql1 = String.Format("INSERT INTO DbNum VALUES({0},'','','','','','','','','','','','','{1}','{2}','{3}','','','','','','','','','','','','','','','','','','')", intSyainSQ, strMyNum1, strMyNum2, strMyNum3)
                        Case MyNumberKind.support4
                            strSql1 = String.Format("INSERT INTO DbNum VALUES({0},'','','','','','','','','','','','','','','','{1}','{2}','{3}','','','','','','','','','','','','','','','')", intSyainSQ, strMyNum1, strMyNum2, strMyNum3)
                        Case MyNumberKind.support5
                            strSql1 = String.Format("INSERT INTO DbNum VALUES({0},'','','','','','','','','','','','','','','','','','','{1}','{2}','{3}','','','','','','','','','','','','')", intSyainSQ, strMyNum1, strMyNum2, strMyNum3)
                        Case MyNumberKind.support6
                            strSql1 = String.Format("INSERT INTO DbNum VALUES({0},'','','','','','','','','','','','','','','','','','','','','','{1}','{2}','{3}','','','','','','','','','')", intSyainSQ, strMyNum1, strMyNum2, strMyNum3)
                        Case MyNumberKind.support7
                            strSql1 = String.Format("INSERT INTO DbNum VALUES({0},'','','','','','','','','','','','','','','','','','','','','','','','','{1}','{2}','{3}','','','','','','')", intSyainSQ, strMyNum1, strMyNum2, strMyNum3)
                        Case MyNumberKind.support8
                            strSql1 = String.Format("INSERT INTO DbNum VALUES({0},'','','','','','','','','','','','','','','','','','','','','','','','','','','','{1}','{2}','{3}','','','')", intSyainSQ, strMyNum1, strMyNum2, strMyNum3)
                        Case MyNumberKind.support9
                            strSql1 = String.Format("INSERT INTO DbNum VALUES({0},'','','','','','','','','','','','','','','','','','','','','','','','','','','','','','','{1}','{2}','{3}')", intSyainSQ, strMyNum1, strMyNum2, strMyNum3)

                    End Select
                    ' After this insert only one kind is filled; any later kind for the same
                    ' employee goes through the update branch.
                    Call f_clsConGen.ExecuteNonQuery(strSql1)
                    iSyoriFlg = 1   '追加のはず

                Case Else   '更新時

                    Dim strSql1 As String = ""      'マイナンバー１
                    Dim strSql2 As String = ""      'マイナンバー２
                    Dim strSql3 As String = ""      'マイナンバー３

                    ' Maps the kind to the names of its three columns, so only these fixed names
                    ' reach the SQL.
                    Select Case iKbn
                        Case MyNumberKind.mine
                            strSql1 = "マイナンバー1"
                            strSql2 = "マイナンバー2"
                            strSql3 = "マイナンバー3"
                        Case MyNumberKind.partner
                            strSql1 = "配偶者_マイナンバー1"
                            strSql2 = "配偶者_マイナンバー2"
                            strSql3 = "配偶者_マイナンバー3"
                        Case MyNumberKind.support1
                            strSql1 = "扶養1_マイナンバー1"
                            strSql2 = "扶養1_マイナンバー2"
                            strSql3 = "扶養1_マイナンバー3"
                        Case MyNumberKind.support2
                            strSql1 = "扶養2_マイナンバー1"
                            strSql2 = "扶養2_マイナンバー2"
                            strSql3 = "扶養2_マイナンバー3"
                        Case MyNumberKind.support3
                            strSql1 = "扶養3_マイナンバー1"
                            strSql2 = "扶養3_マイナンバー2"
                            strSql3 = "扶養3_マイナンバー3"
                        Case MyNumberKind.support4
                            strSql1 = "扶養4_マイナンバー1"
                            strSql2 = "扶養4_マイナンバー2"
                            strSql3 = "扶養4_マイナンバー3"
                        Case MyNumberKind.support5
                            strSql1 = "扶養5_マイナンバー1"
                            strSql2 = "扶養5_マイナンバー2"
                            strSql3 = "扶養5_マイナンバー3"
                        Case MyNumberKind.support6
                            strSql1 = "扶養6_マイナンバー1"
                            strSql2 = "扶養6_マイナンバー2"
                            strSql3 = "扶養6_マイナンバー3"
                        Case MyNumberKind.support7
                            strSql1 = "扶養7_マイナンバー1"
                            strSql2 = "扶養7_マイナンバー2"
                            strSql3 = "扶養7_マイナンバー3"
                        Case MyNumberKind.support8
                            strSql1 = "扶養8_マイナンバー1"
                            strSql2 = "扶養8_マイナンバー2"
                            strSql3 = "扶養8_マイナンバー3"
                        Case MyNumberKind.support9
                            strSql1 = "扶養9_マイナンバー1"
                            strSql2 = "扶養9_マイナンバー2"
                            strSql3 = "扶養9_マイナンバー3"
                    End Select

                    ' Overwrites only this kind's three columns, so the numbers of other family
                    ' members in the same row are kept.
                    strSql = String.Format("UPDATE DbNum SET {0} = '{1}' , {2} = '{3}' , {4} = '{5}' WHERE SQ = {6} ",
                                            strSql1, strMyNum1, strSql2, strMyNum2, strSql3, strMyNum3, intSyainSQ)
                    Call f_clsConGen.ExecuteNonQuery(strSql)
            End Select

        Catch ex As Exception
            WriteMyNumMdb = False
            Throw
        Finally
            ' Finally runs on every exit from the Try, including the early False returns.
            f_clsConGen.Close()
        End Try

    End Function

#End Region

#Region "マイナンバーマスタ読込み"

    ''' <summary>
    ''' Returns through the three ByRef strings the stored, still encrypted values of one kind from
    ''' an employee's DbNum row. When the row is missing or the kind matches no Case, the outputs
    ''' are empty strings and the result is still True. False comes only from a missing file at
    ''' strDevice, and database errors are rethrown.
    ''' </summary>
    Public Shared Function ReadMyNumMdb(ByVal intSyainSQ As Integer, ByVal iKbn As Integer,
                                        ByRef strMyNum1 As String, ByRef strMyNum2 As String, ByRef strMyNum3 As String) As Boolean
        Dim strSql As String
        Dim dtResult As DataTable

        Dim strNum1 As String = ""      'マイナンバー１
        Dim strNum2 As String = ""      'マイナンバー２
        Dim strNum3 As String = ""      'マイナンバー３

        ReadMyNumMdb = True

        Try

            If File.Exists(strDevice) = False Then
                ShowInfomation("マイナンバー情報が登録されていません。" & vbCrLf & vbCrLf & vbCrLf & "「給与システム」－「特殊処理」－「コントロール設定」にて        " & vbCrLf & vbCrLf & "マイナンバー情報を設定してください。" & vbCrLf & "　")

                Return False

            End If

            f_clsConGen.Open()

            strSql = String.Format("SELECT * FROM DbNum WHERE SQ = {0} ", intSyainSQ)

            dtResult = f_clsConGen.GetTableSchema(strSql, True)
            If dtResult.Rows.Count > 0 Then
                For Each DRow As DataRow In dtResult.Rows

                    ' Reset for each row, so with several rows the last one read wins.
                    strNum1 = ""
                    strNum2 = ""
                    strNum3 = ""
                    Select Case iKbn
                        Case MyNumberKind.mine
                            strNum1 = DRow("マイナンバー1").ToString()
                            strNum2 = DRow("マイナンバー2").ToString()
                            strNum3 = DRow("マイナンバー3").ToString()
                        Case MyNumberKind.partner
                            strNum1 = DRow("配偶者_マイナンバー1").ToString()
                            strNum2 = DRow("配偶者_マイナンバー2").ToString()
                            strNum3 = DRow("配偶者_マイナンバー3").ToString()
                        Case MyNumberKind.support1
                            strNum1 = DRow("扶養1_マイナンバー1").ToString()
                            strNum2 = DRow("扶養1_マイナンバー2").ToString()
                            strNum3 = DRow("扶養1_マイナンバー3").ToString()
                        Case MyNumberKind.support2
                            strNum1 = DRow("扶養2_マイナンバー1").ToString()
                            strNum2 = DRow("扶養2_マイナンバー2").ToString()
                            strNum3 = DRow("扶養2_マイナンバー3").ToString()
                        Case MyNumberKind.support3
                            strNum1 = DRow("扶養3_マイナンバー1").ToString()
                            strNum2 = DRow("扶養3_マイナンバー2").ToString()
                            strNum3 = DRow("扶養3_マイナンバー3").ToString()
                        Case MyNumberKind.support4
                            strNum1 = DRow("扶養4_マイナンバー1").ToString()
                            strNum2 = DRow("扶養4_マイナンバー2").ToString()
                            strNum3 = DRow("扶養4_マイナンバー3").ToString()
                        Case MyNumberKind.support5
                            strNum1 = DRow("扶養5_マイナンバー1").ToString()
                            strNum2 = DRow("扶養5_マイナンバー2").ToString()
                            strNum3 = DRow("扶養5_マイナンバー3").ToString()
                        Case MyNumberKind.support6
                            strNum1 = DRow("扶養6_マイナンバー1").ToString()
                            strNum2 = DRow("扶養6_マイナンバー2").ToString()
                            strNum3 = DRow("扶養6_マイナンバー3").ToString()
                        Case MyNumberKind.support7
                            strNum1 = DRow("扶養7_マイナンバー1").ToString()
                            strNum2 = DRow("扶養7_マイナンバー2").ToString()
                            strNum3 = DRow("扶養7_マイナンバー3").ToString()
                        Case MyNumberKind.support8
                            strNum1 = DRow("扶養8_マイナンバー1").ToString()
                            strNum2 = DRow("扶養8_マイナンバー2").ToString()
                            strNum3 = DRow("扶養8_マイナンバー3").ToString()
                        Case MyNumberKind.support9
                            strNum1 = DRow("扶養9_マイナンバー1").ToString()
                            strNum2 = DRow("扶養9_マイナンバー2").ToString()
                            strNum3 = DRow("扶養9_マイナンバー3").ToString()
                    End Select

                Next
            End If
            ' Assigned even when no row was found, which replaces whatever the caller passed in
            ' with "".
            strMyNum1 = strNum1
            strMyNum2 = strNum2
            strMyNum3 = strNum3

        Catch ex As Exception
            ReadMyNumMdb = False
            Throw

        Finally
            f_clsConGen.Close()
        End Try
    End Function

#End Region

#Region "マイナンバーマスタ削除"

    ''' <summary>
    ''' Removes numbers from the employee's DbNum row. For mine it deletes the whole row, taking
    ''' every family member's numbers with it; any other kind blanks only its three columns. A
    ''' missing row shows a message and returns False, and a missing file at strDevice shows the
    ''' setup message and returns False. intSyainSQ is ByRef but is never changed here.
    ''' </summary>
    Public Shared Function DelMyNumMdb(ByRef intSyainSQ As Integer, ByVal iKbn As Integer) As Boolean

        Dim strSql As String
        Dim dtReader As DataTable

        DelMyNumMdb = True

        Try

            If File.Exists(strDevice) = False Then
                ShowInfomation("マイナンバー情報が登録されていません。" & vbCrLf & vbCrLf & vbCrLf & "「給与システム」－「特殊処理」－「コントロール設定」にて        " & vbCrLf & vbCrLf & "マイナンバー情報を設定してください。" & vbCrLf & "　")
                Return False

            End If
            f_clsConGen.Open()

            strSql = String.Format("SELECT * FROM DbNum WHERE SQ = {0} ", intSyainSQ)

            dtReader = f_clsConGen.GetTableSchema(strSql, True)
            If dtReader.Rows.Count > 0 Then    '削除

                Dim strSql1 As String = ""      'マイナンバー１
                Dim strSql2 As String = ""      'マイナンバー２
                Dim strSql3 As String = ""      'マイナンバー３

                Select Case iKbn
                    Case MyNumberKind.mine
                        strSql1 = "マイナンバー1"
                        strSql2 = "マイナンバー2"
                        strSql3 = "マイナンバー3"
                    Case MyNumberKind.partner
                        strSql1 = "配偶者_マイナンバー1"
                        strSql2 = "配偶者_マイナンバー2"
                        strSql3 = "配偶者_マイナンバー3"
                    Case MyNumberKind.support1
                        strSql1 = "扶養1_マイナンバー1"
                        strSql2 = "扶養1_マイナンバー2"
                        strSql3 = "扶養1_マイナンバー3"
                    Case MyNumberKind.support2
                        strSql1 = "扶養2_マイナンバー1"
                        strSql2 = "扶養2_マイナンバー2"
                        strSql3 = "扶養2_マイナンバー3"
                    Case MyNumberKind.support3
                        strSql1 = "扶養3_マイナンバー1"
                        strSql2 = "扶養3_マイナンバー2"
                        strSql3 = "扶養3_マイナンバー3"
                    Case MyNumberKind.support4
                        strSql1 = "扶養4_マイナンバー1"
                        strSql2 = "扶養4_マイナンバー2"
                        strSql3 = "扶養4_マイナンバー3"
                    Case MyNumberKind.support5
                        strSql1 = "扶養5_マイナンバー1"
                        strSql2 = "扶養5_マイナンバー2"
                        strSql3 = "扶養5_マイナンバー3"
                    Case MyNumberKind.support6
                        strSql1 = "扶養6_マイナンバー1"
                        strSql2 = "扶養6_マイナンバー2"
                        strSql3 = "扶養6_マイナンバー3"
                    Case MyNumberKind.support7
                        strSql1 = "扶養7_マイナンバー1"
                        strSql2 = "扶養7_マイナンバー2"
                        strSql3 = "扶養7_マイナンバー3"
                    Case MyNumberKind.support8
                        strSql1 = "扶養8_マイナンバー1"
                        strSql2 = "扶養8_マイナンバー2"
                        strSql3 = "扶養8_マイナンバー3"
                    Case MyNumberKind.support9
                        strSql1 = "扶養9_マイナンバー1"
                        strSql2 = "扶養9_マイナンバー2"
                        strSql3 = "扶養9_マイナンバー3"
                End Select


                If iKbn = MyNumberKind.mine Then    '削除する時
                    ' Deleting the row does not lower the 発行済みSQ counter in DbCtl, so the next
                    ' insert for this employee gets a new SQ.
                    strSql = String.Format("DELETE FROM DbNum WHERE SQ = {0} ", intSyainSQ)
                Else
                    strSql = String.Format("UPDATE DbNum SET {0} = '' , {1} = '' , {2} = '' WHERE SQ = {3} ",
                                                 strSql1, strSql2, strSql3, intSyainSQ)
                End If

                Call f_clsConGen.ExecuteNonQuery(strSql)

            Else
                ShowInfomation("マイナンバーが登録されていません。")
                Return False

            End If

        Catch ex As Exception
            DelMyNumMdb = False
            Throw
        Finally
            f_clsConGen.Close()
        End Try
    End Function

#End Region


#Region "マイナンバー書込み処理"

    ''' <summary>
    ''' Saves one number for an employee in a fixed order: encrypt the three parts, write DbNum,
    ''' record the operation in SF004, then set the SF005 flag, stopping at the first False. SyainSQ
    ''' is ByRef because WriteMyNumMdb may allocate a new SQ, which is passed back to the caller and
    ''' used as the SF005 key. SyainCd is used only for the log row.
    ''' </summary>
    Public Shared Function MyNumWrite(ByRef SyainSQ As Integer, ByVal SyainCd As Integer, ByVal iKbn As Integer, ByVal strMyNum1 As String, ByVal strMyNum2 As String, ByVal strMyNum3 As String) As Boolean

        Dim strMyNumer1 As String
        Dim strMyNumer2 As String
        Dim strMyNumer3 As String
        Dim bResultRd As Boolean
        Dim iSyoriFlg As Integer = 0
        Dim strCallName As String = ""
        Dim iSyainSQ As Integer

        strMyNumer1 = ""
        strMyNumer2 = ""
        strMyNumer3 = ""

        ' Each Encrypt appends to its target, which is why the three outputs are set to "" above.
        Call Encrypt(strMyNum1, strMyNumer1)      '暗号化
        Call Encrypt(strMyNum2, strMyNumer2)      '暗号化
        Call Encrypt(strMyNum3, strMyNumer3)      '暗号化

        ' Refreshes strDevice so that the file check in WriteMyNumMdb sees the current SF003
        ' setting.
        Call Get_MyNum()

        iSyainSQ = SyainSQ
        '共通MDB書込み
        bResultRd = WriteMyNumMdb(iSyainSQ, iKbn, strMyNumer1, strMyNumer2, strMyNumer3, iSyoriFlg)
        If bResultRd = False Then
            Return False

        Else
            ' Copies back the SQ allocated for a new DbNum row; for an existing row the value is
            ' unchanged.
            If SyainSQ <> iSyainSQ Then
                SyainSQ = iSyainSQ
            End If
        End If

        'LOG書込み
        bResultRd = WriteLog(SyainCd, iKbn, iSyoriFlg, strCallName)
        ' The log above uses the iSyoriFlg of 1 or 2 returned by WriteMyNumMdb and an empty caller
        ' name, so it reads, for example, 配偶者マイナンバー追加.
        If bResultRd = False Then
            Return False

        End If

        ' Passes the DbNum SQ, so SF005 and DbNum share the same employee key.
        bResultRd = WriteSF005(iSyainSQ, iKbn)
        If bResultRd = False Then
            Return False

        End If

        Return True
    End Function

#End Region

#Region "マイナンバー削除処理"

    ''' <summary>
    ''' Deletes one number: clears it in DbNum, logs a 削除 row, then clears the SF005 flag or row,
    ''' stopping at the first False. Earlier steps are not undone when a later one fails. A DbNum
    ''' deletion therefore stays even if DelSF005 then finds no SF005 row.
    ''' </summary>
    Public Shared Function MyNumDel(ByVal SyainSQ As Integer, ByVal SyainCd As Integer, ByVal iKbn As Integer) As Boolean

        Dim bResultRd As Boolean
        Dim iSyainSQ As Integer

        ' The value 3 selects the 削除 text in WriteLog.
        Dim iSyoriFlg As Integer = 3    '削除
        Dim strCallName As String = ""

        Call Get_MyNum()

        iSyainSQ = SyainSQ
        '共通MDB削除
        bResultRd = DelMyNumMdb(iSyainSQ, iKbn)
        If bResultRd = False Then
            Return False

        End If

        'LOG書込み
        bResultRd = WriteLog(SyainCd, iKbn, iSyoriFlg, strCallName)
        If bResultRd = False Then
            Return False

        End If

        bResultRd = DelSF005(iSyainSQ, iKbn)
        If bResultRd = False Then
            Return False

        End If

        Return True
    End Function

#End Region

#Region "マイナンバー読込み処理"

    ''' <summary>
    ''' Returns one decrypted number, but only when SF005 says it exists. The employee must have an
    ''' SF005 row, and for partner or a dependent that kind's flag must be 1; mine needs only the
    ''' row. It then reads DbNum, decrypts the three parts into the ByRef outputs, and logs an
    ''' inquiry naming strCallName. Each refusal returns False without touching the outputs and
    ''' without writing a log row.
    ''' </summary>
    Public Shared Function MyNumRead(ByVal SyainSQ As Integer, ByVal SyainCd As Integer, ByVal iKbn As Integer, ByVal strCallName As String, ByRef strMyNum1 As String, ByRef strMyNum2 As String, ByRef strMyNum3 As String) As Boolean

        Dim strMyNumer1 As String
        Dim strMyNumer2 As String
        Dim strMyNumer3 As String
        Dim bResultRd As Boolean
        Dim iSyoriFlg As Integer = 0

        Dim flg As Boolean

        strMyNumer1 = ""    '暗号化
        strMyNumer2 = ""
        strMyNumer3 = ""

        ' Also refreshes the Shared flags that the Select below checks.
        flg = Get_SF005(SyainSQ)
        If flg = False Then
            Return False

        Else    '管理マスタ
            ' For example, support4 (14) passes only when DependentFlag4 is 1. An unknown kind
            ' matches no Case and passes, as mine does.
            Select Case iKbn
                Case MyNumberKind.partner
                    If intHaiguFlg <> 1 Then
                        Return False

                    End If
                Case MyNumberKind.support1
                    If DependentFlag1 <> 1 Then
                        Return False

                    End If
                Case MyNumberKind.support2
                    If DependentFlag2 <> 1 Then
                        Return False

                    End If
                Case MyNumberKind.support3
                    If DependentFlag3 <> 1 Then
                        Return False

                    End If
                Case MyNumberKind.support4
                    If DependentFlag4 <> 1 Then
                        Return False

                    End If
                Case MyNumberKind.support5
                    If DependentFlag5 <> 1 Then
                        Return False

                    End If
                Case MyNumberKind.support6
                    If DependentFlag6 <> 1 Then
                        Return False

                    End If
                Case MyNumberKind.support7
                    If DependentFlag7 <> 1 Then
                        Return False

                    End If
                Case MyNumberKind.support8
                    If DependentFlag8 <> 1 Then
                        Return False

                    End If
                Case MyNumberKind.support9
                    If DependentFlag9 <> 1 Then
                        Return False

                    End If
            End Select
        End If

        ' Called after the flag check so that strDevice is current when ReadMyNumMdb tests the
        ' file.
        Call Get_MyNum()

        '共通MDB読込み
        bResultRd = ReadMyNumMdb(SyainSQ, iKbn, strMyNumer1, strMyNumer2, strMyNumer3)
        If bResultRd = False Then
            Return False

        Else
            ' Decrypt appends, so the outputs are emptied first; otherwise leftover caller text
            ' would prefix the result.
            strMyNum1 = ""      '復号化は後ろに足していく
            strMyNum2 = ""
            strMyNum3 = ""
            Call Decrypt(strMyNumer1, strMyNum1)      '復号化
            Call Decrypt(strMyNumer2, strMyNum2)      '復号化
            Call Decrypt(strMyNumer3, strMyNum3)      '復号化

            'LOG書込み
            bResultRd = WriteLog(SyainCd, iKbn, iSyoriFlg, strCallName)
            ' The log above is written only after a successful read, including one where the row
            ' was missing and the outputs are empty. With iSyoriFlg 0, a caller name X and
            ' support2, the text is 扶養2マイナンバーXから問合.
            If bResultRd = False Then
                Return False

            End If
        End If

        Return True
    End Function

#End Region

#Region "識別ID書込み処理"

    ''' <summary>
    ''' Refreshes the SF003 settings, then writes the 識別ID into DbCtl; any database error propagates
    ''' from WriteShikiID.
    ''' </summary>
    Public Shared Function ShikiIdWrite(ByVal strShikiId As String) As Boolean

        Call Get_MyNum()

        If WriteShikiID(strShikiId) = False Then
            Return False
        End If

        Return True
    End Function

#End Region

#Region "識別ID読込み処理"

    ''' <summary>
    ''' Reads 識別ID straight from DbCtl without calling Get_MyNum first.
    ''' </summary>
    Public Shared Function ShikiIdRead(ByRef strShikiId As String) As Boolean

        If ReadShikiID(strShikiId) = False Then
            Return False
        End If

        Return True
    End Function

#End Region

#Region "LOG書込み"

    ''' <summary>
    ''' Appends one audit row to SF004 holding the machine name, the employee code, an operation
    ''' text built from the kind and iSyoriFlg, and the current local time. The operation text is
    ''' the kind label followed by the action: 1, 2 and 3 give 追加, 更新 and 削除, and 0 gives the caller
    ''' name plus から問合. For example, partner with 2 gives 配偶者マイナンバー更新, while mine has no label, so
    ''' its text is just the action.
    ''' </summary>
    Public Shared Function WriteLog(ByVal lSyainCd As Integer, ByVal iKbn As Integer, ByVal iSyoriFlg As Integer, ByVal strCallName As String) As Boolean

        Dim strSql As String
        Dim strComputerName As String
        Dim strSousa As String

        Dim strSou1 As String
        Dim strSou2 As String

        WriteLog = True

        strComputerName = System.Environment.MachineName    '端末名

        strSou1 = ""
        Select Case iKbn
            Case MyNumberKind.partner
                strSou1 = "配偶者マイナンバー"
            Case MyNumberKind.support1
                strSou1 = "扶養1マイナンバー"
            Case MyNumberKind.support2
                strSou1 = "扶養2マイナンバー"
            Case MyNumberKind.support3
                strSou1 = "扶養3マイナンバー"
            Case MyNumberKind.support4
                strSou1 = "扶養4マイナンバー"
            Case MyNumberKind.support5
                strSou1 = "扶養5マイナンバー"
            Case MyNumberKind.support6
                strSou1 = "扶養6マイナンバー"
            Case MyNumberKind.support7
                strSou1 = "扶養7マイナンバー"
            Case MyNumberKind.support8
                strSou1 = "扶養8マイナンバー"
            Case MyNumberKind.support9
                strSou1 = "扶養9マイナンバー"
        End Select

        strSou2 = ""
        ' A value other than 0 to 3 leaves the action empty, so only the kind label is logged.
        Select Case iSyoriFlg
            Case 0
                strSou2 = strCallName
                strSou2 = strSou2 & "から問合"
            Case 1
                strSou2 = strSou2 & "追加"
            Case 2
                strSou2 = strSou2 & "更新"
            Case 3
                strSou2 = strSou2 & "削除"
        End Select

        strSousa = strSou1 & strSou2

        Try

            ' Opens MainConnection for this single insert and closes it in Finally, as WriteSF005
            ' and DelSF005 do.
            MainConnection.Open()

            ' The machine name and operation text have their single quotes doubled before quoting.
            ' The time uses single-letter month, day, hour, minute and second fields, so those
            ' parts are not zero-padded.
            strSql = String.Format("INSERT INTO SF004 VALUES('{0}',{1},'{2}','{3}') ",
                                    Replace(strComputerName, "'", "''"),
                                    lSyainCd,
                                    Replace(strSousa, "'", "''"),
                                    Date.Now.ToString("yyyy/M/d H:m:s"))
            Call MainConnection.ExecuteNonQuery(strSql)

        Catch ex As Exception
            ' Rethrown, so callers such as MyNumWrite see an exception rather than False.
            WriteLog = False
            Throw
        Finally
            MainConnection.Close()
        End Try
    End Function

#End Region


End Class
