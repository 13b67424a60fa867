Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Without the Windows DLLs, both calls are expected to answer False rather than throw.
''' </summary>
Public Class NetAndComTests

    <Fact>
    Public Sub RegCOMServer_WithoutWindowsDlls_AnswersFalse()
        Dim server As New RegCOMServer
        Assert.False(server.MapHKCLasses2HKCU())
        Assert.False(server.RegisterServer("/nowhere/server.dll", True, False))
    End Sub

    <Fact>
    Public Sub WebClientWithTimeout_GivesUpAfterFiveSeconds()
        ' Port 0 takes a free port, and nothing there accepts or answers. So only the client's own
        ' timeout can end the request, hence the window of 4.5 to 15 seconds.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Try
            Dim started As Date = Now
            Dim failure = Assert.Throws(Of WebException)(Function() New WebClientWithTimeout().DownloadString("http://127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port & "/"))
            Assert.Equal(WebExceptionStatus.Timeout, failure.Status)
            Assert.InRange((Now - started).TotalSeconds, 4.5, 15)
        Finally
            listener.Stop()
        End Try
    End Sub
End Class
