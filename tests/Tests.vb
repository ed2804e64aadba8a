Imports System.Net
Imports Microsoft.VisualStudio.TestTools.UnitTesting

<TestClass>
Public Class Tests
    <TestMethod>
    Public Sub ReadsServerClock()
        ' Math.Abs drops the sign, so the server time may lead or lag the local clock by under one
        ' minute.
        Assert.IsTrue(Math.Abs((GETDATE_SERVER() - Now).TotalMinutes) < 1)
    End Sub

    <TestMethod>
    Public Sub ExecutesStatements()
        cmdSQLExecute("CREATE TABLE Amounts (Amount INT)")
        cmdSQLExecute("INSERT INTO Amounts VALUES (2), (3)")
        Using connection As New SqlClient.SqlConnection(SQAS2.My.Settings.iConnect)
            connection.Open()
            ' The rows 2 and 3 inserted above give the expected sum 5.
            Assert.AreEqual("5", New SqlClient.SqlCommand("SELECT SUM(Amount) FROM Amounts", connection).ExecuteScalar())
        End Using
    End Sub

    <TestMethod>
    Public Sub DownloadsWithTimeout()
        Dim address = "http://localhost:8765/"
        Dim listener As New HttpListener
        listener.Prefixes.Add(address)
        listener.Start()
        ' Only one request is served: its Connection header is echoed back as the body.
        listener.GetContextAsync().ContinueWith(Sub(request) request.Result.Response.Close(Text.Encoding.ASCII.GetBytes(request.Result.Request.Headers("Connection")), False))
        Dim client As New WebClientWithTimeout With {.Timeout = 1000}
        ' Passes only if the client sent the header value close.
        Assert.AreEqual("close", client.DownloadString(address))
        ' No second request is served, so the one-second Timeout must raise a WebException with
        ' status Timeout.
        Assert.AreEqual(WebExceptionStatus.Timeout, Assert.ThrowsException(Of WebException)(Function() client.DownloadString(address)).Status)
    End Sub
End Class
