' The library's example: sorts one mailpiece given on the command line and prints its XML report.
Module Program

    Function Main(ByVal args As String()) As Integer
        If args.Length < 4 Then
            Console.Error.WriteLine("Usage: HEIGHT LENGTH THICKNESS WEIGHT [CLASS] [RATE]   (inches and ounces, e.g. 4.125 9.5 0.1 1 FIRST)")
            Return 1
        End If

        Dim nSize = Function(i As Integer) Decimal.Parse(args(i), CultureInfo.InvariantCulture)
        Dim oCategorize As New Categorize()
        Console.Write(oCategorize.mailpiece_Info(nSize(0), nSize(1), nSize(2), nSize(3), If(args.Length > 4, args(4), ""), If(args.Length > 5, args(5), ""),
                                                 Nothing, Nothing, False, False, True, True, False, ""))
        Return 0
    End Function

End Module
