''' <summary>
''' Downloads with a WebClient in which every request times out after 5000 milliseconds instead of
''' the default.
''' </summary>
Public Class WebClientWithTimeout
    Inherits System.Net.WebClient
    Protected Overrides Function GetWebRequest(ByVal address As Uri) As System.Net.WebRequest
        Dim request As System.Net.WebRequest = MyBase.GetWebRequest(address)
        request.Timeout = 5000 'miliseconds
        Return request
    End Function
End Class
