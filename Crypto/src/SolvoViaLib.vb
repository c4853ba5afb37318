Imports System.IO


Public Class SolvoViaLib
    ''' <summary>
    ''' Loop index shared by EncryptString and DecryptString; each resets it to 0 before use, so
    ''' those two methods cannot run at the same time on one instance.
    ''' </summary>
    Public kk As Integer = 0
    Public TempArry() As Byte

    Public InArryByte() As Byte
    Public GSymKey() As Integer


#Region "Encrypt and DeCrypt function"
    ''' <summary>
    ''' Shifts each character by a key-derived amount: the shift is Int((average key byte - 1) /
    ''' 10). For key bytes {10, 30} the sum is 40 and the average is 20, so Int(19 / 10) = 1. Codes
    ''' below 128 move up by 128 + shift, and codes above 128 move down by 128 + shift. The Mid$
    ''' statement edits only this ByVal copy of mText.
    ''' </summary>
    Function DeanCrypt(ByVal GSymKey() As Byte, ByVal mText As String) As String
        ' GSymKey() byte array يجب اعطاء الاسم 

        Dim l As Integer = 0
        Dim smText As Double = 1
        Dim temp As String = mText
        Try
            ' An empty key returns the text unchanged.
            If GSymKey.Length <= 0 Then Return mText
            smText = 0
            For i As Integer = 0 To GSymKey.Length - 1
                Dim tempInt As Integer = Int(GSymKey(i))
                smText += tempInt
            Next
            smText = Int(((smText / GSymKey.Length) - 1) / 10)
            l = Len(mText)
            For i As Integer = 1 To l
                ' With shift 1, 'A' (65) becomes 194. Running the same transform on 194 gives 194
                ' - 128 - 1 = 65, so applying it twice restores the text.
                If Asc(Mid$(mText, i, 1)) < 128 Then
                    temp = Asc(Mid$(mText, i, 1)) + 128 + smText
                ElseIf Asc(Mid$(mText, i, 1)) > 128 Then
                    temp = Asc(Mid$(mText, i, 1)) - 128 - smText
                End If
                Mid$(mText, i, 1) = Chr(temp)
            Next
            Return mText
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Applies the same transform as DeanCrypt, which is why it undoes DeanCrypt with the same key,
    ''' as the example there shows.
    ''' </summary>
    Function DeanDeCrypt(ByVal GSymKey() As Byte, ByVal mText As String) As String
        Dim smText As Double = 1
        Dim temp As String = mText
        If GSymKey.Length <= 0 Then Return mText
        smText = 0
        For i As Integer = 0 To GSymKey.Length - 1
            Dim tempInt As Integer = Int(GSymKey(i))
            smText += tempInt
        Next
        smText = Int(((smText / GSymKey.Length) - 1) / 10)

        Dim l As Integer

        l = Len(mText)
        For i As Integer = 1 To l
            If Asc(Mid$(mText, i, 1)) < 128 Then
                temp = Asc(Mid$(mText, i, 1)) + 128 + smText
            ElseIf Asc(Mid$(mText, i, 1)) > 128 Then
                temp = Asc(Mid$(mText, i, 1)) - 128 - smText
            End If
            Mid$(mText, i, 1) = Chr(temp)
        Next
        Return mText
    End Function

#End Region

#Region "Encrypte and decrypt Functions"

    ''' <summary>
    ''' Encrypts every string with NewEncrypt, which also reverses their order, and copies the
    ''' results into ArryLakhbat. If FileName is given, it writes them there as quoted fields with
    ''' Write. On Error Resume Next skips any failing statement, so the method returns True whatever
    ''' happens.
    ''' </summary>
    Public Function EncryptString(ByVal GSymKey() As Byte, ByVal ArrPlainText() As String, ByRef ArryLakhbat() As String, Optional ByVal FileName As String = "") As Boolean
        On Error Resume Next
        Dim arryByte() As String = Nothing
        Call Me.NewEncrypt(GSymKey, ArrPlainText, arryByte)
        kk = 0
        ReDim ArryLakhbat(0)


        While kk <= arryByte.Length - 1
            ' The array grows by one slot per element; Preserve keeps the strings copied so far.
            ReDim Preserve ArryLakhbat(kk)
            ArryLakhbat(kk) = arryByte(kk)
            kk += 1
        End While


        ' Releases file number 1 in case it is still open before it is reused below.
        FileClose(1)
        If FileName <> "" Then
            If File.Exists(FileName) Then File.Delete(FileName)
            FileOpen(1, FileName, OpenMode.Output)
            kk = 0
            While kk <= ArryLakhbat.Length - 1
                Write(1, ArryLakhbat(kk))
                kk = kk + 1
            End While
            FileClose(1)

        End If
        Return True
    End Function

    ''' <summary>
    ''' If FileName is given, it first loads every field written by EncryptString with Input,
    ''' replacing the contents of ArryLakhbat. It then decrypts with NewDecrypt, whose second
    ''' reversal restores the original order.
    ''' </summary>
    Public Function DecryptString(ByVal GSymKey() As Byte, ByVal ArryLakhbat() As String, ByRef ArrPlainText() As String, Optional ByVal FileName As String = "") As Boolean
        On Error Resume Next


        kk = 0
        Dim tmp_str As String
        If FileName <> "" Then
            FileOpen(1, FileName, OpenMode.Input)
            While Not EOF(1)
                tmp_str = ""
                Input(1, tmp_str)

                ReDim Preserve ArryLakhbat(kk)
                ArryLakhbat(kk) = tmp_str
                kk += 1
            End While
            FileClose(1)
        End If

        Call Me.NewDecrypt(GSymKey, ArryLakhbat, ArrPlainText)

        Return True
    End Function

    ''' <summary>
    ''' Writes DeanCrypt of InArray(i) to OutArray(last - i), so {"a","b","c"} comes out as {enc(c),
    ''' enc(b), enc(a)}. InArray must not be Nothing, because its Length is read before the Try. An
    ''' empty input sizes OutArray to zero elements and the loop does not run.
    ''' </summary>
    Public Sub NewEncrypt(ByVal GSymKey() As Byte, Optional ByRef InArray() As String = Nothing, _
                    Optional ByRef OutArray() As String = Nothing, Optional ByVal RdOWr As Boolean = True, _
                    Optional ByRef numBytesRead As Integer = 0)

        Dim ii, i As Integer
        ii = InArray.Length - 1
        Try
            numBytesRead = InArray.Length

            ReDim Preserve OutArray(numBytesRead - 1)
            For i = 0 To numBytesRead - 1
                OutArray(ii) = DeanCrypt(GSymKey, InArray(i))
                ii = ii - 1
            Next i
        Catch exc As Exception
            MsgBox(exc.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors NewEncrypt with DeanDeCrypt. Because the order is reversed again, decrypting
    ''' NewEncrypt's output gives back the input order.
    ''' </summary>
    Public Sub NewDecrypt(ByVal GSymKey() As Byte, Optional ByRef InArray() As String = Nothing, _
             Optional ByRef OutArray() As String = Nothing, Optional ByVal RdOWr As Boolean = True, _
             Optional ByRef numBytesRead As Integer = 0)
        Dim ii, i As Integer
        ii = InArray.Length - 1
        Try
            numBytesRead = InArray.Length

            ReDim Preserve OutArray(numBytesRead - 1)
            For i = 0 To numBytesRead - 1
                OutArray(ii) = DeanDeCrypt(GSymKey, InArray(i))
                ii = ii - 1
            Next i
        Catch exc As Exception
            MsgBox(exc.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Copies path1 to path2 byte by byte. When RdOWr is True the byte order is reversed, and when
    ''' it is False the bytes are copied unchanged. path1 is locked for the whole copy.
    ''' </summary>
    Public Sub Newfile(ByVal path1 As String, ByVal path2 As String, ByVal RdOWr As Boolean)
        ' path1 = file is read  path2 = file is write
        Dim fss As New FileStream(path1, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
        ' Any existing output file is removed before it is written again.
        If File.Exists(path2) Then File.Delete(path2)
        If Not File.Exists(path1) Then
            MsgBox("Fatal Error from Newfile:  Specified input file does not exist." & path1)
            fss.Close()
            Exit Sub
        End If
        Try
            ' Locks the entire input range so other processes cannot change it while it is being
            ' read.
            fss.Lock(0, fss.Length)
        Catch ex As Exception
            MsgBox("Faild to Lock the file: " & path1 & vbLf & ex.ToString)
            fss.Close()
            Exit Sub
        End Try

        Try


            ' Disposing fs also closes fss, since they are the same stream.
            Using fs As FileStream = fss
                Dim tmpArr() As Byte
                Dim ToArry() As Byte
                ReDim ToArry(fs.Length - 1)
                ReDim tmpArr(fs.Length - 1)
                Dim lenght As Integer = fs.Length
                Dim xx As Integer = 0
                ' Read may return fewer bytes than requested, so it loops until the whole length
                ' is read or it returns 0.
                While lenght > 0
                    Dim n As Integer = fs.Read(tmpArr, xx, lenght)
                    If n = 0 Then Exit While
                    xx = xx + n
                    lenght = lenght - n
                End While
                lenght = tmpArr.Length
                Dim iii As Integer
                If RdOWr = True Then
                    iii = lenght - 1
                    For i As Integer = 0 To lenght - 1
                        ToArry(iii) = tmpArr(i)
                        iii = iii - 1
                    Next i
                Else
                    iii = 0
                    For i As Integer = 0 To lenght - 1
                        ToArry(iii) = tmpArr(i)
                        iii = iii + 1
                    Next i
                End If
                Using fsWrite As New FileStream(path2, FileMode.Create, FileAccess.Write)
                    fsWrite.Write(ToArry, 0, lenght)
                End Using
                Try
                    fss.Unlock(0, fss.Length)

                Catch ex As Exception
                    MsgBox("Faild to Lock the file: " & path2 & vbLf & ex.ToString)
                End Try
                fs.Close()
            End Using
        Catch ex As FileNotFoundException
            Console.WriteLine(ex.Message)

        End Try
    End Sub

#End Region

End Class
