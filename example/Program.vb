' 給与プログラムの役: 社員CD と 12 桁のマイナンバーを受け、新しい社員として書き込み、読み戻して表示する
' 使い方: mono MyNumExample.exe <社員CD> <マイナンバー>
Imports OBVOVAN

''' <summary>
''' Splits args(1) with Mid into three 4-character pieces (123456789012 gives 1234, 5678, 9012),
''' writes them as a new employee's own number under code args(0) with SQ 0, reads them back into
''' three strings and prints both results and the joined number.
''' </summary>
Module Program

    Sub Main(ByVal args() As String)
        Dim intSyainSQ As Integer = 0      '新規
        Dim intSyainCd As Integer = CInt(args(0))
        Dim strNum1 As String = ""
        Dim strNum2 As String = ""
        Dim strNum3 As String = ""

        Dim clsMyNum As New KyMyNum()

        Console.WriteLine("MyNumWrite: {0}", KyMyNum.MyNumWrite(intSyainSQ, intSyainCd, KyMyNum.MyNumberKind.mine,
                                                                Mid(args(1), 1, 4), Mid(args(1), 5, 4), Mid(args(1), 9, 4)))
        Console.WriteLine("MyNumRead: {0}", KyMyNum.MyNumRead(intSyainSQ, intSyainCd, KyMyNum.MyNumberKind.mine, "MyNumExample",
                                                              strNum1, strNum2, strNum3))
        Console.WriteLine("社員SQ {0}: {1}{2}{3}", intSyainSQ, strNum1, strNum2, strNum3)
    End Sub

End Module
