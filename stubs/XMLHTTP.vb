' Stand-in for COM's Microsoft.XMLHTTP, which this machine lacks: CreateObject("Microsoft.XMLHTTP")
' finds this class by its ProgId. Only the members that GetNetDate calls; the request is real and
' synchronous (System.Net.Http).
<Runtime.InteropServices.ProgId("Microsoft.XMLHTTP")>
Public Class XMLHTTP
    Private Request As Net.Http.HttpRequestMessage
    Private Credentials As Net.NetworkCredential
    Private ResponseHeaders As String = ""
    Public Readystate As Integer

    ''' <summary>
    ''' The async argument is ignored here, whereas the real Microsoft.XMLHTTP sends asynchronously
    ''' when async is True.
    ''' </summary>
    Public Sub Open(ByVal method As String, ByVal url As String, ByVal async As Boolean, ByVal user As String, ByVal password As String)
        Request = New Net.Http.HttpRequestMessage(New Net.Http.HttpMethod(method.ToUpper()), url)
        If user <> "" Then Credentials = New Net.NetworkCredential(user, password)
        Readystate = 1
    End Sub

    Public Sub setRequestHeader(ByVal header As String, ByVal value As String)
        Request.Headers.TryAddWithoutValidation(header, value)
    End Sub

    Public Sub Send()
        Using Client As New Net.Http.HttpClient(New Net.Http.HttpClientHandler With {.Credentials = Credentials})
            Using Response As Net.Http.HttpResponseMessage = Client.SendAsync(Request).Result
                For Each Header In Response.Headers.Concat(Response.Content.Headers)
                    ResponseHeaders &= Header.Key & ": " & String.Join(", ", Header.Value) & vbCrLf
                Next
            End Using
        End Using
        Readystate = 4
    End Sub

    Public Function getAllResponseHeaders() As String
        Return ResponseHeaders
    End Function
End Class
