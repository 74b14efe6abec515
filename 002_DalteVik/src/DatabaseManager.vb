''' <summary>
''' The class the host creates. It opens databases, keeps the settings they share and the last
''' login that worked, shows the preferences, and turns service errors into errors for the host.
''' </summary>
Public Class DatabaseManager
    Implements EViewsEdx.IDatabaseManager

    Public Shared appName As String = "EViews"

    ' The host's proxy settings, which clsUtil.SetProxy applies to each service client. The user
    ' is DOMAIN\user or user.
    Public proxyServer As String
    Public proxyPort As Integer
    Public proxyServerSSL As String
    Public proxyPortSSL As Integer
    Public proxyUser As String
    Public proxyPassword As String

    ''' <summary>
    ''' Seconds a service call may take, for databases opened from now on.
    ''' </summary>
    Public timeout As Integer = 60
    ''' <summary>
    ''' Series in one ReadObjects request; 0 puts them all in one.
    ''' </summary>
    Public seriesPerRead As Integer = 0
    ' The service's context for the user. Before any login they are kept only here.
    Public maxSearchResults As Integer = 100
    Public mnemonicPreference As Magellan.MnemonicPreference = Magellan.MnemonicPreference.DRI

    Public lastSuccessfulServer As String
    Public lastSuccessfulUsername As String
    Public lastSuccessfulPassword As String

    Public Function OpenDb(ByVal databaseId As String, ByVal oc_mode As EViewsEdx.OpenCreateMode, ByVal rw_mode As EViewsEdx.ReadWriteMode, ByVal server As String, ByVal username As String, ByVal password As String) As EViewsEdx.IDatabase Implements EViewsEdx.IDatabaseManager.OpenDb
        Return New Database(Me, databaseId, oc_mode, rw_mode, server, username, password)
    End Function

    ''' <summary>
    ''' A service error carried in a reply reaches the host as an error with the service's message.
    ''' </summary>
    Public Sub HandleMagellanErrorInformation(ByVal errorInformation As Magellan.ExceptionInformation)
        If errorInformation Is Nothing Then Return
        Throw New System.Runtime.InteropServices.COMException(errorInformation.Message)
    End Sub

    ''' <summary>
    ''' A client fault is the service refusing the caller's credentials: it reaches the host as an
    ''' error with the service's message. Any other fault returns False for the caller to rethrow.
    ''' </summary>
    Public Function HandleLoginExceptions(ByVal ex As System.Web.Services.Protocols.SoapException) As Boolean
        If ex.Code <> System.Web.Services.Protocols.SoapException.ClientFaultCode Then Return False
        Throw New System.Runtime.InteropServices.COMException(ex.Message)
    End Function

    ''' <summary>
    ''' The version part of an id is the host's frequency without its options: "A" gives A,
    ''' "W(TUE)" gives W and "D5" gives D.
    ''' </summary>
    Public Shared Function EViewsFreqInfoToMagellanVersion(ByVal freqInfo As String) As String
        Return freqInfo.Split("("c)(0).Trim.ToUpper.TrimEnd("0123456789".ToCharArray)
    End Function

    ''' <summary>
    ''' Shows PreferencesDialog with the current values. After a login the search limit and the
    ''' name preference are the service's context for that user: read with GetContext and, on OK,
    ''' sent back with SetContext.
    ''' </summary>
    Public Sub ShowPreferences() Implements EViewsEdx.IDatabaseManager.ShowPreferences
        Dim ws As Magellan.Service = Nothing
        Dim upperBound As Nullable(Of Integer) = maxSearchResults
        Dim preference As Nullable(Of Magellan.MnemonicPreference) = mnemonicPreference
        If lastSuccessfulUsername IsNot Nothing Then
            ws = New Magellan.Service
            clsUtil.SetProxy(ws, Me, lastSuccessfulServer)
            ws.Url = lastSuccessfulServer
            ws.Timeout = timeout * 1000
            Try
                Dim errorInformation As Magellan.ExceptionInformation = Nothing
                upperBound = ws.GetContext(lastSuccessfulUsername, lastSuccessfulPassword, appName, preference, errorInformation)
                HandleMagellanErrorInformation(errorInformation)
            Catch ex As System.Web.Services.Protocols.SoapException
                If (Not HandleLoginExceptions(ex)) Then Throw ex
            End Try
        End If

        Using dialog As New PreferencesDialog
            dialog.Timeout.Text = CStr(timeout)
            dialog.SeriesPerRead.Text = CStr(seriesPerRead)
            dialog.MaxSearchResults.Text = CStr(upperBound)
            dialog.Mnemonic.SelectedIndex = preference.GetValueOrDefault
            If dialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return

            timeout = CInt(dialog.Timeout.Text)
            seriesPerRead = CInt(dialog.SeriesPerRead.Text)
            maxSearchResults = CInt(dialog.MaxSearchResults.Text)
            mnemonicPreference = dialog.Mnemonic.SelectedIndex
        End Using

        If ws IsNot Nothing Then
            Try
                HandleMagellanErrorInformation(ws.SetContext(lastSuccessfulUsername, lastSuccessfulPassword, appName, maxSearchResults, mnemonicPreference))
            Catch ex As System.Web.Services.Protocols.SoapException
                If (Not HandleLoginExceptions(ex)) Then Throw ex
            End Try
        End If
    End Sub

End Class
