' Extends WebClient so that every request it creates gets the Timeout value, in milliseconds, and
' does not keep its connection alive.
Imports System.Net

Public Class WebClientWithTimeout
    Inherits WebClient
    Public Property Timeout() As Integer = 10000
    Protected Overrides Function GetWebRequest(ByVal address As Uri) As WebRequest

        Dim res = MyBase.GetWebRequest(address)
        If res IsNot Nothing Then
            res.Timeout = Timeout
            ' HTTP requests turn off keep-alive directly, and other request types get a
            ' Connection: close header instead.
            If TypeOf res Is HttpWebRequest Then CType(res, HttpWebRequest).KeepAlive = False Else res.Headers.Add("Connection", "close")
        End If

        Return res

    End Function

End Class
