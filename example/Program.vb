Imports LanriZo.BrivoRa

' Prints what a few of the library's calls give for each argument on the command line.
Module Program
    Sub Main(ByVal args As String())
        For Each sArg As String In args
            Console.WriteLine(sArg)
            Console.WriteLine("  GetPY:                " & GetS.GetPY(sArg))
            Console.WriteLine("  HzLenV2:              " & GetS.HzLenV2(sArg))
            If Not sArg Like "*[!0-9]*" Then Console.WriteLine("  BarCode.getautotm:    " & BarCode.getautotm(sArg))
            If IsNumeric(sArg) Then Console.WriteLine("  AmountToChineseUpper: " & GetS.AmountToChineseUpper(CDbl(sArg)))
        Next
    End Sub
End Module
