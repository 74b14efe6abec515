' Adapts the Magellan web service to the EViewsEdx IDatabase interface as a read-only database.
' The constructor logs in only when the server or credentials differ from the last successful
' login cached on the DatabaseManager. A search starts asynchronously, its completion handler
' stores results or errors in fields, and SearchNext hands out one header per call, so
' SearchByAttributes must run first. Reads split ids of the form
' bank\mnemonic.version.seriesType#revision into Refresh requests, consulting the last search
' result first, and TranslateAttributes turns a series header into a two-column name/value array.
Imports EViewsEdx
Public Class Database
    Implements EViewsEdx.IDatabase

    ''' <summary>
    ''' Supplies proxy settings, the timeout, the last-login cache and the two error handlers that
    ''' the service calls in this class go through.
    ''' </summary>
    Dim manager As DatabaseManager
    Dim ws As Magellan.Service
    Dim user As String
    Dim pass As String
    Dim appName As String

    ''' <summary>
    ''' Stays Nothing when the database id is blank or IGI, and then searches and reads cover all
    ''' banks.
    ''' </summary>
    Dim defaultBank As String
    ''' <summary>
    ''' Series type assumed when no bank is given; search ids of this type drop their type suffix.
    ''' </summary>
    Dim defaultAllBanksSeriesType As String


    ''' <summary>
    ''' Errors cannot be thrown from the completion event to the caller, so they are parked here and
    ''' SearchNext rethrows them once.
    ''' </summary>
    Private SearchError As Exception
    Private SearchErrorMagellan As Magellan.ExceptionInformation
    ''' <summary>
    ''' Holds one bank or is Nothing for an all-banks search; SearchNext and the read methods use it
    ''' to rebuild and match ids.
    ''' </summary>
    Private SearchBankList As String()
    Private SearchResult As Magellan.IgiSearchResult
    ''' <summary>
    ''' -1 means no result is ready (none started, aborted or finished); SearchNext raises a COM
    ''' error in that state.
    ''' </summary>
    Private SearchResultIndex As Integer = -1

    Public Sub New(ByRef mgr As DatabaseManager, ByVal databaseId As String, ByVal oc_mode As EViewsEdx.OpenCreateMode, ByVal rw_mode As EViewsEdx.ReadWriteMode, ByVal server As String, ByVal username As String, ByVal password As String)
        manager = mgr
        ws = New Magellan.Service
        clsUtil.SetProxy(ws, mgr, server)
        ws.Url = server
        ws.EnableDecompression = True
        user = username
        pass = password
        appName = DatabaseManager.appName
        ' Example: " usa " becomes "USA" and is the default bank; " igi " or "" leaves defaultBank
        ' Nothing.
        Dim databaseIdUpper As String = databaseId.Trim.ToUpper
        If ((databaseIdUpper.Length <> 0) And (databaseIdUpper <> "IGI")) Then
            defaultBank = databaseIdUpper
        End If
        defaultAllBanksSeriesType = "HIST"

        ' Skips the GetContext round trip when this server and credentials already logged in; the
        ' cache is written only after HandleMagellanErrorInformation returns without throwing.
        If (mgr.lastSuccessfulUsername Is Nothing) OrElse (server <> mgr.lastSuccessfulServer) OrElse (user <> mgr.lastSuccessfulUsername) OrElse (pass <> mgr.lastSuccessfulPassword) Then

            Try
                Dim defaultMode As Nullable(Of Magellan.MnemonicPreference)
                Dim errorInformation As New Magellan.ExceptionInformation

                ' A fixed 30-second timeout applies only to the login call; the manager's timeout
                ' replaces it afterwards.
                ws.Timeout = 30000
                ws.GetContext(user, pass, appName, defaultMode, errorInformation)

                manager.HandleMagellanErrorInformation(errorInformation)

                mgr.lastSuccessfulServer = server
                mgr.lastSuccessfulUsername = username
                mgr.lastSuccessfulPassword = password

            Catch ex As System.Web.Services.Protocols.SoapException
                ' When HandleLoginExceptions returns True the fault is swallowed, construction
                ' continues and the login cache is left unchanged.
                If (Not mgr.HandleLoginExceptions(ex)) Then Throw ex
            End Try
        End If

        ' The manager's timeout is in seconds, e.g. 60 becomes 60000 ms.
        ws.Timeout = manager.timeout * 1000

        ' Search results arrive only through this handler, so it must be attached before any
        ' SearchAsync call.
        AddHandler ws.SearchCompleted, AddressOf SearchByAttributesComplete
    End Sub


    ''' <summary>
    ''' Close does nothing; the service object and its handler stay as they are.
    ''' </summary>
    Public Sub Close() Implements EViewsEdx.IDatabase.Close
    End Sub

    Public Function GetAttributes() As Object Implements EViewsEdx.IDatabase.GetAttributes
        Return "description=GARRALIN Magellan database"
    End Function

    Public Sub SetAttributes(ByVal attr As Object) Implements EViewsEdx.IDatabase.SetAttributes
    End Sub

    ''' <summary>
    ''' Expects "mnemonic|description" with at least one '|', since index 1 is read; "*" in either
    ''' part means no filter, and other parts are upper-cased.
    ''' </summary>
    Public Sub SearchByAttributes(ByVal searchExpr As String, ByVal attrNames As String) Implements EViewsEdx.IDatabase.SearchByAttributes

        Dim mnemonic As String
        Dim descr As String

        Dim searchExprComponents As String() = searchExpr.Split(New [Char]() {"|"c})
        mnemonic = Nothing
        If searchExprComponents(0) <> "*" Then mnemonic = searchExprComponents(0).ToUpper
        descr = Nothing
        If searchExprComponents(1) <> "*" Then descr = searchExprComponents(1).ToUpper

        ' Bank choice: an explicit "bank\" prefix wins, then defaultBank, else all banks. Example:
        ' "usa\gdp.q" gives bank USA and mnemonic GDP.Q.
        Dim bankSep As Integer = -1
        If mnemonic IsNot Nothing Then bankSep = mnemonic.IndexOf("\"c)

        If bankSep >= 0 Then
            SearchBankList = New String(0) {}
            SearchBankList(0) = mnemonic.Substring(0, bankSep)
            mnemonic = mnemonic.Substring(bankSep + 1, mnemonic.Length - (bankSep + 1))
        ElseIf defaultBank IsNot Nothing Then
            SearchBankList = New String(0) {}
            SearchBankList(0) = defaultBank
        Else
            SearchBankList = Nothing
            If mnemonic IsNot Nothing Then
                ' For an all-banks search only the first two dot parts are kept, e.g. "GDP.Q.HIST"
                ' becomes "GDP.Q".
                Dim mnemonicComponents As String() = mnemonic.Split(New [Char]() {"."c})
                If mnemonicComponents.Count >= 2 Then
                    mnemonic = mnemonicComponents(0) + "." + mnemonicComponents(1)
                End If
            End If
        End If

        ' async is always True, so the synchronous branch is not taken and this method returns
        ' before results exist; SearchNext sees them only after SearchByAttributesComplete has
        ' run.
        Dim async As Boolean = True
        'This will behave asynchronously
        If Not async Then

            Try
                Dim errorInformation As Magellan.ExceptionInformation = Nothing
                SearchResult = ws.Search(user, pass, appName, mnemonic, descr, SearchBankList, errorInformation)
                manager.HandleMagellanErrorInformation(errorInformation)
            Catch ex As System.Web.Services.Protocols.SoapException
                If (Not manager.HandleLoginExceptions(ex)) Then Throw ex
            End Try
            ' Status checks mirror those in the completion handler, but this branch throws them
            ' directly.
            If SearchResult.Status = Magellan.SearchResultStatus.InvalidSearch Then
                SearchAbort()
                Throw New System.Runtime.InteropServices.COMException(SearchResult.Comment, -2147219465)
            End If
            If SearchResult.Status = Magellan.SearchResultStatus.ExpressionTooComplex Then
                SearchAbort()
                Throw New System.Runtime.InteropServices.COMException(String.Empty, -2147219468)
            End If
            SearchResultIndex = 0

        Else

            ' The "Search" token lets the handler ignore other completions and lets SearchAbort
            ' cancel this call by the same token.
            ws.SearchAsync(user, pass, appName, mnemonic, descr, SearchBankList, "Search")

        End If

    End Sub
    ''' <summary>
    ''' Ignores cancelled calls and other tokens. A transport error goes to SearchError, a
    ''' service-reported error to SearchErrorMagellan, and a bad status becomes a stored COM
    ''' exception; only a usable result sets the index to 0.
    ''' </summary>
    Public Sub SearchByAttributesComplete(ByVal sender As Object, ByVal e As Magellan.SearchCompletedEventArgs)
        If (e.UserState = "Search") And (Not e.Cancelled) Then
            If (e.Error Is Nothing) Then
                SearchError = Nothing
                If (e.ErrorInformation Is Nothing) Then
                    SearchErrorMagellan = Nothing

                    SearchResult = e.Result
                    If SearchResult.Status = Magellan.SearchResultStatus.InvalidSearch Then
                        ' Aborting first sets the index to -1, so the stored error is the only
                        ' outcome SearchNext can report for this search.
                        SearchAbort()
                        SearchError = New System.Runtime.InteropServices.COMException(SearchResult.Comment, -2147219465)
                    ElseIf SearchResult.Status = Magellan.SearchResultStatus.ExpressionTooComplex Then
                        SearchAbort()
                        SearchError = New System.Runtime.InteropServices.COMException(String.Empty, -2147219468)
                    Else
                        SearchResultIndex = 0
                    End If

                Else
                    ' SearchResult and the index are left as they were; SearchNext passes this to
                    ' the manager before looking at them.
                    SearchErrorMagellan = e.ErrorInformation
                End If
            Else
                ' Clearing the Magellan error keeps SearchNext from reporting a stale one
                ' alongside this exception.
                SearchError = e.Error
                SearchErrorMagellan = Nothing
            End If
        End If
    End Sub

    Public Function SearchByBrowser(ByVal browserArgs As Object, ByRef attrNames As String) As Object Implements EViewsEdx.IDatabase.SearchByBrowser
        'No implementation for search by browser
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True with the next id and attributes, False once headers run out. Stored errors are
    ''' raised first and cleared before throwing, so the next call does not repeat them.
    ''' </summary>
    Public Function SearchNext(ByRef objectId As String, ByRef attr As Object) As Boolean Implements EViewsEdx.IDatabase.SearchNext


        If SearchError IsNot Nothing Then
            Dim ex As Exception = SearchError
            SearchError = Nothing
            Dim soapException As System.Web.Services.Protocols.SoapException = TryCast(ex, System.Web.Services.Protocols.SoapException)
            If soapException IsNot Nothing Then
                ' A login fault the manager handles is swallowed, and the method then goes on to
                ' read the current result.
                If (Not manager.HandleLoginExceptions(soapException)) Then Throw ex
            Else
                Throw ex
            End If
        End If

        If SearchErrorMagellan IsNot Nothing Then
            Dim ex As Magellan.ExceptionInformation = SearchErrorMagellan
            SearchErrorMagellan = Nothing
            manager.HandleMagellanErrorInformation(ex)
        End If


        If SearchResultIndex >= 0 Then
            ' A positive count with no header array means the response cannot be read, so it fails
            ' rather than returning False.
            If ((SearchResult.TotalSeriesFound > 0) AndAlso (SearchResult.Series Is Nothing)) Then
                Throw New System.Runtime.InteropServices.COMException("Search results are invalid. If this problem persists, please contact GARRALIN for support.", -2147219387)
            End If
            ' Both bounds are checked because Series may hold fewer headers than TotalSeriesFound.
            If ((SearchResultIndex < SearchResult.TotalSeriesFound) AndAlso (SearchResultIndex < SearchResult.Series.Count)) Then
                Dim seriesHeader As Magellan.IgiSeriesHeader = SearchResult.Series(SearchResultIndex)
                ' Example header GDP, Q, HIST: an all-banks search yields "GDP.Q", type OTHER
                ' yields "GDP.Q.OTHER", and a bank search for EUR whose bank differs from
                ' defaultBank yields "EUR\GDP.Q".
                objectId = seriesHeader.SeriesId.Mnemonic + "." + seriesHeader.SeriesId.Version
                Dim fullObjectId As String = objectId + "." + seriesHeader.SeriesId.SeriesType

                If SearchBankList Is Nothing Then
                    If seriesHeader.SeriesId.SeriesType <> defaultAllBanksSeriesType Then
                        objectId = fullObjectId
                    End If
                ElseIf ((defaultBank Is Nothing) OrElse (defaultBank <> SearchBankList(0))) Then
                    objectId = SearchBankList(0) + "\" + objectId
                End If


                ' All three dates are left unset, so TranslateAttributes uses the header's own
                ' start and end and adds no revision to linkid.
                Dim unspecifiedDate As Nullable(Of DateTime)
                attr = TranslateAttributes(seriesHeader, unspecifiedDate, unspecifiedDate, unspecifiedDate)
                SearchResultIndex += 1
                Return True
            ElseIf (SearchResult.Status = Magellan.SearchResultStatus.ResultExeedsCountLimit) Or _
                    (SearchResult.Status = Magellan.SearchResultStatus.ResultExeedsServerLimit) Or _
                    (SearchResult.Status = Magellan.SearchResultStatus.ResultExeedsUserLimit) Then
                ' For server or user limits the message carries the total found, e.g. "5000"; for
                ' the count limit it is empty.
                Dim message As String = ""
                If SearchResult.Status <> Magellan.SearchResultStatus.ResultExeedsCountLimit Then
                    message = SearchResult.TotalSeriesFound
                End If
                SearchAbort()
                Throw New System.Runtime.InteropServices.COMException(message, -2147219469)
            Else
                ' Normal end: resetting the index means later SearchNext calls throw until a new
                ' search completes.
                SearchAbort()
            End If
        Else
            Throw New System.Runtime.InteropServices.COMException(String.Empty, -2147219466)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Cancels any pending "Search" call and marks results unusable; SearchResult itself is kept,
    ''' and the read methods still consult it.
    ''' </summary>
    Public Sub SearchAbort() Implements EViewsEdx.IDatabase.SearchAbort
        ws.CancelAsync("Search")
        SearchResultIndex = -1
    End Sub

    ''' <summary>
    ''' Builds bank\mnemonic.version.type#yyyyMMddHHmmss, skipping parts that are Nothing; e.g. bank
    ''' EUR, GDP, Q, no type gives "EUR\GDP.Q".
    ''' </summary>
    Private Shared Function GetIdString(ByRef igiId As Magellan.IgiSeriesIdForRefresh, ByVal includeRevision As Boolean) As String
        Dim objectId As String = ""
        If (igiId.Bank IsNot Nothing) Then
            objectId = igiId.Bank + "\"
        End If
        objectId = objectId + igiId.Mnemonic
        If igiId.Version IsNot Nothing Then objectId = objectId + "." + igiId.Version
        If igiId.SeriesType IsNot Nothing Then objectId = objectId + "." + igiId.SeriesType
        If includeRevision And igiId.SyncTime.HasValue Then objectId = objectId + "#" + igiId.SyncTime.Value.ToString("yyyyMMddHHmmss")
        Return objectId
    End Function

    ''' <summary>
    ''' Parsing order matters: '#' is cut off first, then the '\' bank prefix, so a bank name or
    ''' revision cannot disturb the dot split. Example: "eur\GDP.Q.HIST#&lt;14-digit time&gt;" gives
    ''' bank "eur", GDP, Q, HIST and a revision.
    ''' </summary>
    Public Sub ReadMagellanObject(ByVal objectId As String, ByVal destFreqInfo As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object, ByVal bReadData As Boolean)
        Dim revision As String = Nothing
        Dim separatorIndex As Integer = objectId.IndexOf("#"c)
        If separatorIndex >= 0 Then
            revision = objectId.Substring(separatorIndex + 1, objectId.Length - (separatorIndex + 1))
            objectId = objectId.Substring(0, separatorIndex)
        End If


        Dim bank As String = Nothing
        separatorIndex = objectId.IndexOf("\"c)
        If separatorIndex >= 0 Then
            bank = objectId.Substring(0, separatorIndex)
            objectId = objectId.Substring(separatorIndex + 1, objectId.Length - (separatorIndex + 1))
        ElseIf defaultBank IsNot Nothing Then
            bank = defaultBank
        End If

        Dim mnemonic As String = Nothing
        Dim version As String = Nothing
        Dim seriesType As String = Nothing
        Dim oidComponents As String() = objectId.Split(New [Char]() {"."c})
        mnemonic = oidComponents(0)
        If oidComponents.Count > 1 Then
            version = oidComponents(1)
            If oidComponents.Count > 2 Then seriesType = oidComponents(2)
        ElseIf ((destFreqInfo IsNot Nothing) AndAlso (destFreqInfo.Length > 0)) Then
            version = DatabaseManager.EViewsFreqInfoToMagellanVersion(destFreqInfo)
        End If

        ' Reuses headers from the last search: an attributes-only read is answered from a matching
        ' header without calling the service, while a data read only borrows the header's series
        ' type when none was given.
        If ((SearchResult IsNot Nothing) AndAlso (SearchResult.Series IsNot Nothing)) Then
            For Each series As Magellan.IgiSeriesHeader In SearchResult.Series
                Dim mnemonicMatch As Boolean = ((mnemonic = series.SeriesId.Mnemonic) And (version = series.SeriesId.Version))
                Dim seriesTypeMatch As Boolean = (seriesType = series.SeriesId.SeriesType)
                ' The bank context matches when the id's bank equals the searched bank, or when
                ' neither has a bank and the header has the all-banks series type.
                Dim bankMatch As Boolean = ((SearchBankList IsNot Nothing) AndAlso (bank = SearchBankList(0))) OrElse ((SearchBankList Is Nothing) And (bank Is Nothing) And ((series.SeriesId.SeriesType = defaultAllBanksSeriesType)))
                If mnemonicMatch And (seriesTypeMatch Or bankMatch) Then
                    If (Not bReadData) Then
                        Dim unspecifiedDate As Nullable(Of DateTime)
                        attr = TranslateAttributes(series, unspecifiedDate, unspecifiedDate, unspecifiedDate)
                        Exit Sub
                    Else
                        If ((seriesType = Nothing) OrElse (seriesType.Length = 0)) Then
                            seriesType = series.SeriesId.SeriesType
                        End If
                    End If
                End If
            Next
        End If


        Dim seriesIds(0) As Magellan.IgiSeriesIdForRefresh
        seriesIds(0) = New Magellan.IgiSeriesIdForRefresh
        ' Without bank or type, the type defaults to HIST and no bank is sent. Otherwise the bank
        ' is sent whenever one is known, from the id or defaultBank.
        If ((seriesType Is Nothing) And (bank Is Nothing)) Then
            seriesType = defaultAllBanksSeriesType
        ElseIf ((seriesType Is Nothing) Or (bank IsNot Nothing)) Then
            seriesIds(0).Bank = bank
        End If
        seriesIds(0).Mnemonic = mnemonic
        seriesIds(0).Version = version
        seriesIds(0).SeriesType = seriesType
        If revision IsNot Nothing Then
            ' ParseExact with a Nothing provider uses the current culture; a revision that is not
            ' exactly 14 digits in this layout throws FormatException.
            seriesIds(0).SyncTime = DateTime.ParseExact(revision, "yyyyMMddHHmmss", Nothing)
        End If

        Dim unspecifiedStartDate As New Nullable(Of DateTime)
        Dim unspecifiedEndDate As New Nullable(Of DateTime)

        Dim refreshResults As Magellan.IgiRefreshResult() = Nothing
        Try
            Dim errorInformation As Magellan.ExceptionInformation = Nothing
            ' Start and end dates are passed unset, and TranslateAttributes below reads them back
            ' after the call.
            refreshResults = ws.Refresh(user, pass, appName, seriesIds, Not bReadData, unspecifiedStartDate, unspecifiedEndDate, errorInformation)
            manager.HandleMagellanErrorInformation(errorInformation)
        Catch ex As System.Web.Services.Protocols.SoapException
            If (Not manager.HandleLoginExceptions(ex)) Then Throw ex
        End Try

        ' Only one id was sent, so only the first result is read. Each non-Ok status becomes its
        ' own COM error, and not-found cases put the id without its revision in the message.
        Dim result As Magellan.IgiRefreshResult = refreshResults(0)
        If (result.Status = Magellan.SeriesStatus.Ok) Then
            attr = TranslateAttributes(result.Series, result.SyncTime, unspecifiedStartDate, unspecifiedEndDate)
            If bReadData Then vals = result.Observations.Vector
        ElseIf (result.Status = Magellan.SeriesStatus.UpToDate) Then
            Throw New System.Runtime.InteropServices.COMException(String.Empty, -2147220480)
        ElseIf ((result.Status = Magellan.SeriesStatus.NotExists) Or (result.Status = Magellan.SeriesStatus.InvalidMnemonic) Or (result.Status = Magellan.SeriesStatus.InvalidSeriesType) Or (result.Status = Magellan.SeriesStatus.InvalidBank)) Then
            Dim message As String = GetIdString(seriesIds(0), False)
            Throw New System.Runtime.InteropServices.COMException(message, -2147220491)
        ElseIf (result.Status = Magellan.SeriesStatus.Ambiguous) Then
            Throw New System.Runtime.InteropServices.COMException(String.Empty, -2147220481)
        ElseIf (result.Status = Magellan.SeriesStatus.Unsubscribed) Then
            Throw New System.Runtime.InteropServices.COMException(String.Empty, -2147219467)
        Else
            Throw New System.Runtime.InteropServices.COMException(String.Empty, -2147220092)
        End If

    End Sub

    ''' <summary>
    ''' Batch form of ReadMagellanObject: the same parsing per id, one Refresh call for all of them,
    ''' and per-item failures stored as error values instead of thrown, so one missing series does
    ''' not fail the others.
    ''' </summary>
    Public Sub ReadMagellanObjects(ByVal objectIds As String(), ByVal destFreqInfo As String(), ByRef attr As Object, ByRef vals As Object, ByRef ids As Object, ByVal bReadData As Boolean)


        Dim numIds As Integer = objectIds.Count
        ' The upper bound is numIds - 1, giving one slot per id, e.g. 3 ids fill indexes 0 to 2.
        Dim igiIds As Magellan.IgiSeriesIdForRefresh() = New Magellan.IgiSeriesIdForRefresh(numIds - 1) {}
        Dim i As Integer = 0

        For Each objectId As String In objectIds
            Dim revision As String = Nothing
            Dim separatorIndex As Integer = objectId.IndexOf("#"c)
            If separatorIndex >= 0 Then
                revision = objectId.Substring(separatorIndex + 1, objectId.Length - (separatorIndex + 1))
                objectId = objectId.Substring(0, separatorIndex)
            End If


            Dim bank As String = Nothing
            separatorIndex = objectId.IndexOf("\"c)
            If separatorIndex >= 0 Then
                bank = objectId.Substring(0, separatorIndex)
                objectId = objectId.Substring(separatorIndex + 1, objectId.Length - (separatorIndex + 1))
            ElseIf defaultBank IsNot Nothing Then
                bank = defaultBank
            End If

            Dim mnemonic As String = Nothing
            Dim version As String = Nothing
            Dim seriesType As String = Nothing
            Dim oidComponents As String() = objectId.Split(New [Char]() {"."c})
            mnemonic = oidComponents(0)
            If oidComponents.Count > 1 Then
                version = oidComponents(1)
                If oidComponents.Count > 2 Then seriesType = oidComponents(2)
            ElseIf ((destFreqInfo IsNot Nothing) AndAlso ((destFreqInfo(i) IsNot Nothing) AndAlso (destFreqInfo(i).Length > 0))) Then
                version = DatabaseManager.EViewsFreqInfoToMagellanVersion(destFreqInfo(i))
            End If

            If ((SearchResult IsNot Nothing) AndAlso (SearchResult.Series IsNot Nothing)) Then
                For Each series As Magellan.IgiSeriesHeader In SearchResult.Series
                    Dim mnemonicMatch As Boolean = ((mnemonic = series.SeriesId.Mnemonic) And (version = series.SeriesId.Version))
                    Dim seriesTypeMatch As Boolean = (seriesType = series.SeriesId.SeriesType)
                    Dim bankMatch As Boolean = ((SearchBankList IsNot Nothing) AndAlso (bank = SearchBankList(0))) OrElse ((SearchBankList Is Nothing) And (bank Is Nothing) And ((series.SeriesId.SeriesType = defaultAllBanksSeriesType)))
                    If mnemonicMatch And (seriesTypeMatch Or bankMatch) Then
                        If (Not bReadData) Then
                            Dim unspecifiedDate As Nullable(Of DateTime)
                            attr = TranslateAttributes(series, unspecifiedDate, unspecifiedDate, unspecifiedDate)
                            Exit Sub
                        Else
                            If ((seriesType = Nothing) OrElse (seriesType.Length = 0)) Then
                                seriesType = series.SeriesId.SeriesType
                            End If
                        End If
                    End If
                Next
            End If

            ' Filled at the same i as the id, so results line up with objectIds by position.
            igiIds(i) = New Magellan.IgiSeriesIdForRefresh
            If ((seriesType Is Nothing) And (bank Is Nothing)) Then
                seriesType = defaultAllBanksSeriesType
            ElseIf ((seriesType Is Nothing) Or (bank IsNot Nothing)) Then
                igiIds(i).Bank = bank
            End If
            igiIds(i).Mnemonic = mnemonic
            igiIds(i).Version = version
            igiIds(i).SeriesType = seriesType
            If revision IsNot Nothing Then
                igiIds(i).SyncTime = DateTime.ParseExact(revision, "yyyyMMddHHmmss", Nothing)
            End If

            i = i + 1
        Next

        Dim unspecifiedStartDate As New Nullable(Of DateTime)
        Dim unspecifiedEndDate As New Nullable(Of DateTime)

        Dim refreshResults As Magellan.IgiRefreshResult() = Nothing
        Try
            Dim errorInformation As Magellan.ExceptionInformation = Nothing
            refreshResults = ws.Refresh(user, pass, appName, igiIds, Not bReadData, unspecifiedStartDate, unspecifiedEndDate, errorInformation)
            manager.HandleMagellanErrorInformation(errorInformation)
        Catch ex As System.Web.Services.Protocols.SoapException
            If (Not manager.HandleLoginExceptions(ex)) Then Throw ex
        End Try

        ' Output arrays run parallel to objectIds; vals slots stay Nothing for failed items and
        ' for attribute-only reads.
        attr = New Object(objectIds.Length - 1) {}
        vals = New Object(objectIds.Length - 1) {}
        ids = New Object(objectIds.Length - 1) {}
        i = 0

        For Each objectId As String In objectIds
            Dim result As Magellan.IgiRefreshResult = refreshResults(i)
            If (result.Status = Magellan.SeriesStatus.Ok) Then
                attr(i) = TranslateAttributes(result.Series, result.SyncTime, unspecifiedStartDate, unspecifiedEndDate)
                If bReadData Then vals(i) = result.Observations.Vector
            ElseIf (result.Status = Magellan.SeriesStatus.UpToDate) Then
                ' ErrorWrapper marshals to COM as an error value in that slot, letting the caller
                ' tell failed items from good ones.
                attr(i) = (New System.Runtime.InteropServices.ErrorWrapper(-2147220480))
            ElseIf ((result.Status = Magellan.SeriesStatus.NotExists) Or (result.Status = Magellan.SeriesStatus.InvalidMnemonic) Or (result.Status = Magellan.SeriesStatus.InvalidSeriesType) Or (result.Status = Magellan.SeriesStatus.InvalidBank)) Then
                attr(i) = (New System.Runtime.InteropServices.ErrorWrapper(-2147220491))
            ElseIf (result.Status = Magellan.SeriesStatus.Ambiguous) Then
                attr(i) = (New System.Runtime.InteropServices.ErrorWrapper(-2147220481))
            ElseIf (result.Status = Magellan.SeriesStatus.Unsubscribed) Then
                attr(i) = (New System.Runtime.InteropServices.ErrorWrapper(-2147219467))
            Else
                attr(i) = (New System.Runtime.InteropServices.ErrorWrapper(-2147220092))
            End If
            i = i + 1
        Next

    End Sub

    Public Sub ReadObjectAttributes(ByVal objectId As String, ByVal destFreqInfo As String, ByRef attr As Object) Implements EViewsEdx.IDatabase.ReadObjectAttributes
        ' Attributes only: no values are wanted, so vals and ids are passed as Nothing.
        ReadMagellanObject(objectId, destFreqInfo, attr, Nothing, Nothing, False)
    End Sub
    Public Sub ReadObject(ByVal objectId As String, ByVal destFreqInfo As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements EViewsEdx.IDatabase.ReadObject
        ReadMagellanObject(objectId, destFreqInfo, attr, vals, ids, True)
    End Sub
    Public Sub ReadObjects(ByVal objectIds As Object, ByVal destFreqInfo As Object, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements EViewsEdx.IDatabase.ReadObjects
        ' DirectCast needs actual String() arrays; any other array type throws
        ' InvalidCastException.
        ReadMagellanObjects(DirectCast(objectIds, String()), DirectCast(destFreqInfo, String()), attr, vals, ids, True)
    End Sub


    Public Sub WriteObject(ByRef objectId As String, ByVal attr As Object, ByVal vals As Object, ByVal ids As Object, ByVal overwriteMode As EViewsEdx.WriteType) Implements EViewsEdx.IDatabase.WriteObject
        'Not implemented
    End Sub

    Public Sub DeleteObject(ByVal objectId As String) Implements EViewsEdx.IDatabase.DeleteObject
        'Not implemented
    End Sub

    Public Sub CopyObject(ByVal srcObjectId As String, ByRef destObjectId As String, Optional ByVal Overwrite As Boolean = False) Implements EViewsEdx.IDatabase.CopyObject
        'Not implemented
    End Sub

    Public Sub RenameObject(ByVal srcObjectId As String, ByVal destObjectId As String) Implements EViewsEdx.IDatabase.RenameObject
        'Not implemented
    End Sub

    ''' <summary>
    ''' Fills a 16-by-2 name/value array in row order; at most 12 rows are used, and unused rows
    ''' stay Nothing.
    ''' </summary>
    Private Shared Function TranslateAttributes(ByRef objectInfo As Magellan.IgiSeriesHeader, ByVal syncTime As Nullable(Of DateTime), ByVal startDate As Nullable(Of DateTime), ByVal endDate As Nullable(Of DateTime)) As Object
        Dim attr As Magellan.IgiAttributes = objectInfo.Attributes
        Dim retval(15, 1) As Object
        Dim index As Integer = 0

        retval(index, 0) = "last_update"
        retval(index, 1) = attr.LastUpdate
        index = index + 1

        retval(index, 0) = "freq"
        retval(index, 1) = IGIFreqToEViewsFreq(attr.Frequency)
        index = index + 1

        retval(index, 0) = "start"
        ' Dates passed in override the header's dates; an unset value falls back to the header.
        If (startDate.HasValue = False) Then
            retval(index, 1) = attr.StartDate
        Else
            retval(index, 1) = startDate
        End If
        index = index + 1

        retval(index, 0) = "end"
        If (endDate.HasValue = False) Then
            retval(index, 1) = attr.EndDate
        Else
            retval(index, 1) = endDate
        End If
        index = index + 1

        retval(index, 0) = "convert_hilo"
        retval(index, 1) = IGIConvToEViewsHilo(attr.Conversion)
        index = index + 1

        retval(index, 0) = "convert_lohi"
        retval(index, 1) = IGIDistToEViewsLohi(attr.Distribution)
        index = index + 1

        If attr.ShortLabel IsNot Nothing Then
            retval(index, 0) = "description"
            retval(index, 1) = attr.ShortLabel
            index = index + 1
        End If

        If attr.SourceList IsNot Nothing Then
            retval(index, 0) = "source"
            ' VB Join, e.g. {"A", "B"} becomes "A; B".
            retval(index, 1) = Join(attr.SourceList, "; ")
            index = index + 1
        End If

        If attr.Unit IsNot Nothing Then
            retval(index, 0) = "units"
            retval(index, 1) = attr.Unit
            index = index + 1

            ' Scale is reported only together with a unit; ListObjectAttributes advertises it.
            retval(index, 0) = "Scale"
            retval(index, 1) = attr.Scale
            index = index + 1
        End If

        If attr.LongLabel IsNot Nothing Then
            retval(index, 0) = "remarks"
            retval(index, 1) = attr.LongLabel
            index = index + 1
        End If

        retval(index, 0) = "linkid"
        ' linkid never has a bank prefix, e.g. "GDP.Q.HIST", with "#" and the 14-digit sync time
        ' appended only when a sync time is given.
        Dim objectId As String = objectInfo.SeriesId.Mnemonic + "." + objectInfo.SeriesId.Version + "." + objectInfo.SeriesId.SeriesType
        If syncTime.HasValue Then objectId = objectId + "#" + syncTime.Value.ToString("yyyyMMddHHmmss")
        retval(index, 1) = objectId
        index = index + 1

        Return retval
    End Function
    Private Shared Function IGIFreqToEViewsFreq(ByVal IGIFreq As String) As String
        ' Static storage keeps one table across calls, filled on the first call; a code that is
        ' not in the table makes dict.Item return Nothing.
        Static dict As New Hashtable

        If dict.Count = 0 Then
            dict.Add("ANNL", "A(JAN)")
            dict.Add("SANN", "S(JAN)")
            dict.Add("QUAR", "Q(JAN)")
            dict.Add("MONT", "M")
            dict.Add("SMON", "BM")
            dict.Add("TEND", "T")
            dict.Add("WMO", "W(TUE)")
            dict.Add("WTU", "W(WED)")
            dict.Add("WWE", "W(THU)")
            dict.Add("WTH", "W(FRI)")
            dict.Add("WFR", "W(SAT)")
            dict.Add("WSA", "W(SUN)")
            dict.Add("WSU", "W(MON)")
            dict.Add("DWY", "D5")
            dict.Add("DAY", "D7")
            dict.Add("B1MO", "F(TUE1)")
            dict.Add("B1TU", "F(WED1)")
            dict.Add("B1WE", "F(THU1)")
            dict.Add("B1TH", "F(FRI1)")
            dict.Add("B1FR", "F(SAT1)")
            dict.Add("B1SA", "F(SUN1)")
            dict.Add("B1SU", "F(MON2)")
            dict.Add("B2MO", "F(TUE2)")
            dict.Add("B2TU", "F(WED2)")
            dict.Add("B2WE", "F(THU2)")
            dict.Add("B2TH", "F(FRI2)")
            dict.Add("B2FR", "F(SAT2)")
            dict.Add("B2SA", "F(SUN2)")
            dict.Add("B2SU", "F(MON1)")
        End If

        Return CStr(dict.Item(IGIFreq))
    End Function

    ''' <summary>
    ''' Codes 9–11 and 16–19 return Nothing; codes not listed return "default".
    ''' </summary>
    Private Shared Function IGIConvToEViewsHilo(ByVal IgiConv As Integer) As String
        Dim EViewsHilo As String = Nothing
        Select Case IgiConv
            Case 1
                EViewsHilo = "average"
            Case 2
                EViewsHilo = "sum"
            Case 3
                EViewsHilo = "last"
            Case 4
                EViewsHilo = "first"
            Case 5
                EViewsHilo = "average_na"
            Case 6
                EViewsHilo = "sum_na"
            Case 7
                EViewsHilo = "last_na"
            Case 8
                EViewsHilo = "first_na"
            Case 12
                EViewsHilo = "max"
            Case 13
                EViewsHilo = "min"
            Case 14
                EViewsHilo = "max_na"
            Case 15
                EViewsHilo = "min_na"
            Case 9, 10, 11, 16, 17, 18, 19 ' not exist in eviews
            Case Else
                EViewsHilo = "default"
        End Select
        Return EViewsHilo
    End Function

    ''' <summary>
    ''' Codes 1, 2, 6, 9 and 10 return Nothing; 0 and codes not listed return "default".
    ''' </summary>
    Private Shared Function IGIDistToEViewsLohi(ByVal IgiDist As Integer) As String
        Dim EViewsLohi As String = Nothing
        Select Case IgiDist
            Case 5
                EViewsLohi = "const_a"
            Case 4
                EViewsLohi = "const_s"
            Case 7
                EViewsLohi = "linear"
            Case 1 ' Not exist in EViews
            Case 3
                EViewsLohi = "quad_a"
            Case 2 ' Not exist in EViews
            Case 6 ' Not exist in EViews
            Case 8
                EViewsLohi = "cubic"
            Case 9 ' Not exist in EViews
            Case 0
                EViewsLohi = "default"
            Case 10 ' Not exist in EViews
            Case 11
                EViewsLohi = "none"
            Case Else
                EViewsLohi = "default"
        End Select
        Return EViewsLohi
    End Function

    ''' <summary>
    ''' Appends the delimiter and "Scale" to the caller's list, e.g. "units" with "," becomes
    ''' "units,Scale"; scanForAttributes is left unchanged.
    ''' </summary>
    Public Sub ListObjectAttributes(ByRef attributeList As String, ByVal delim As String, ByRef scanForAttributes As Boolean) Implements EViewsEdx.IDatabase.ListObjectAttributes
        attributeList = attributeList + delim + "Scale"
    End Sub

    Public Sub BeginWrite(ByVal label As String) Implements EViewsEdx.IDatabase.BeginWrite
        ' Not implemented
    End Sub

    Public Sub EndWrite(ByVal reserved As Integer) Implements EViewsEdx.IDatabase.EndWrite
        ' Not implemented
    End Sub

    ''' <summary>
    ''' No custom commands are offered, so DoCommand likewise returns Nothing for any id.
    ''' </summary>
    Public Function GetCommandIds() As Object Implements EViewsEdx.IDatabase.GetCommandIds
        Return Nothing
    End Function

    Public Function DoCommand(ByVal commandId As String, ByVal args As Object) As Object Implements EViewsEdx.IDatabase.DoCommand
        Return Nothing
    End Function

    Public Sub WriteObjects(ByRef errors As Object, ByRef objectIds As Object, ByVal attr As Object, ByVal vals As Object, ByVal ids As Object, ByVal overwriteMode As EViewsEdx.WriteType) Implements EViewsEdx.IDatabase.WriteObjects
        ' Not implemented
    End Sub

End Class
