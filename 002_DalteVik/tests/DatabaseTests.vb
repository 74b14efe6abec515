Imports System.Runtime.InteropServices
Imports EViewsEdx
Imports Xunit

' The preferences tests open forms: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The stand-in Magellan service, started for a test class on a free localhost port.
''' </summary>
Public Class StubServer
    ''' <summary>
    ''' The base URL of the stub, ending in "/", set once the stub has been started.
    ''' </summary>
    Public ReadOnly Url As String

    ''' <summary>
    ''' Gets a free port by binding a listener to port 0 on loopback and reading the port the system
    ''' chose. It then stops the listener so the stub can bind that number.
    ''' </summary>
    Public Sub New()
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        ' The stub serves the banks and users described in data.xml beside the test assembly.
        Call New MagellanServer.MagellanStub(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data.xml")).Start(port)
        Url = "http://localhost:" & port & "/"
    End Sub

    ''' <summary>
    ''' Each call gets a new manager unless the test passes one. The lastSuccessful fields and
    ''' preferences can only be checked through a manager the test keeps.
    ''' </summary>
    Public Function Open(databaseId As String, user As String, password As String, Optional manager As DatabaseManager = Nothing) As IDatabase
        Return If(manager, New DatabaseManager).OpenDb(databaseId, OpenCreateMode.Open, ReadWriteMode.ReadOnly, Url, user, password)
    End Function

    ''' <summary>
    ''' Drains a search as the host does, waiting while SearchNext says no search has completed.
    ''' </summary>
    Public Shared Function Drain(db As IDatabase, Optional ids As List(Of String) = Nothing) As List(Of String)
        ' Appends to the caller's list when one is given, so a test can count the ids drained
        ' before an exception.
        ids = If(ids, New List(Of String))
        Dim id As String = Nothing, attr As Object = Nothing
        ' Polling stops retrying after 20 seconds. After that the "no search" error propagates
        ' like any other.
        Dim deadline As Date = Now.AddSeconds(20)
        Do
            Try
                ' False from SearchNext ends the drain normally. Any COMException other than
                ' -2147219466 propagates, which is how over-limit and invalid-mask errors reach
                ' the tests.
                If Not db.SearchNext(id, attr) Then Return ids
                ids.Add(id)
            Catch ex As COMException When ex.ErrorCode = -2147219466 AndAlso Now < deadline
                ' Once forms were shown, the search completes through their message loop.
                If TypeOf Threading.SynchronizationContext.Current Is Windows.Forms.WindowsFormsSynchronizationContext Then Windows.Forms.Application.DoEvents()
                ' Polls every 20 ms while the search is still running.
                Threading.Thread.Sleep(20)
            End Try
        Loop
    End Function
End Class

''' <summary>
''' One StubServer is shared by all tests in this class through IClassFixture.
''' </summary>
Public Class DatabaseTests
    Implements IClassFixture(Of StubServer)

    Private ReadOnly server As StubServer

    Public Sub New(fixture As StubServer)
        server = fixture
    End Sub

    Private Shared Function Attributes(attr As Object) As Dictionary(Of String, Object)
        Dim named As New Dictionary(Of String, Object)
        For row As Integer = 0 To attr.GetUpperBound(0)
            ' Unlike the EIA tests' helper, this one skips rows whose name is Nothing.
            If attr(row, 0) IsNot Nothing Then named.Add(attr(row, 0), attr(row, 1))
        Next
        Return named
    End Function

    ''' <summary>
    ''' Returns the HRESULT of the COMException the action must throw.
    ''' </summary>
    Private Shared Function ErrorOf(action As Action) As Integer
        Return Assert.Throws(Of COMException)(action).ErrorCode
    End Function

    <Fact>
    Public Sub OpenDb_RefusedLoginReachesTheHost()
        ' A refused login throws at OpenDb with the service's message. After a good login, the
        ' manager passed in records the server and user.
        Dim ex As COMException = Assert.Throws(Of COMException)(Sub() server.Open("", "demo", "wrong"))
        Assert.Equal("Invalid user name or password.", ex.Message)
        Dim manager As New DatabaseManager
        server.Open("", "demo", "secret", manager)
        Assert.Equal({server.Url, "demo"}, {manager.lastSuccessfulServer, manager.lastSuccessfulUsername})
    End Sub

    <Fact>
    Public Sub OpenDb_DatabaseIdIsTheDefaultBank()
        Dim attr As Object = Nothing, vals As Object = Nothing
        ' No version in the id: the host's frequency gives it.
        server.Open("world", "demo", "secret").ReadObject("OIL", "D5", attr, vals, Nothing)
        Assert.Equal({86.6, 86.2, 87.3, 87.4, 86.5}, vals)
        ' The bank name is matched case-insensitively: "WORLD" opens the same bank as "world".
        server.Open("WORLD", "demo", "secret").ReadObject("GDP", "Q", attr, vals, Nothing)
        Assert.Equal(4, vals.Length)
        ' IGI spans all banks, and both hold GDP.Q.
        Assert.Equal(-2147220481, ErrorOf(Sub() server.Open("IGI", "demo", "secret").ReadObject("GDP", "Q", attr, vals, Nothing)))
    End Sub

    <Fact>
    Public Sub SearchByAttributes_DrainsMatchesByMnemonicKeywordAndBank()
        Dim db As IDatabase = server.Open("", "demo", "secret")
        db.SearchByAttributes("GDP*|*", Nothing)
        ' The same GDP.Q from both banks comes back unqualified, twice.
        Assert.Equal({"GDP.Q", "GDP.Q"}, StubServer.Drain(db))
        ' A finished search is gone.
        Assert.Equal(-2147219466, ErrorOf(Sub() db.SearchNext(Nothing, Nothing)))

        ' A bank in the mask qualifies the returned ids, in upper case: WORLD\GDP.Q.
        db.SearchByAttributes("world\*|*", Nothing)
        Assert.Equal({"WORLD\GDP.Q", "WORLD\OIL.D", "WORLD\EXPORTS.A"}, StubServer.Drain(db))

        ' On a database opened on one bank, the mask searches only that bank; "*|price" matches
        ' keywords.
        Dim usecon As IDatabase = server.Open("USECON", "demo", "secret")
        usecon.SearchByAttributes("*|price", Nothing)
        Assert.Equal({"CPI.M"}, StubServer.Drain(usecon))
    End Sub

    <Fact>
    Public Sub SearchByAttributes_StatusesAndServiceErrorsReachTheHost()
        ' For guest, the drain stops after 2 ids with -2147219469, and the message is "3".
        Dim ids As New List(Of String)
        Dim db As IDatabase = server.Open("", "guest", "guest")
        db.SearchByAttributes("*|*", Nothing)
        Dim overLimit As COMException = Assert.Throws(Of COMException)(Sub() StubServer.Drain(db, ids))
        Assert.Equal({-2147219469, 2}, {overLimit.ErrorCode, ids.Count})
        Assert.Equal("3", overLimit.Message)

        db.SearchByAttributes("G[|*", Nothing)
        Dim invalid As COMException = Assert.Throws(Of COMException)(Sub() StubServer.Drain(db))
        ' An invalid mask reaches the host as -2147219465 with the service's text.
        Assert.Equal({-2147219465, "Invalid mnemonic mask G[."}, {invalid.ErrorCode, invalid.Message})

        db.SearchByAttributes("NOPE\*|*", Nothing)
        Assert.Equal("Unknown bank NOPE.", Assert.Throws(Of COMException)(Sub() StubServer.Drain(db)).Message)
    End Sub

    ''' <summary>
    ''' The 500 ms pause lets the aborted search finish before SearchNext is checked.
    ''' </summary>
    <Fact>
    Public Sub SearchAbort_LeavesNoSearchToDrain()
        Dim db As IDatabase = server.Open("", "demo", "secret")
        db.SearchByAttributes("*|*", Nothing)
        db.SearchAbort()
        Threading.Thread.Sleep(500)
        Assert.Equal(-2147219466, ErrorOf(Sub() db.SearchNext(Nothing, Nothing)))
    End Sub

    <Fact>
    Public Sub ReadObjectAttributes_ComesFromTheLastSearchOrFromRefresh()
        Dim db As IDatabase = server.Open("", "demo", "secret")
        Dim attr As Object = Nothing
        ' The bank-qualified id is read without a prior search. linkid carries the stored version
        ' after "#".
        db.ReadObjectAttributes("USECON\CPI.M", Nothing, attr)
        Dim cpi As Dictionary(Of String, Object) = Attributes(attr)
        Assert.Equal({"M", "average", "linear", "Consumer price index", "BLS", "CPI.M.HIST#20240711083000"},
                     {cpi("freq"), cpi("convert_hilo"), cpi("convert_lohi"), cpi("description"), cpi("source"), cpi("linkid")})
        Assert.Equal(New Date(2024, 1, 1), cpi("start"))

        ' Both banks hold GDP.Q: Refresh finds it ambiguous, the last search does not.
        Assert.Equal(-2147220481, ErrorOf(Sub() db.ReadObjectAttributes("GDP.Q", Nothing, attr)))
        db.SearchByAttributes("GDP*|*", Nothing)
        StubServer.Drain(db)
        db.ReadObjectAttributes("GDP.Q", Nothing, attr)
        Assert.Equal("Gross domestic product", Attributes(attr)("description"))
    End Sub

    <Fact>
    Public Sub ReadObject_GivesValuesOrTheStatusError()
        Dim db As IDatabase = server.Open("", "demo", "secret")
        Dim attr As Object = Nothing, vals As Object = Nothing
        db.ReadObject("USECON\CPI.M", Nothing, attr, vals, Nothing)
        Assert.Equal({308.4, 310.3, 312.3, 313.5, 314.1, 314.2}, vals)

        ' The suffix #20240711083000 gives -2147220480, while #20240701000000 reads normally.
        Assert.Equal(-2147220480, ErrorOf(Sub() db.ReadObject("USECON\CPI.M#20240711083000", Nothing, attr, vals, Nothing)))
        db.ReadObject("USECON\CPI.M#20240701000000", Nothing, attr, vals, Nothing)
        ' The not-found message carries the name with ".HIST" appended. An unknown bank (MARS)
        ' gives the same not-found code.
        Dim notFound As COMException = Assert.Throws(Of COMException)(Sub() db.ReadObject("NOPE.M", Nothing, attr, vals, Nothing))
        Assert.Equal({-2147220491, "NOPE.M.HIST"}, {notFound.ErrorCode, notFound.Message})
        Assert.Equal(-2147220491, ErrorOf(Sub() db.ReadObject("MARS\GDP.Q", Nothing, attr, vals, Nothing)))
        Assert.Equal(-2147220481, ErrorOf(Sub() db.ReadObject("GDP.Q", Nothing, attr, vals, Nothing)))
        ' Guest reading WORLD\OIL.D gets -2147219467.
        Assert.Equal(-2147219467, ErrorOf(Sub() server.Open("", "guest", "guest").ReadObject("WORLD\OIL.D", Nothing, attr, vals, Nothing)))
    End Sub

    <Fact>
    Public Sub ReadObjects_GivesEachItemItsValuesOrError()
        Dim attr As Object = Nothing, vals As Object = Nothing
        ' One call reads three items. A failed item puts an object with an ErrorCode in its attr
        ' slot instead of failing the call.
        server.Open("", "demo", "secret").ReadObjects({"WORLD\EXPORTS.A", "GDP.Q", "NOPE.Q"}, Nothing, attr, vals, Nothing)
        ' The annual frequency keeps its option: "A(JAN)".
        Assert.Equal("A(JAN)", Attributes(attr(0))("freq"))
        Assert.Equal({17650.0, 22380, 24900, 23800}, vals(0))
        Assert.Equal({-2147220481, -2147220491}, {attr(1).ErrorCode, attr(2).ErrorCode})
    End Sub

    <Fact>
    Public Sub DatabaseAttributes_DescribeTheDatabaseAndAddScale()
        Dim db As IDatabase = server.Open("", "demo", "secret")
        ' ListObjectAttributes appends ",Scale" to the list passed in.
        Assert.Equal("description=GARRALIN Magellan database", db.GetAttributes())
        Dim list As String = "description,units"
        db.ListObjectAttributes(list, ",", False)
        Assert.Equal("description,units,Scale", list)
    End Sub

End Class
