Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports WorkWithProfile
Imports Xunit

Public Class FunctionsTests
    Private Const Key As String = "YOUR_DLL_KEY"
    ''' <summary>
    ''' StartSite runs once for the class and serves on a background thread, so the listener cannot
    ''' keep the test process alive; every test shares this address.
    ''' </summary>
    Private Shared ReadOnly Site As String = StartSite()
    ''' <summary>
    ''' xUnit creates a fresh instance for each test, so each test reads Result from its own
    ''' Functions object.
    ''' </summary>
    Private ReadOnly Calls As New Functions()

    Private Shared Function StartSite() As String
        ' Port 0 lets the system pick a free port, and the chosen port is read back from
        ' LocalEndpoint.
        Dim listener As TcpListener = VendorSite.Listen(0)
        Dim server As New Thread(Sub() VendorSite.Serve(listener))
        server.IsBackground = True
        server.Start()
        Return "http://127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port
    End Function

    Private Shared Function Answer(ByVal ParamArray lines() As String) As String
        Return String.Join(vbLf, lines)
    End Function

    <Fact>
    Public Sub UpdateProfile()
        Calls.UpdateProfile(Site, "P 1&2", "S 3", Key)
        ' Values with spaces and ampersands check that they are escaped in the query, because an
        ' unescaped & would split off an extra pair and change the echoed lines.
        Assert.Equal(Answer("MileLix_Functions.asp", "PersonID=P 1&2", "SecCode=S 3", "FuncName=SecCode"), Calls.Result)
    End Sub

    <Fact>
    Public Sub UpdateLicenseIsRefusedThroughTheProxySetting()
        Dim before As String = Environment.GetEnvironmentVariable("http_proxy")
        Environment.SetEnvironmentVariable("http_proxy", Site)
        WebRequest.DefaultWebProxy = WebRequest.GetSystemWebProxy()
        Try
            Calls.UpdateLicense("", "T1", "L 1&2", Key)
        Finally
            Environment.SetEnvironmentVariable("http_proxy", before)
            WebRequest.DefaultWebProxy = WebRequest.GetSystemWebProxy()
        End Try
        Assert.Equal("Refused: this licence is not accepted.", Calls.Result)
    End Sub

    <Fact>
    Public Sub UpdateFreeLib()
        Calls.UpdateFreeLib(Site, "T1", "P1", "L 1&2", Key)
        ' The expected lines also fix the order in which each method sends its parameters.
        Assert.Equal(Answer("MileLix_Functions.asp", "TaxManID=T1", "PersonID=P1", "LibID=L 1&2", "FuncName=UpdateFreeLib"), Calls.Result)
    End Sub

    <Fact>
    Public Sub CheckLibrary()
        Calls.CheckLibrary(Site, "P1", "T 1&2", Key)
        Assert.Equal(Answer("MileLix_Functions.asp", "TaxManID=T 1&2", "PersonID=P1", "FuncName=GetLib"), Calls.Result)
    End Sub

    <Fact>
    Public Sub DownloadLib()
        Calls.DownloadLib(Site, Key, "C 1&2", "Lib", "7")
        ' DownloadLib and DownloadLibtypes address CodingStr.aspx and send ConnType last.
        Assert.Equal(Answer("CodingStr.aspx", "LibTableName=Lib", "LastID=7", "ActionType=Library", "ConnType=C 1&2"), Calls.Result)
    End Sub

    <Fact>
    Public Sub DownloadLibtypes()
        Calls.DownloadLibtypes(Site, Key, "C 1&2")
        Assert.Equal(Answer("CodingStr.aspx", "ActionType=LibTypes", "ConnType=C 1&2"), Calls.Result)
    End Sub

    <Fact>
    Public Sub GetPrice()
        Calls.GetPrice(Site, "A&B 1", Key)
        Assert.Equal(Answer("MileLix_Functions.asp", "ProductID=A&B 1", "FuncName=GetPrice"), Calls.Result)
    End Sub

    <Fact>
    Public Sub GetPersonID()
        Calls.GetPersonID(Site, "a@b.c", "t@b.c", "BN1", "AF 1&2", Key)
        Assert.Equal(Answer("MileLix_Functions.asp", "email=a@b.c", "temail=t@b.c", "AFBN=AF 1&2", "FuncName=GetPersonID"), Calls.Result)
    End Sub

    <Fact>
    Public Sub GetCompanyID()
        Calls.GetCompanyID(Site, "AF1", "Smith & Sons", Key)
        ' GetCompanyID is the only call here that targets MileLix_nFunctions.asp.
        Assert.Equal(Answer("MileLix_nFunctions.asp", "AFBN=AF1", "companyname=Smith & Sons", "FuncName=GetCompID"), Calls.Result)
    End Sub

    <Fact>
    Public Sub GetCompanyName()
        Calls.GetCompanyName(Site, "B 1&2", Key)
        Assert.Equal(Answer("MileLix_Functions.asp", "BN=B 1&2", "FuncName=GetCompName"), Calls.Result)
    End Sub

    <Fact>
    Public Sub GetTaxManAFBN()
        Calls.GetTaxManAFBN(Site, "T 1&2", Key)
        Assert.Equal(Answer("MileLix_Functions.asp", "PersonID=T 1&2", "FuncName=GetTaxManAFBN"), Calls.Result)
    End Sub

    <Fact>
    Public Sub GetTaxManName()
        Calls.GetTaxManName(Site, "T 1&2", Key)
        Assert.Equal(Answer("MileLix_Functions.asp", "PersonID=T 1&2", "FuncName=GetTaxManName"), Calls.Result)
    End Sub

    <Fact>
    Public Sub GetNoOfTaxMan()
        Calls.GetNoOfTaxMan(Site, "a@b.c", "p w&d", Key)
        Assert.Equal(Answer("MileLix_Functions.asp", "EMail=a@b.c", "Pwd=p w&d", "FuncName=GetNoOfTaxMan"), Calls.Result)
    End Sub

    <Fact>
    Public Sub GetAmountPaid()
        Calls.GetAmountPaid(Site, "C 1&2", Key)
        Assert.Equal(Answer("MileLix_Functions.asp", "CompanyID=C 1&2", "FuncName=GetPaidAmount"), Calls.Result)
    End Sub

    <Fact>
    Public Sub EmptyDomainGivesEachCallsOwnError()
        Calls.GetPrice("", "A1", Key)
        ' Each method reports an empty domain with its own text, down to the double space after
        ' the prefix. GetCompanyID gives a busy-server message instead.
        Assert.Equal("Error:  The name of domain is wrong! ", Calls.Result)
        Calls.GetCompanyID("", "AF1", "C1", Key)
        Assert.Equal("Error:  Please try again later. The server or the Internet is busy! ", Calls.Result)
        Calls.DownloadLib("", Key, "C1", "Lib", "7")
        Assert.Equal("Error On Domain:  The name of domain is wrong! ", Calls.Result)
    End Sub

    <Fact>
    Public Sub DomainWhereNothingListensGivesAnError()
        Dim listener As TcpListener = VendorSite.Listen(0)
        ' The port was free and is closed at once, which gives a domain where nothing listens, so
        ' the request gets no answer.
        Dim deadSite As String = "http://127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Calls.GetPrice(deadSite, "A1", Key)
        Assert.StartsWith("Error: ", Calls.Result)
        Calls.DownloadLib(deadSite, Key, "C1", "Lib", "7")
        ' DownloadLib marks this failure with its own prefix, Error On Send, rather than the plain
        ' Error that GetPrice uses.
        Assert.StartsWith("Error On Send: ", Calls.Result)
    End Sub
End Class
