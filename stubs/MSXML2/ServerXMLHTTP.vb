' Stand-in for the Windows COM component MSXML2.ServerXMLHTTP, which this platform lacks.
' CreateObject("MSXML2.ServerXMLHTTP") finds it by its full name when its assembly lies beside the caller.
' It holds only the members that WorkWithProfile.Functions calls and really sends the request with System.Net.
Imports System.IO
Imports System.Net

Public Class ServerXMLHTTP
    Private request As HttpWebRequest
    Private pResponseText As String

    ' Always synchronous, as the callers ask with varAsync = False.
    Public Sub open(ByVal bstrMethod As String, ByVal bstrUrl As String, Optional ByVal varAsync As Object = False)
        request = CType(WebRequest.Create(bstrUrl), HttpWebRequest)
        request.Method = bstrMethod
    End Sub

    ' Raises an error only where no answer comes; an answer of any HTTP status is kept.
    Public Sub send()
        Dim response As WebResponse
        request.ContentLength = 0
        Try
            response = request.GetResponse()
        Catch ex As WebException When ex.Response IsNot Nothing
            response = ex.Response
        End Try
        Using reader As New StreamReader(response.GetResponseStream())
            pResponseText = reader.ReadToEnd()
        End Using
        response.Close()
    End Sub

    Public ReadOnly Property responseText() As String
        Get
            Return pResponseText
        End Get
    End Property
End Class
