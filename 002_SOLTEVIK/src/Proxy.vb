Imports System.Net

Public Class Proxy
    ' The global values
    Private _proxy As WebProxy = Nothing

    Public Function GetProxy() As WebProxy
        ' Try to get from ProxyServer library
        Dim _Server As String = ""
        Dim _Port As Object = 0
        Dim _Log As String = ""

        ' Only a successful lookup is cached; after a failed Get, the next call asks again.
        If Not _proxy Is Nothing Then 'already defined, no need to retrieve from ProxyServer
            Return _proxy
        End If

        If BRAROZO.ProxyServer.Get(_Server, _Port, _Log) Then
            '   Add a new proxy
            _proxy = New WebProxy(_Server, CInt(_Port))
            Return _proxy
        End If
        Return Nothing
    End Function

End Class
