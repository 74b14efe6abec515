' Picks the SSL or plain proxy from the DatabaseManager settings by whether the server address
' starts with "https:", then assigns it, with optional credentials, to the web service; a blank
' matching proxy leaves the service's proxy unchanged.
Imports System.Net

Public Class clsUtil
    ' sets up a proxy server for the web reference
    Public Shared Sub SetProxy(ByRef rws As Magellan.Service, ByRef mgr As DatabaseManager, ByVal vsServer As String)
        Dim viPos As Integer
        Dim vsProxyServer As String
        Dim vsProxyUser As String
        Dim vsProxyDomain As String
        Dim viProxyPort As Integer
        Dim vbSSL As Boolean

        vbSSL = vsServer.ToLower.StartsWith("https:")
        vsProxyServer = ""
        viProxyPort = 80
        If vbSSL And mgr.proxyServerSSL > "" Then
            vsProxyServer = mgr.proxyServerSSL
            viProxyPort = mgr.proxyPortSSL
        Else
            ' An https address with no SSL proxy also lands here but fails this test, so it never
            ' falls back to the plain proxy.
            If Not vbSSL And mgr.proxyServer > "" Then
                vsProxyServer = mgr.proxyServer
                viProxyPort = mgr.proxyPort
            End If
        End If
        vsProxyUser = ""
        vsProxyDomain = ""
        If vsProxyServer > "" Then
            Dim proxy As New WebProxy(vsProxyServer, viProxyPort)
            If mgr.proxyUser > "" Then
                viPos = InStr(mgr.proxyUser, "\")
                If viPos > 0 Then
                    vsProxyDomain = Mid(mgr.proxyUser, 1, viPos - 1)
                    vsProxyUser = Mid(mgr.proxyUser, viPos + 1)
                Else
                    vsProxyUser = mgr.proxyUser
                End If
                If vsProxyDomain > "" Then
                    proxy.Credentials = New NetworkCredential(vsProxyUser, mgr.proxyPassword, vsProxyDomain)
                Else
                    proxy.Credentials = New NetworkCredential(vsProxyUser, mgr.proxyPassword)
                End If
            End If
            rws.Proxy = proxy
        End If

    End Sub

End Class
