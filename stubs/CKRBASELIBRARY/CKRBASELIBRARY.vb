' Replacement for the payroll suite's library CKRBASELIBRARY, which can't be had here:
' the members that KyMyNum calls, no more.
Imports System.Windows.Forms

Public Class ElrezoFunc

    'DBNull や数値でない値は既定値
    Public Shared Function CnvCInt(ByVal value As Object, ByVal intDefault As Integer) As Integer
        If IsDBNull(value) OrElse Not IsNumeric(value) Then Return intDefault
        Return CInt(value)
    End Function

End Class

Public Class ELREZOConnectionInfo

    '給与データベースの接続文字列（Npgsql の形式）は環境変数 KYU_CONNECTION_STRING に置く
    Public Shared ReadOnly Property ConnectionStringKyu As String
        Get
            Return Environment.GetEnvironmentVariable("KYU_CONNECTION_STRING")
        End Get
    End Property

End Class

Public Class ElrezoMessage

    Public Shared Sub ShowInfomation(ByVal strMessage As String)
        MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

End Class
