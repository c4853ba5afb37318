' Usage: GetPriceExample.exe DOMAIN KEY PRODUCTID
' Asks the site at DOMAIN for a product's price and prints the answer that Functions keeps in Result.
Imports WorkWithProfile

Module Program
    Sub Main(ByVal args() As String)
        Dim calls As New Functions()
        calls.GetPrice(args(0), args(2), args(1))
        Console.WriteLine(calls.Result)
    End Sub
End Module
