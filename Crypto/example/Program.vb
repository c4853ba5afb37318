' Usage: CryptoExample.exe KEY FILE STRING [STRING ...]
' Saves the strings encrypted with the key's bytes to FILE, then reads them back decrypted.
Imports System.Text
Imports Crypto

Module Program
    Sub Main(ByVal args() As String)
        Dim key() As Byte = Encoding.UTF8.GetBytes(args(0))
        Dim plain(args.Length - 3) As String
        Array.Copy(args, 2, plain, 0, plain.Length)
        Dim cipher As New SolvoViaLib()
        Dim written() As String = Nothing
        Dim read() As String = Nothing
        cipher.EncryptString(key, plain, written, args(1))
        Console.WriteLine("Wrote to " & args(1) & ": " & String.Join(" ", written))
        cipher.DecryptString(key, Nothing, read, args(1))
        Console.WriteLine("Read back: " & String.Join(" ", read))
    End Sub
End Module
