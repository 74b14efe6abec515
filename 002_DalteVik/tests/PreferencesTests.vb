Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Shares the StubServer fixture. The assembly attribute in DatabaseTests runs these form tests one
''' at a time.
''' </summary>
Public Class PreferencesTests
    Implements IClassFixture(Of StubServer)

    Private ReadOnly server As StubServer
    ''' <summary>
    ''' Reset by every ShowPreferences call, so it counts the message boxes of the last call only.
    ''' </summary>
    Private messageBoxes As Integer

    Public Sub New(fixture As StubServer)
        server = fixture
    End Sub

    ''' <summary>
    ''' Opens the preferences through the manager. Once the dialog shows, this records its boxes,
    ''' types the edits (name, text, ...) and presses the button; each message box that a check
    ''' shows is counted and closed, and a dialog still open after that is cancelled.
    ''' </summary>
    Private Function ShowPreferences(manager As DatabaseManager, button As String, ParamArray edits As String()) As Dictionary(Of String, String)
        ' manager.ShowPreferences blocks in a modal dialog. A WinForms Timer ticks on the same
        ' thread through that dialog's message loop, so the tick handler is what drives the
        ' dialog.
        Dim shown As New Dictionary(Of String, String)
        Dim started As Boolean = False
        Dim timer As New Timer With {.Interval = 50}
        messageBoxes = 0
        AddHandler timer.Tick,
            Sub()
                Dim dialog As Form = Application.OpenForms.OfType(Of PreferencesDialog).FirstOrDefault
                ' After the button press, every visible form other than the dialog is a message
                ' box from a check. ToArray copies the list because closing forms changes
                ' OpenForms.
                If started Then
                    For Each message As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot dialog AndAlso f.Visible).ToArray
                        messageBoxes += 1
                        message.Close()
                    Next
                ElseIf dialog IsNot Nothing AndAlso dialog.Visible Then
                    started = True
                    For Each name As String In {"Timeout", "SeriesPerRead", "MaxSearchResults", "Mnemonic"}
                        shown(name) = dialog.Controls.Find(name, True)(0).Text
                    Next
                    ' The edits are name/text pairs, hence Step 2.
                    For i As Integer = 0 To edits.Length - 1 Step 2
                        dialog.Controls.Find(edits(i), True)(0).Text = edits(i + 1)
                    Next
                    ' Clicked from the message loop, so that the timer still ticks while a message box is open.
                    dialog.BeginInvoke(
                        Sub()
                            CType(dialog.Controls.Find(button, True)(0), Button).PerformClick()
                            ' If a check rejected OK, the dialog is still visible. Cancel closes
                            ' it so ShowPreferences returns and the test can finish.
                            If dialog.Visible Then CType(dialog.Controls.Find("Cancel_Button", True)(0), Button).PerformClick()
                            timer.Stop()
                        End Sub)
                End If
            End Sub
        timer.Start()
        manager.ShowPreferences()
        ' Disposed only after the modal call returns.
        timer.Dispose()
        Return shown
    End Function

    <Theory>
    <InlineData("Timeout", "abc")>
    <InlineData("MaxSearchResults", "1001")>
    <InlineData("SeriesPerRead", "-1")>
    Public Sub Dialog_ChecksShowAMessageAndKeepItOpen(box As String, text As String)
        Dim manager As New DatabaseManager
        ' A valid "45" goes into Timeout unless Timeout is the box under test. Timeout still being
        ' 60 afterwards shows that one bad box rejects the whole OK.
        ShowPreferences(manager, "OK_Button", box, text, "Timeout", If(box = "Timeout", text, "45"))
        Assert.Equal(1, messageBoxes)
        Assert.Equal(60, manager.timeout)
    End Sub

    <Fact>
    Public Sub Ok_BeforeAnyOpenKeepsTheValuesOnTheManager()
        Dim manager As New DatabaseManager
        Dim shown As Dictionary(Of String, String) = ShowPreferences(manager, "OK_Button", "MaxSearchResults", "50", "Mnemonic", "WEFA Mnemonic", "SeriesPerRead", "3")
        ' Before any login, the dialog shows the manager's own defaults.
        Assert.Equal({"60", "0", "100", "DRI Mnemonic"}, shown.Values)
        Assert.Equal({50, 3}, {manager.maxSearchResults, manager.seriesPerRead})
        Assert.Equal(Magellan.MnemonicPreference.WEFA, manager.mnemonicPreference)
    End Sub

    ''' <summary>
    ''' After a login, the dialog shows the service's context for demo (10), not the manager's 100.
    ''' OK sends 4 back, and the next search then stops after 4 ids.
    ''' </summary>
    <Fact>
    Public Sub Ok_SendsTheServiceContextAndCapsTheNextSearch()
        Dim manager As New DatabaseManager
        server.Open("", "demo", "secret", manager)
        Dim shown As Dictionary(Of String, String) = ShowPreferences(manager, "OK_Button", "MaxSearchResults", "4", "Timeout", "45")
        Assert.Equal({"10", "DRI Mnemonic"}, {shown("MaxSearchResults"), shown("Mnemonic")})
        Assert.Equal(45, manager.timeout)

        Dim ids As New List(Of String)
        Dim db As EViewsEdx.IDatabase = server.Open("", "demo", "secret", manager)
        db.SearchByAttributes("*|*", Nothing)
        Assert.Equal("6", Assert.Throws(Of Runtime.InteropServices.COMException)(Sub() StubServer.Drain(db, ids)).Message)
        Assert.Equal(4, ids.Count)
    End Sub

    <Fact>
    Public Sub Cancel_ChangesNothing()
        Dim manager As New DatabaseManager
        server.Open("", "guest", "guest", manager)
        Dim shown As Dictionary(Of String, String) = ShowPreferences(manager, "Cancel_Button", "MaxSearchResults", "1", "Timeout", "45")
        ' Guest's context is 2 with WEFA names. Cancel leaves the manager at its defaults and
        ' shows no message box.
        Assert.Equal({"2", "WEFA Mnemonic"}, {shown("MaxSearchResults"), shown("Mnemonic")})
        Assert.Equal({60, 100}, {manager.timeout, manager.maxSearchResults})
        Assert.Equal(0, messageBoxes)
        ' Reopening still shows 2, so the 1 typed before Cancel did not reach the service.
        Assert.Equal("2", ShowPreferences(manager, "Cancel_Button")("MaxSearchResults"))
    End Sub

    <Fact>
    Public Sub SetProxy_ChoosesTheProxyByTheSchemeAndSplitsTheDomain()
        Dim manager As New DatabaseManager With {.proxyServer = "proxy.test", .proxyPort = 3128, .proxyServerSSL = "secure.test", .proxyPortSSL = 8443,
                                                 .proxyUser = "CORP\ann", .proxyPassword = "pw"}
        Dim ws As New Magellan.Service
        ' An https URL takes the SSL proxy. "CORP\ann" is split into domain and user name.
        clsUtil.SetProxy(ws, manager, "https://magellan.test/Service.asmx")
        Dim proxy As Net.WebProxy = ws.Proxy
        Assert.Equal("http://secure.test:8443/", proxy.Address.ToString)
        Dim credential As Net.NetworkCredential = proxy.Credentials
        Assert.Equal({"CORP", "ann", "pw"}, {credential.Domain, credential.UserName, credential.Password})

        ' A user without a backslash gets an empty domain, and an http URL takes the plain proxy.
        manager.proxyUser = "ann"
        clsUtil.SetProxy(ws, manager, "http://magellan.test/Service.asmx")
        proxy = ws.Proxy
        Assert.Equal("http://proxy.test:3128/", proxy.Address.ToString)
        Assert.Equal({"", "ann"}, {CType(proxy.Credentials, Net.NetworkCredential).Domain, CType(proxy.Credentials, Net.NetworkCredential).UserName})
    End Sub

End Class
