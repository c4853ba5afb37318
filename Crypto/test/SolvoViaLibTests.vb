Imports System.IO
Imports Crypto
Imports Xunit

Public Class SolvoViaLibTests
    Private ReadOnly Key() As Byte = {65, 66, 67, 68}
    ''' <summary>
    ''' xUnit builds a new test-class instance for each test, so no cipher state carries over
    ''' between tests.
    ''' </summary>
    Private ReadOnly Cipher As New SolvoViaLib()

    <Fact>
    Public Sub StringComesBackAfterEncrypt()
        ' The encrypted text must differ from the input, and decrypting it with the same key must
        ' restore it.
        Dim secret As String = Cipher.DeanCrypt(Key, "Hello")
        Assert.NotEqual("Hello", secret)
        Assert.Equal("Hello", Cipher.DeanDeCrypt(Key, secret))
    End Sub

    <Fact>
    Public Sub EmptyKeyLeavesTextAsItIs()
        ' An empty key is expected to leave the text unchanged in both directions.
        Assert.Equal("Hello", Cipher.DeanCrypt(New Byte() {}, "Hello"))
        Assert.Equal("Hello", Cipher.DeanDeCrypt(New Byte() {}, "Hello"))
    End Sub

    <Fact>
    Public Sub TextTheShiftTakesPast255IsRefused()
        ' DeanCrypt is expected to reject, with ArgumentException, text whose characters this key
        ' would shift past 255.
        Assert.Throws(Of ArgumentException)(Function() Cipher.DeanCrypt(Key, "pizza"))
    End Sub

    <Fact>
    Public Sub ListIsEncryptedInReverseOrderAndComesBack()
        Dim plain() As String = {"one", "two", "three"}
        Dim secret() As String = Nothing
        Dim back() As String = Nothing
        Cipher.NewEncrypt(Key, plain, secret)
        ' The output list comes out reversed: with three inputs, item 0 holds the encryption of
        ' item 2, and NewDecrypt restores the original order.
        Assert.Equal({Cipher.DeanCrypt(Key, "three"), Cipher.DeanCrypt(Key, "two"), Cipher.DeanCrypt(Key, "one")}, secret)
        Cipher.NewDecrypt(Key, secret, back)
        Assert.Equal(plain, back)
    End Sub

    <Fact>
    Public Sub ListSavedToFileIsReadBack()
        Dim fileName As String = Path.GetTempFileName()
        Dim secret() As String = Nothing
        Dim back() As String = Nothing
        Assert.True(Cipher.EncryptString(Key, {"one", "two", "three"}, secret, fileName))
        ' With Nothing as its input list, DecryptString is expected to return the strings saved in
        ' fileName.
        Assert.True(Cipher.DecryptString(Key, Nothing, back, fileName))
        Assert.Equal({"one", "two", "three"}, back)
        File.Delete(fileName)
    End Sub

    <Fact>
    Public Sub FileIsCopiedReversedOrStraight()
        Dim source As String = Path.GetTempFileName()
        Dim copy As String = source & ".copy"
        File.WriteAllBytes(source, New Byte() {1, 2, 3, 4})
        Cipher.Newfile(source, copy, True)
        Assert.Equal(New Byte() {4, 3, 2, 1}, File.ReadAllBytes(copy))
        ' The second call overwrites the reversed copy, so the copy then holds only the straight
        ' bytes.
        Cipher.Newfile(source, copy, False)
        Assert.Equal(New Byte() {1, 2, 3, 4}, File.ReadAllBytes(copy))
        File.Delete(source)
        File.Delete(copy)
    End Sub

    <Fact>
    Public Sub MissingInputFileIsNotCreatedAndOutputIsKept()
        Dim source As String = Path.GetTempFileName()
        Dim copy As String = Path.GetTempFileName()
        ' Deleting the temp file leaves the input missing; Newfile must throw without creating it
        ' and must leave the existing output file in place.
        File.Delete(source)
        Assert.Throws(Of FileNotFoundException)(Sub() Cipher.Newfile(source, copy, True))
        Assert.False(File.Exists(source))
        Assert.True(File.Exists(copy))
        File.Delete(copy)
    End Sub
End Class
