Option Explicit On
''' <summary>
''' Wraps a set of blocking HTTP POST calls to server pages under a caller-supplied base address.
''' Each public method stores its outcome in pXMLString: either the raw response body or a message
''' beginning with "Error". Callers read that outcome afterwards through Result, so a call must
''' finish before Result is read.
''' </summary>
Public Class Functions
    ''' <summary>
    ''' Holds the only state shared by all methods. It is overwritten by every call that gets past
    ''' its key and domain checks, and left untouched by calls that stop earlier.
    ''' </summary>
    Private pXMLString As String

    ''' <summary>
    ''' Returns whatever the most recent completed call stored, with no parsing. Callers can tell
    ''' failures apart from server replies only by the leading "Error" text.
    ''' </summary>
    Public ReadOnly Property Result() As String
        Get
            Result = pXMLString
        End Get
    End Property

    ''' <summary>
    ''' Most public methods compare their Key argument with this value, using an exact,
    ''' case-sensitive string match, before doing any network work.
    ''' </summary>
    Const DllKey = "YOUR_DLL_KEY"

    ''' <summary>
    ''' Percent-encodes one query-string value so reserved characters cannot split or add
    ''' parameters. For example, "A&amp;B C" becomes "A%26B%20C". Nothing and "" both become "", so
    ''' the parameter is still sent, but with an empty value.
    ''' </summary>
    Private Shared Function EncodeQueryValue(ByVal value As String) As String
        If String.IsNullOrEmpty(value) Then Return ""
        Return Uri.EscapeDataString(value)
    End Function

    ''' <summary>
    ''' Sends PersonID and SecCode to the functions page with FuncName=SecCode. Every method below
    ''' follows the same steps: a key gate, a domain check, then create, open, send and store the
    ''' response or the error.
    ''' </summary>
    Public Sub UpdateProfile(ByVal pDomName As String, ByVal PersonID As String, ByVal SecCode As String, ByVal Key As String)
        ' On a key mismatch the method shows a message box and returns, so Result still holds the
        ' previous call's value rather than an error.
        If Key <> DllKey Then
            MsgBox("Your K.O Still Red And Now Shining As Well")
            Exit Sub
        End If

        ' Only an empty base address is rejected here; any other string is used as the URL prefix
        ' without further checks.
        If pDomName <> "" Then
            ' Resume Next lets a failure in CreateObject, open or send fall through to the single
            ' Err.Number check below instead of raising to the caller.
            On Error Resume Next
            Dim pObj
            pObj = CreateObject("MSXML2.ServerXMLHTTP")
            pObj.open("POST", pDomName & "/MileLix_Functions.asp?PersonID=" & EncodeQueryValue(PersonID) & "&SecCode=" & EncodeQueryValue(SecCode) & "&FuncName=SecCode", False)
        
            ' No body is passed, so the POST carries nothing beyond the URL's query string.
            pObj.send()
        
            ' Err.Number keeps the latest error raised since Resume Next took effect, so one check
            ' here covers a failure in creation, open or send. The description comes from that
            ' latest failure.
            If Err.Number <> 0 Then
                pXMLString = "Error: " & Err.Description
                pObj = Nothing
                ' Clearing the error before leaving stops a stale Err value from being seen by
                ' later code on the same thread.
                Err.Clear()
                Exit Sub
            End If
            ' An HTTP error status does not make send raise, so a server error page lands in
            ' Result as ordinary text. If reading responseText itself fails, Resume Next skips
            ' this assignment and Result keeps its earlier value.
            pXMLString = pObj.responseText

            ' Error handling returns to normal only after the response is stored, so a failure in
            ' the release line below would be raised to the caller.
            On Error GoTo 0

            pObj = Nothing
        Else
            pXMLString = "Error:  The name of domain is wrong! "
        End If
    End Sub
    Public Sub UpdateLicense(ByVal pDomName As String, ByVal TaxManID As String, ByVal License As String, ByVal Key As String)
        If Key <> DllKey Then
            MsgBox("Your K.O Still Red And Now Shining As Well")
            Exit Sub
        End If
        ' The caller's pDomName is replaced here with a fixed base address, so this request always
        ' goes to that host whatever the argument was.
        pDomName = "http://www.vendor.example/Techmanager"
        If pDomName <> "" Then
            On Error Resume Next
            Dim pObj
            Dim URL As String
            ' Sends TaxManID and License with FuncName=UpdateLic. Both values are encoded, so a
            ' license string containing "&" or "=" arrives as one parameter.
            URL = pDomName & "/MileLix_Functions.asp?TaxManID=" & EncodeQueryValue(TaxManID) & "&License=" & EncodeQueryValue(License) & "&FuncName=UpdateLic"
            pObj = CreateObject("MSXML2.ServerXMLHTTP")
            pObj.open("POST", URL, False)

            pObj.send()

            If Err.Number <> 0 Then
                pXMLString = "Error: " & Err.Description
                pObj = Nothing
                Err.Clear()
                Exit Sub
            End If
            pXMLString = pObj.responseText

            On Error GoTo 0

            pObj = Nothing
        Else
            pXMLString = "Error:  The name of domain is wrong! "
        End If
    End Sub
    ''' <summary>
    ''' Posts the three identifiers with FuncName=UpdateFreeLib, using the same key gate, error
    ''' capture and Result handling as UpdateProfile.
    ''' </summary>
    Public Sub UpdateFreeLib(ByVal pDomName As String, ByVal TaxManID As String, ByVal PersonID As String, ByVal LibID As String, ByVal Key As String)
        If Key <> DllKey Then
            MsgBox("Your K.O Still Red And Now Shining As Well")
            Exit Sub
        End If

        If pDomName <> "" Then
            On Error Resume Next
            Dim pObj
            Dim URL As String
            URL = pDomName & "/MileLix_Functions.asp?TaxManID=" & EncodeQueryValue(TaxManID) & "&PersonID=" & EncodeQueryValue(PersonID) & "&LibID=" & EncodeQueryValue(LibID) & "&FuncName=UpdateFreeLib"
            pObj = CreateObject("MSXML2.ServerXMLHTTP")
            pObj.open("POST", URL, False)

            pObj.send()
        
            If Err.Number <> 0 Then
                pXMLString = "Error: " & Err.Description
                pObj = Nothing
                Err.Clear()
                Exit Sub
            End If
            pXMLString = pObj.responseText

            On Error GoTo 0

            pObj = Nothing
        Else
            pXMLString = "Error:  The name of domain is wrong! "
        End If
    End Sub


    ''' <summary>
    ''' Requests GetLib for a TaxManID and PersonID pair. The server's reply is stored unparsed in
    ''' Result.
    ''' </summary>
    Public Sub CheckLibrary(ByVal pDomName As String, ByVal PersonID As String, ByVal TaxManID As String, ByVal key As String)
        If key <> DllKey Then
            MsgBox("Your K.O Still Red And Now Shining As Well")
            Exit Sub
        End If

        If pDomName <> "" Then
            On Error Resume Next
            Dim pObj
            pObj = CreateObject("MSXML2.ServerXMLHTTP")
            Dim URL As String
            URL = pDomName & "/MileLix_Functions.asp?TaxManID=" & EncodeQueryValue(TaxManID) & "&PersonID=" & EncodeQueryValue(PersonID) & "&FuncName=GetLib"
            pObj.open("POST", URL, False)

            pObj.send()
        
            If Err.Number <> 0 Then
                pXMLString = "Error: " & Err.Description
                pObj = Nothing
                Err.Clear()
                Exit Sub
            End If
            pXMLString = pObj.responseText

            On Error GoTo 0

            pObj = Nothing
        Else
            pXMLString = "Error:  The name of domain is wrong! "
        End If
    End Sub
   
    ''' <summary>
    ''' Unlike the MileLix methods, this one has no key comparison and targets CodingStr.aspx. Its
    ''' messages are prefixed "Error On Send:" and "Error On Domain:", so a check for text starting
    ''' with "Error" still matches them.
    ''' </summary>
    Public Sub DownloadLib(ByVal pDomName As String, ByVal key As String, ByVal pConnType As String, ByVal LibTableName As String, ByVal LastLibID As String)
      
        If pDomName <> "" Then
            On Error Resume Next
            Dim pObj
            pObj = CreateObject("MSXML2.ServerXMLHTTP")
            ' LastID is passed through as text without validation. The server receives an empty
            ' value when LastLibID is Nothing or "".
            pObj.open("POST", pDomName & "/CodingStr.aspx?LibTableName=" & EncodeQueryValue(LibTableName) & "&LastID=" & EncodeQueryValue(LastLibID) & "&ActionType=Library&ConnType=" & EncodeQueryValue(pConnType), False)

            pObj.send()
        
            If Err.Number <> 0 Then
                ' The prefix differs from the one in DownloadLibtypes, which lets a caller tell
                ' which download produced a failure.
                pXMLString = "Error On Send: " & Err.Description
                pObj = Nothing
                Err.Clear()
                Exit Sub
            End If

            pXMLString = pObj.responseText
            
            On Error GoTo 0

            pObj = Nothing
        Else
            pXMLString = "Error On Domain:  The name of domain is wrong! "
        End If
    End Sub


    ''' <summary>
    ''' Asks CodingStr.aspx for ActionType=LibTypes with only the encoded connection type. No key
    ''' comparison is made before the request.
    ''' </summary>
    Public Sub DownloadLibtypes(ByVal pDomName As String, ByVal key As String, ByVal pConnType As String)
      
        If pDomName <> "" Then
            On Error Resume Next
            Dim pObj
            pObj = CreateObject("MSXML2.ServerXMLHTTP")
            pObj.open("POST", pDomName & "/CodingStr.aspx?ActionType=LibTypes&ConnType=" & EncodeQueryValue(pConnType), False)

            pObj.send()
        
            If Err.Number <> 0 Then
                pXMLString = "Error On Response: " & Err.Description
                pObj = Nothing
                Err.Clear()
                Exit Sub
            End If

            pXMLString = pObj.responseText
            
            On Error GoTo 0

            pObj = Nothing
        Else
            pXMLString = "Error On Domain:  The name of domain is wrong! "
        End If
    End Sub

    ''' <summary>
    ''' Posts ProductID with FuncName=GetPrice. The price is returned only as the raw response text
    ''' in Result, which callers must convert themselves.
    ''' </summary>
    Public Sub GetPrice(ByVal pDomName As String, ByVal ProductID As String, ByVal Key As String)
        If Key <> DllKey Then
            MsgBox("Your K.O Still Red And Now Shining As Well")
            Exit Sub
        End If

        If pDomName <> "" Then
            On Error Resume Next
            Dim pObj
            pObj = CreateObject("MSXML2.ServerXMLHTTP")
            pObj.open("POST", pDomName & "/MileLix_Functions.asp?ProductID=" & EncodeQueryValue(ProductID) & "&FuncName=GetPrice", False)

            pObj.send()

            If Err.Number <> 0 Then
                pXMLString = "Error: " & Err.Description
                pObj = Nothing
                Err.Clear()
                Exit Sub
            End If
            pXMLString = pObj.responseText
            On Error GoTo 0

            pObj = Nothing
        Else
            pXMLString = "Error:  The name of domain is wrong! "
        End If
    End Sub
    ''' <summary>
    ''' Looks up a person by the email, temail and userAFBN values.
    ''' </summary>
    Public Sub GetPersonID(ByVal pDomName As String, ByVal email As String, ByVal temail As String, ByVal userBN As String, ByVal userAFBN As String, ByVal Key As String)
        If Key <> DllKey Then
            MsgBox("Your K.O Still Red And Now Shining As Well")
            Exit Sub
        End If

        If pDomName <> "" Then
            On Error Resume Next
            Dim pObj
            pObj = CreateObject("MSXML2.ServerXMLHTTP")
            Dim URL As String
            ' Only email, temail and AFBN are placed in the query. The server sees
            ' FuncName=GetPersonID.
            URL = pDomName & "/MileLix_Functions.asp?email=" & EncodeQueryValue(email) & "&temail=" & EncodeQueryValue(temail) & "&AFBN=" & EncodeQueryValue(userAFBN) & "&FuncName=GetPersonID"
            pObj.open("POST", URL, False)

            pObj.send()

            If Err.Number <> 0 Then
                pXMLString = "Error: " & Err.Description
                pObj = Nothing
                Err.Clear()
                Exit Sub
            End If
            pXMLString = pObj.responseText
            On Error GoTo 0

            pObj = Nothing
        Else
            pXMLString = "Error:  The name of domain is wrong! "
        End If
    End Sub
    ''' <summary>
    ''' Requests GetCompID using an AFBN and a company name.
    ''' </summary>
    Public Sub GetCompanyID(ByVal pDomName As String, ByVal AFBN As String, ByVal CompanyName As String, ByVal Key As String)
        If Key <> DllKey Then
            MsgBox("Your K.O Still Red And Now Shining As Well")
            Exit Sub
        End If

        If pDomName <> "" Then
            On Error Resume Next
            Dim pObj
            pObj = CreateObject("MSXML2.ServerXMLHTTP")
            Dim URL As String
            ' This URL targets MileLix_nFunctions.asp rather than MileLix_Functions.asp, which the
            ' other MileLix lookups use.
            URL = pDomName & "/MileLix_nFunctions.asp?AFBN=" & EncodeQueryValue(AFBN) & "&companyname=" & EncodeQueryValue(CompanyName) & "&FuncName=GetCompID"
            pObj.open("POST", URL, False)

            pObj.send()

            If Err.Number <> 0 Then
                pXMLString = "Error: " & Err.Description
                pObj = Nothing
                Err.Clear()
                Exit Sub
            End If
            pXMLString = pObj.responseText
            On Error GoTo 0

            pObj = Nothing
        Else
            ' An empty base address here yields a "try again later" message instead of the domain
            ' message the other methods store, though it still begins with "Error".
            pXMLString = "Error:  Please try again later. The server or the Internet is busy! "
        End If
    End Sub
    ''' <summary>
    ''' Posts a BN value with FuncName=GetCompName. The company name, or an error text, is left in
    ''' Result.
    ''' </summary>
    Public Sub GetCompanyName(ByVal pDomName As String, ByVal BN As String, ByVal Key As String)
        If Key <> DllKey Then
            MsgBox("Your K.O Still Red And Now Shining As Well")
            Exit Sub
        End If

        If pDomName <> "" Then
            On Error Resume Next
            Dim pObj
            pObj = CreateObject("MSXML2.ServerXMLHTTP")
            pObj.open("POST", pDomName & "/MileLix_Functions.asp?BN=" & EncodeQueryValue(BN) & "&FuncName=GetCompName", False)

            pObj.send()

            If Err.Number <> 0 Then
                pXMLString = "Error: " & Err.Description
                pObj = Nothing
                Err.Clear()
                Exit Sub
            End If
            pXMLString = pObj.responseText
            On Error GoTo 0

            pObj = Nothing
        Else
            pXMLString = "Error:  The name of domain is wrong! "
        End If
    End Sub
    ''' <summary>
    ''' Requests GetTaxManAFBN for one TaxManID.
    ''' </summary>
    Public Sub GetTaxManAFBN(ByVal pDomName As String, ByVal TaxManID As String, ByVal Key As String)
        If Key <> DllKey Then
            MsgBox("Your K.O Still Red And Now Shining As Well")
            Exit Sub
        End If

        If pDomName <> "" Then
            On Error Resume Next
            Dim pObj
            Dim URL As String = ""
            pObj = CreateObject("MSXML2.ServerXMLHTTP")
            ' The TaxManID value is sent under the PersonID parameter name, so the server reads it
            ' as PersonID.
            URL = pDomName & "/MileLix_Functions.asp?PersonID=" & EncodeQueryValue(TaxManID) & "&FuncName=GetTaxManAFBN"
            pObj.open("POST", URL, False)

            pObj.send()

            If Err.Number <> 0 Then
                pXMLString = "Error: " & Err.Description
                pObj = Nothing
                Err.Clear()
                Exit Sub
            End If
            pXMLString = pObj.responseText
            On Error GoTo 0

            pObj = Nothing
        Else
            pXMLString = "Error:  The name of domain is wrong! "
        End If
    End Sub
    ''' <summary>
    ''' Same request shape as GetTaxManAFBN, again sending TaxManID as PersonID, but with
    ''' FuncName=GetTaxManName.
    ''' </summary>
    Public Sub GetTaxManName(ByVal pDomName As String, ByVal TaxManID As String, ByVal Key As String)
        If Key <> DllKey Then
            MsgBox("Your K.O Still Red And Now Shining As Well")
            Exit Sub
        End If

        If pDomName <> "" Then
            On Error Resume Next
            Dim pObj
            Dim URL As String = ""
            pObj = CreateObject("MSXML2.ServerXMLHTTP")
            URL = pDomName & "/MileLix_Functions.asp?PersonID=" & EncodeQueryValue(TaxManID) & "&FuncName=GetTaxManName"
            pObj.open("POST", URL, False)

            pObj.send()

            If Err.Number <> 0 Then
                pXMLString = "Error: " & Err.Description
                pObj = Nothing
                Err.Clear()
                Exit Sub
            End If
            pXMLString = pObj.responseText
            On Error GoTo 0

            pObj = Nothing
        Else
            pXMLString = "Error:  The name of domain is wrong! "
        End If
    End Sub
    ''' <summary>
    ''' Requests GetNoOfTaxMan using an email and PWD pair.
    ''' </summary>
    Public Sub GetNoOfTaxMan(ByVal pDomName As String, ByVal Email As String, ByVal PWD As String, ByVal Key As String)
        If Key <> DllKey Then
            MsgBox("Your K.O Still Red And Now Shining As Well")
            Exit Sub
        End If

        If pDomName <> "" Then
            On Error Resume Next
            Dim pObj
            Dim URL As String = ""
            pObj = CreateObject("MSXML2.ServerXMLHTTP")
            ' Both values are placed in the URL's query string after encoding, so they appear
            ' wherever the full request URL is visible.
            URL = pDomName & "/MileLix_Functions.asp?EMail=" & EncodeQueryValue(Email) & "&Pwd=" & EncodeQueryValue(PWD) & "&FuncName=GetNoOfTaxMan"
            pObj.open("POST", URL, False)

            pObj.send()

            If Err.Number <> 0 Then
                pXMLString = "Error: " & Err.Description
                pObj = Nothing
                Err.Clear()
                Exit Sub
            End If
            pXMLString = pObj.responseText
            On Error GoTo 0

            pObj = Nothing
        Else
            pXMLString = "Error:  The name of domain is wrong! "
        End If
    End Sub
    ''' <summary>
    ''' The method name and the server function name differ: the request carries
    ''' FuncName=GetPaidAmount with the encoded CompanyID.
    ''' </summary>
    Public Sub GetAmountPaid(ByVal pDomName As String, ByVal CompanyID As String, ByVal Key As String)
        If Key <> DllKey Then
            MsgBox("Your K.O Still Red And Now Shining As Well")
            Exit Sub
        End If

        If pDomName <> "" Then
            On Error Resume Next
            Dim pObj
            Dim URL As String = ""
            pObj = CreateObject("MSXML2.ServerXMLHTTP")
            ' The amount comes back only as response text in Result, so callers convert and
            ' validate it themselves.
            URL = pDomName & "/MileLix_Functions.asp?CompanyID=" & EncodeQueryValue(CompanyID) & "&FuncName=GetPaidAmount"
            pObj.open("POST", URL, False)

            pObj.send()

            If Err.Number <> 0 Then
                pXMLString = "Error: " & Err.Description
                pObj = Nothing
                Err.Clear()
                Exit Sub
            End If
            pXMLString = pObj.responseText
            On Error GoTo 0

            pObj = Nothing
        Else
            pXMLString = "Error:  The name of domain is wrong! "
        End If
    End Sub
End Class
