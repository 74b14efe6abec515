' Parses JSON read token by token from a JsonReader into series and category records. A bulk scan
' walks a file of consecutive series objects followed by category objects, and records each
' object's reader position in two hashtables: one keyed by series id and one keyed by category id.
' Later calls Restart the reader at a recorded position to reread a single series. Parsing a
' series fills shared attribute and observation buffers that the Fetch methods copy out, so a
' fetch always reflects the last series read. Category objects link children to parents in the
' same tables, and the tree queries walk those links; web replies are read as one keyed object
' instead.
Imports EViewsEdx

Public Class EiaParser

    ''' <summary>
    ''' Token source shared by every Read method; Restart, GetPosition, SkipValue and RewindValue
    ''' move it between objects.
    ''' </summary>
    Dim j As JsonReader
    ''' <summary>
    ''' Type of the most recent token read or peeked; nearly every method branches on it straight
    ''' after ReadToken or PeekToken.
    ''' </summary>
    Dim t As JsonTokenType
    ''' <summary>
    ''' Value of that same token, such as a key name, string or number; later checks overwrite it.
    ''' </summary>
    Dim val As Object = Nothing
    ''' <summary>
    ''' Set by ReadWebObject to "series", "category" or "error", according to the last handled key.
    ''' </summary>
    Public lastObjectType As String = Nothing
    ''' <summary>
    ''' Filled by ReadWebObject from the "error" string inside a reply's "data" object.
    ''' </summary>
    Public lastErrorMessage As String = Nothing

    ' For caching series attributes while reading file
    Dim cachedSeriesId As String = Nothing
    ''' <summary>
    ''' -1 means not yet allocated; ReadSeries allocates 50 slots on first use and doubles the size
    ''' when full.
    ''' </summary>
    Dim seriesAttributeBufferSize As Integer = -1
    Dim seriesAttributeBufferNames() As String
    Dim seriesAttributeBufferVals() As Object
    ''' <summary>
    ''' ReadSeries sets this to -1 on entry and to the filled count only after a series parses
    ''' completely.
    ''' </summary>
    Dim seriesAttributeBufferCount As Integer = -1
    ''' <summary>
    ''' -1 until the first "data" array is read, which allocates 1000 slots; growth doubles the
    ''' size.
    ''' </summary>
    Dim seriesObsBufferSize As Integer = -1
    Dim seriesObsBufferIds() As String = Nothing
    Dim seriesObsBufferVals() As Double = Nothing
    ''' <summary>
    ''' ReadSeries resets this to 0 and ReadSeriesObservations sets it to the pair count, so a
    ''' series without data yields no observations.
    ''' </summary>
    Dim seriesObsBufferCount As Integer = -1

    ' For caching file locations and info to speed up later extraction
    Public lastCategoryId As Integer
    ''' <summary>
    ''' Keyed by series id string; each value is an EiaSeriesInfo holding the object's reader
    ''' location, its parent category and the header fields pulled out by ReadSeries.
    ''' </summary>
    Private cachedSeriesInfo As Hashtable = Nothing
    ''' <summary>
    ''' Keyed by integer category id; each value is an EiaCategoryInfo holding location, parent id,
    ''' description and notes. The Hashtable indexer returns Nothing for absent keys, and the code
    ''' tests that everywhere.
    ''' </summary>
    Private cachedCategoryInfo As Hashtable = Nothing

    ''' <summary>
    ''' The body is empty, so every call is a no-op and execution continues past the condition that
    ''' triggered it.
    ''' </summary>
    Sub DebugBreak()
    End Sub

    ''' <summary>
    ''' Buffers stay unallocated here; the first ReadSeries or ReadSeriesObservations call allocates
    ''' them.
    ''' </summary>
    Public Sub New(jsonReader As JsonReader)
        j = jsonReader
        cachedSeriesInfo = New Hashtable
        cachedCategoryInfo = New Hashtable
    End Sub

    ''' <summary>
    ''' Consumes one token into t and val. An error token leaves t as Error, so the caller's next
    ''' type check fails and the caller returns False.
    ''' </summary>
    Private Sub ReadToken()
        t = j.ReadToken(val)
        If t = JsonTokenType.Error Then
            DebugBreak()
        End If
    End Sub

    ''' <summary>
    ''' Fills t and val without consuming, so the following ReadSeries or ReadCategory still sees
    ''' the opening brace it expects.
    ''' </summary>
    Private Sub PeekToken()
        t = j.PeekToken(val)
        If t = JsonTokenType.Error Then
            DebugBreak()
        End If
    End Sub


    ''' <summary>
    ''' Runs in two phases over one stream: series objects, then category objects. Both tables are
    ''' cleared first, so each scan replaces the previous index. A duplicate series id only
    ''' increments duplicateSeriesCount; the first occurrence's location is kept. Returns True only
    ''' if the reader ends exactly at EndOfFile. Any top-level value that is not an object returns
    ''' False.
    ''' </summary>
    Public Function ScanBulkFile(skipSeriesValues As Boolean, ByRef duplicateSeriesCount As Integer, _
                                 ByRef duplicateCategoryCount As Integer) As Boolean

        Dim seriesInfo As EiaSeriesInfo
        Dim position As Long
        Dim id As String
        Dim cid As Integer

        cachedSeriesInfo.Clear()
        cachedCategoryInfo.Clear()

        duplicateSeriesCount = 0

        Do
            ' Save the current file position
            PeekToken()
            If t = JsonTokenType.EndOfFile Then
                Exit Do
            ElseIf t <> JsonTokenType.BeginObject Then
                Return False
            End If
            ' The position is taken after peeking but before the object is consumed, so a later
            ' Restart lands on the series' opening brace.
            position = j.GetPosition

            ' Scan header info: series id only for now; skip data values
            id = Nothing
            seriesInfo = New EiaSeriesInfo
            seriesInfo.location = position
            ' ReadSeries returns False for an object without series_id after calling RewindValue
            ' on it. t is then left at that object's EndObject rather than EndOfFile, so the
            ' category phase below runs.
            If Not ReadSeries(id, skipSeriesValues, seriesInfo) Then
                Exit Do
            End If

            Try
                ' Hashtable.Add throws on a key already present. The first occurrence keeps
                ' its location and only the duplicate count grows.
                cachedSeriesInfo.Add(id, seriesInfo)
            Catch
                duplicateSeriesCount += 1
            End Try
        Loop
        If duplicateSeriesCount > 0 Then DebugBreak()

        duplicateCategoryCount = 0
        ' The category phase runs only when the series loop stopped at an object it could not read
        ' as a series.
        If (t <> JsonTokenType.EndOfFile) And (t <> JsonTokenType.Error) Then
            ' Also scan categories
            Do
                ' Save the current file position
                PeekToken()
                If t = JsonTokenType.EndOfFile Then
                    Exit Do
                ElseIf t <> JsonTokenType.BeginObject Then
                    Return False
                End If
                position = j.GetPosition

                ' Scan header info
                cid = -1
                ' ReadCategory both parses and registers the category, so the table entry exists
                ' when its location is set on the next step. A failure leaves t at a non-EndOfFile
                ' token, which makes the function return False.
                If Not ReadCategory(cid) Then
                    Exit Do
                End If

                ' Record location
                cachedCategoryInfo(cid).location = position
            Loop
        End If
        If duplicateCategoryCount > 0 Then DebugBreak()

        If t <> JsonTokenType.EndOfFile Then
            DebugBreak()
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Needs a prior ScanBulkFile to have recorded locations. An unknown id returns False without
    ''' moving the reader. Passing Nothing for id discards the parsed id, and omitting seriesInfo
    ''' leaves the cached record untouched, so only the shared buffers change.
    ''' </summary>
    Public Function CacheSeriesInBulkFile(id As String, skipSeriesdata As Boolean) As Boolean

        Dim seriesInfo As Object

        ' Restart at the specified location
        seriesInfo = cachedSeriesInfo(id)
        If seriesInfo IsNot Nothing Then
            j.Restart(seriesInfo.location)

            ' Cache the series
            Return ReadSeries(Nothing, skipSeriesdata)
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Builds an n×2 array with names in column 0 and values in column 1. For example, three
    ''' buffered attributes give a 3×2 array. The size comes from seriesAttributeBufferCount, so
    ''' this must follow a ReadSeries that completed.
    ''' </summary>
    Public Sub FetchSeriesAttributesFromCache(ByRef attr As Object)
        Dim i As Integer

        ' Pass attributes back to R
        attr = New Object(seriesAttributeBufferCount - 1, 1) {}
        For i = 0 To seriesAttributeBufferCount - 1
            attr(i, 0) = seriesAttributeBufferNames(i)
            attr(i, 1) = seriesAttributeBufferVals(i)
        Next i

    End Sub

    ''' <summary>
    ''' Reads with data skipped, so only attributes are refreshed. attr is left unchanged when the
    ''' id is unknown or parsing fails.
    ''' </summary>
    Public Function ReadSeriesAttributesInBulkFile(id As String, ByRef attr As Object) As Boolean

        If CacheSeriesInBulkFile(id, True) Then
            FetchSeriesAttributesFromCache(attr)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Observations come from the "data" array of the last series read; there are none when it
    ''' had none or was read with skipping on.
    ''' </summary>
    Public Sub FetchSeriesFromCache(ByRef attr As Object, ByRef vals As Object, ByRef ids As Object)
        Dim i As Integer

        ' Pass attributes back to R
        FetchSeriesAttributesFromCache(attr)

        ' Pass observations to R
        ids = New String(seriesObsBufferCount - 1) {}
        vals = New Double(seriesObsBufferCount - 1) {}
        For i = 0 To seriesObsBufferCount - 1
            ids(i) = seriesObsBufferIds(i)
            vals(i) = seriesObsBufferVals(i)
        Next i

    End Sub

    ''' <summary>
    ''' Same as ReadSeriesAttributesInBulkFile, but it also parses the "data" array so that
    ''' observations are available.
    ''' </summary>
    Public Function ReadSeriesInBulkFile(id As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) As Boolean

        If CacheSeriesInBulkFile(id, False) Then
            FetchSeriesFromCache(attr, vals, ids)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Keys are series id strings and values are EiaSeriesInfo records, in Hashtable enumeration
    ''' order.
    ''' </summary>
    Public Function GetCachedSeriesEnumerator() As IDictionaryEnumerator

        Return cachedSeriesInfo.GetEnumerator

    End Function

    ''' <summary>
    ''' Hashtable.Add throws if ids contains the same id twice. An id absent from the cache is still
    ''' added, with a Nothing value.
    ''' </summary>
    Public Function GetSelectedSeriesEnumerator(ids() As String) As IDictionaryEnumerator
        Dim subset As Hashtable
        Dim id As String

        If ids IsNot Nothing Then
            subset = New Hashtable

            ' Enumerator of series info only for partial set; used for creating links between series
            For Each id In ids
                subset.Add(id, cachedSeriesInfo(id))
            Next
            Return subset.GetEnumerator
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' The reply must be exactly one object with nothing after it. Trailing content returns False
    ''' even if the object parsed.
    ''' </summary>
    Public Function ReadWebReply() As Boolean

        ' Web reply contains a request object and one or more series arrays (sharing a request object), errors, or other info
        If Not ReadWebObject() Then Return False

        ' Make sure we hit the end of the reply
        ReadToken()
        If t <> JsonTokenType.EndOfFile Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Dispatches on each key of the reply object and returns True when its closing brace is
    ''' reached. Any non-key token, or a handler that fails, returns False at once and leaves the
    ''' reader mid-object.
    ''' </summary>
    Public Function ReadWebObject() As Boolean

        ' Response is a set of key/value pairs, with keys "request" and "data"
        ReadToken()
        If t <> JsonTokenType.BeginObject Then Return False

        Do
            ReadToken()
            If t = JsonTokenType.EndObject Then
                Exit Do
            ElseIf t <> JsonTokenType.Key Then
                Return False

            ElseIf val = "request" Then

                ' Request object is not relevant for EViews extraction
                j.SkipValue()

            ElseIf val = "series" Then

                ' Series array
                lastObjectType = val
                If Not ReadSeriesArray() Then Return False

            ElseIf val = "category" Then

                ' Category array
                lastObjectType = val
                ' A single category object is parsed; its id lands in lastCategoryId and it is
                ' registered together with its child categories and child series.
                If Not ReadCategory(lastCategoryId) Then Return False

            ElseIf val = "data" Then

                ' On error, back door reporting
                lastObjectType = "error"
                ' If "data" holds no "error" string, ReadError rewinds and returns False, and so
                ' this returns False too.
                If Not ReadError(lastErrorMessage) Then Return False
                DebugBreak()

            Else
                ' Presumably an unexpected key
                j.SkipValue()

            End If
        Loop

        Return True

    End Function

    ''' <summary>
    ''' okay becomes True only when an "error" key with a string value is seen. Other keys are
    ''' skipped, and a later "error" key overwrites errmsg.
    ''' </summary>
    Public Function ReadError(ByRef errmsg As String) As Boolean
        Dim okay As Boolean = False

        ReadToken()
        If t <> JsonTokenType.BeginObject Then Return False

        Do
            ReadToken()
            If t = JsonTokenType.EndObject Then
                Exit Do
            ElseIf t <> JsonTokenType.Key Then
                Return False

            ElseIf val = "error" Then

                ' Error message
                ReadToken()
                If t <> JsonTokenType.String Then Return False
                okay = True
                errmsg = val                   ' Error string

            Else
                j.SkipValue()

            End If
        Loop

        If Not okay Then
            ' In case an error object is broken into sections, pass the "data" key to the main reader
            j.RewindValue()
            Return False
        Else
            Return True
        End If


    End Function

    ''' <summary>
    ''' Each element is parsed by ReadSeries into the shared buffers, which the next element
    ''' overwrites. After the array, only the last series' attributes and observations remain to
    ''' fetch.
    ''' </summary>
    Public Function ReadSeriesArray() As Boolean

        ReadToken()
        If t <> JsonTokenType.BeginArray Then Return False

        Do
            ' Check for end of array
            PeekToken()
            If t = JsonTokenType.EndArray Then
                Exit Do
            End If

            ' First series attributes, then data; store directly in EViews object for current series
            If Not ReadSeries(Nothing) Then Return False
        Loop
        ' Consumes the EndArray that the peek detected.
        ReadToken()

        Return True

    End Function

    ''' <summary>
    ''' Maps known keys to buffered attributes: "f" to freq, the three update keys to last_update,
    ''' and "name" to description. It holds start and end back so they can be normalized after the
    ''' loop. Other scalar keys are stored under their own name; array or object values are skipped.
    ''' Returns False, after rewinding, when no series_id is present. seriesInfo is filled only when
    ''' a caller supplies one.
    ''' </summary>
    Public Function ReadSeries(ByRef id As String, Optional ByVal skipSeriesData As Boolean = False, Optional ByRef seriesInfo As EiaSeriesInfo = Nothing) As Boolean
        Dim i As Integer
        Dim idWasFound As Boolean
        Dim desc, freq, startText, endText As String
        Dim lastUpdate As Date

        ' First record the attributes; allocate buffer if necessary; do not default
        ReadToken()
        If t <> JsonTokenType.BeginObject Then Return False

        If seriesAttributeBufferSize < 0 Then
            seriesAttributeBufferSize = 50
            ReDim seriesAttributeBufferNames(seriesAttributeBufferSize - 1)
            ReDim seriesAttributeBufferVals(seriesAttributeBufferSize - 1)
        End If
        ' Stays -1 unless the function reaches its end, so any early Return False leaves no valid
        ' attribute count.
        seriesAttributeBufferCount = -1
        ' No observations until this series' "data" array is read
        seriesObsBufferCount = 0

        ' Scan the attributes: default is just to store them as X - EViews Genr decides whether or not to accept
        i = 0

        idWasFound = False
        desc = Nothing
        freq = Nothing
        startText = Nothing
        endText = Nothing
        lastUpdate = Nothing
        Do
            ReadToken()
            If t = JsonTokenType.EndObject Then
                Exit Do
            ElseIf t <> JsonTokenType.Key Then
                Return False
            Else
                ' The check runs before each key, whether or not that key ends up adding an
                ' attribute.
                If i >= seriesAttributeBufferSize Then
                    ' Grow attribute buffers
                    seriesAttributeBufferSize = seriesAttributeBufferSize * 2
                    ReDim Preserve seriesAttributeBufferNames(seriesAttributeBufferSize)
                    ReDim Preserve seriesAttributeBufferVals(seriesAttributeBufferSize)
                End If

                If val = "series_id" Then

                    ' Identifier; must be first
                    idWasFound = True
                    ReadToken()
                    If t <> JsonTokenType.String Then Return False
                    ' The id is handed back only through the ByRef parameter; it is not stored
                    ' among the attributes.
                    id = val                            ' Series id string passed back; save it for later use 

                    ' Description is a proxy for no data
                ElseIf val = "description" Then
                    ReadToken()
                    If t <> JsonTokenType.String Then Return False
                ElseIf val = "f" Then
                    ReadToken()
                    If t <> JsonTokenType.String Then Return False
                    freq = val
                    If freq = "4" Then freq = "W"
                    seriesAttributeBufferNames(i) = "freq"
                    seriesAttributeBufferVals(i) = freq
                    i += 1

                ElseIf val = "start" Then
                    ReadToken()
                    If t <> JsonTokenType.String Then Return False
                    startText = val

                ElseIf val = "end" Then
                    ReadToken()
                    If t <> JsonTokenType.String Then Return False
                    endText = val

                ElseIf (val = "update") Or (val = "updated") Or (val = "last_updated") Then
                    ReadToken()
                    If t <> JsonTokenType.String Then Return False
                    ' The parsed Date goes only to seriesInfo; the attribute keeps the raw string.
                    lastUpdate = CDate(val)
                    seriesAttributeBufferNames(i) = "last_update"
                    seriesAttributeBufferVals(i) = val
                    i += 1

                ElseIf val = "name" Then
                    ReadToken()
                    If t <> JsonTokenType.String Then Return False
                    desc = val
                    seriesAttributeBufferNames(i) = "description"
                    seriesAttributeBufferVals(i) = val
                    i += 1

                ElseIf val = "data" Then
                    ' With skipping on, the observation count stays at the 0 set on entry.
                    If Not skipSeriesData Then
                        If Not ReadSeriesObservations() Then Return False
                    Else
                        ' When scanning large file, skip actual data for speed
                        j.SkipValue()
                    End If
                Else
                    ' Store as attribute
                    seriesAttributeBufferNames(i) = val
                    ' The peek leaves the scalar in val for storing, and SkipValue then consumes
                    ' it. For an array or object the name is written but i is not advanced, so the
                    ' next attribute overwrites that slot.
                    PeekToken()
                    If (t = JsonTokenType.String) Or (t = JsonTokenType.Number) Or (t = JsonTokenType.Boolean) Or (t = JsonTokenType.Null) Then
                        seriesAttributeBufferVals(i) = val
                        i += 1
                    End If
                    j.SkipValue()
                End If
            End If
        Loop

        ' Series can consist of only a rewriting of attributes with no data values
        If Not idWasFound Then
            ' Rewinding lets a caller reread the same object in another way, as ScanBulkFile's
            ' category phase does.
            j.RewindValue()
            Return False
        End If

        Dim k As Integer
        Dim s As String

        ' Fix frequency determination
        If Len(startText) > 0 Then
            If (freq = "M") And (InStr(startText, "M") <= 0) Then
                startText = Left(startText, 4) & "M" & Mid(startText, 5)
            ElseIf (freq = "Q") And (InStr(startText, "Q") <= 0) Then
                startText = Left(startText, 4) & "Q" & Right(startText, 1)
            ElseIf Len(startText) = 8 Then
                startText = Left(startText, 4) & "-" & Mid(startText, 5, 2) & "-" & Right(startText, 2)
            End If

            ' Pass start date as an ordinary attribute
            seriesAttributeBufferNames(i) = "start"
            seriesAttributeBufferVals(i) = startText
            i += 1
        End If

        ' The end text gets the same normalization as the start text, so both bounds share one
        ' format.
        If Len(endText) > 0 Then
            If (freq = "M") And (InStr(endText, "M") <= 0) Then
                endText = Left(endText, 4) & "M" & Mid(endText, 5)
            ElseIf (freq = "Q") And (InStr(endText, "Q") <= 0) Then
                endText = Left(endText, 4) & "Q" & Right(endText, 1)
            ElseIf Len(endText) = 8 Then
                endText = Left(endText, 4) & "-" & Mid(endText, 5, 2) & "-" & Right(endText, 2)
            End If

            ' Pass end date as an ordinary attribute
            seriesAttributeBufferNames(i) = "end"
            seriesAttributeBufferVals(i) = endText
            i += 1
        End If


        ' Only monthly observation ids are rewritten, for example "201001" becomes "2010M01"; ids
        ' for other frequencies are passed on as read.
        If freq = "M" Then
            For k = 0 To seriesObsBufferCount - 1
                s = seriesObsBufferIds(k)
                seriesObsBufferIds(k) = Left(s, 4) & "M" & Mid(s, 5)
            Next
        End If

        ' Only ScanBulkFile and ReadChildSeriesArray pass a record here, so bulk fetches never
        ' change the cached header fields.
        If seriesInfo IsNot Nothing Then
            ' Record some extracted series attributes
            seriesInfo.description = desc
            seriesInfo.freq = freq
            seriesInfo.startText = startText
            seriesInfo.endText = endText
            seriesInfo.lastUpdate = lastUpdate
        End If

        ' Store size of attributes
        seriesAttributeBufferCount = i
        Return True

    End Function

    ''' <summary>
    ''' Reads an array of two-element [date, value] arrays; for example, ["201001", 3.5] stores id
    ''' "201001" with value 3.5. Numbers and booleans are converted with CType, while string and
    ''' null values become NaN. Any other shape returns False and leaves the count at -1.
    ''' </summary>
    Public Function ReadSeriesObservations() As Boolean
        Dim i As Integer

        ReadToken()
        If t <> JsonTokenType.BeginArray Then Return False

        ' Allocate buffers for storing obs
        If seriesObsBufferSize < 0 Then
            seriesObsBufferSize = 1000
            ReDim seriesObsBufferIds(seriesObsBufferSize - 1)
            ReDim seriesObsBufferVals(seriesObsBufferSize - 1)
        End If
        seriesObsBufferCount = -1

        ' Read up to the end of current array
        i = 0
        Do
            ReadToken()
            If t = JsonTokenType.EndArray Then
                Exit Do
            ElseIf t <> JsonTokenType.BeginArray Then
                Return False
            End If

            ' Need to store as we go here
            If i >= seriesObsBufferSize Then
                ' Grow buffers
                seriesObsBufferSize = seriesObsBufferSize * 2
                ReDim Preserve seriesObsBufferIds(seriesObsBufferSize)
                ReDim Preserve seriesObsBufferVals(seriesObsBufferSize)
            End If

            ' Store date and value; dates are yyyy[MM[dd]]
            ReadToken()
            If t <> JsonTokenType.String Then Return False
            seriesObsBufferIds(i) = CType(val, String)

            ReadToken()
            If t = JsonTokenType.Number Then
                seriesObsBufferVals(i) = CType(val, Double)
            ElseIf t = JsonTokenType.Boolean Then
                seriesObsBufferVals(i) = CType(val, Double)
            ElseIf t = JsonTokenType.String Then
                seriesObsBufferVals(i) = Double.NaN
            ElseIf t = JsonTokenType.Null Then
                seriesObsBufferVals(i) = Double.NaN
            Else
                Return False
            End If

            ' End of single observation array
            ReadToken()
            ' Each pair must close right after its value; a third element returns False.
            If t <> JsonTokenType.EndArray Then Return False

            ' Increment running count
            i += 1
        Loop

        ' On return store the number of obs
        seriesObsBufferCount = i
        Return True

    End Function

    ''' <summary>
    ''' Parses one category object and registers it. Child arrays are linked using categoryId as it
    ''' stands when they are met, so they attach to the right parent only if "category_id" appears
    ''' earlier in the object. Otherwise they attach to whatever the caller passed in. Returns False
    ''' when "category_id" is absent.
    ''' </summary>
    Public Function ReadCategory(ByRef categoryId As Integer) As Boolean

        Dim valid_category, okay As Boolean
        Dim parent As Integer
        Dim descriptionText, notesText As String

        ReadToken()
        If t <> JsonTokenType.BeginObject Then Return False

        valid_category = False
        parent = -1
        descriptionText = Nothing
        notesText = Nothing
        Do
            ReadToken()
            If t = JsonTokenType.EndObject Then
                Exit Do
            ElseIf t <> JsonTokenType.Key Then
                Return False
            Else
                If val = "category_id" Then
                    valid_category = True
                    ReadToken()
                    ' Both string and numeric ids are accepted and converted to Integer.
                    If t <> JsonTokenType.String And t <> JsonTokenType.Number Then Return False
                    categoryId = CType(val, Integer)
                ElseIf val = "parent_category_id" Then
                    ReadToken()
                    If t = JsonTokenType.String Or t = JsonTokenType.Number Then
                        parent = CType(val, Integer)
                    ElseIf t = JsonTokenType.Null Then
                        ' Root category id is 0 and non-null
                        parent = -1
                    Else
                        Return False
                    End If
                ElseIf val = "name" Then
                    ReadToken()
                    If t <> JsonTokenType.String Then Return False
                    descriptionText = val
                ElseIf val = "notes" Then
                    ReadToken()
                    If t <> JsonTokenType.String Then Return False
                    notesText = val
                ElseIf val = "childcategories" Then
                    okay = ReadChildCategoriesArray(categoryId)
                    If Not okay Then Return False
                ElseIf val = "childseries" Then
                    okay = ReadChildSeriesArray(categoryId)
                    If Not okay Then Return False
                Else
                    j.SkipValue()

                End If
            End If
        Loop

        ' Deal with valid category objects
        If valid_category Then
            Dim cinfo As EiaCategoryInfo

            ' The lookup yields Nothing when the id was never seen, either as a full category or
            ' as a child of another.
            cinfo = cachedCategoryInfo(categoryId)
            If cinfo Is Nothing Then

                ' First time seeing it
                cinfo = New EiaCategoryInfo
                cinfo.location = 0                      ' Unvisited 
                cinfo.parent = parent
                cinfo.description = descriptionText
                cinfo.notes = notesText
                cachedCategoryInfo.Add(categoryId, cinfo)

            Else
                ' We started reading a child categories or series array first
                cinfo.notes = notesText
                ' A negative location is raised to 0 so that GetCategoryState reports the category
                ' as read.
                If cinfo.location < 0 Then cinfo.location = 0
                If (parent <> cinfo.parent) Or (descriptionText <> cinfo.description) Then DebugBreak()

            End If

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Registers each child under parentId, with the child's own name, only if the child is
    ''' unknown. Entries already present keep their parent and description. New entries are given no
    ''' location here, so it keeps the type's initial value until the child's own object is read.
    ''' </summary>
    Public Function ReadChildCategoriesArray(parentId As Integer) As Boolean
        Dim okay As Boolean
        Dim chinfo As Object
        Dim childId As Integer
        Dim childDescription As String

        ReadToken()
        If t <> JsonTokenType.BeginArray Then Return False
        Do
            PeekToken()
            If t = JsonTokenType.EndArray Then
                Exit Do
            End If

            childId = -1
            childDescription = Nothing
            okay = ReadChildCategory(childId, childDescription)
            If Not okay Then Return False

            ' Set parent if currently unknown
            chinfo = cachedCategoryInfo(childId)
            If chinfo Is Nothing Then
                ' First time seeing it
                chinfo = New EiaCategoryInfo
                chinfo.parent = parentId
                chinfo.description = childDescription
                cachedCategoryInfo.Add(childId, chinfo)
            End If
        Loop
        ' Consumes the EndArray that the peek detected.
        ReadToken()

        Return True
    End Function

    ''' <summary>
    ''' Accepts the id as a string or a number and skips keys other than id and name. If no
    ''' "category_id" key appears, childId keeps the caller's initial value.
    ''' </summary>
    Private Function ReadChildCategory(ByRef childId As Integer, ByRef childDescription As String) As Boolean
        ReadToken()
        If t <> JsonTokenType.BeginObject Then Return False

        Do
            ReadToken()
            If t = JsonTokenType.EndObject Then
                Exit Do
            ElseIf t <> JsonTokenType.Key Then
                Return False

            ElseIf val = "category_id" Then
                ReadToken()
                If t <> JsonTokenType.String And t <> JsonTokenType.Number Then Return False
                childId = CInt(val)

            ElseIf val = "name" Then
                ReadToken()
                If t <> JsonTokenType.String Then Return False
                childDescription = val

            Else
                j.SkipValue()
            End If
        Loop

        Return True
    End Function

    ''' <summary>
    ''' Accepts two element forms. A bare id string only sets the parent of a series already in the
    ''' cache, and only when parentId is 0 or more. A full series object is parsed with data
    ''' skipped, which also overwrites the shared attribute buffers. It then updates the parent of
    ''' an existing series or adds a new entry.
    ''' </summary>
    Private Function ReadChildSeriesArray(Optional parentId As Integer = -999) As Boolean

        Dim okay As Boolean
        Dim sinfo As Object
        Dim seriesInfo As EiaSeriesInfo
        Dim seriesId As String

        ReadToken()
        If t <> JsonTokenType.BeginArray Then Return False
        Do
            PeekToken()
            If t = JsonTokenType.EndArray Then
                Exit Do

            ElseIf t = JsonTokenType.String Then

                ReadToken()

                ' New form of child series: easy case- link to existing node
                If parentId >= 0 Then
                    ' val still holds the id string consumed on the line above.
                    sinfo = cachedSeriesInfo(val)
                    If sinfo IsNot Nothing Then
                        sinfo.parent = parentId
                    Else
                        DebugBreak()
                    End If
                End If

            ElseIf t = JsonTokenType.BeginObject Then

                ' Old form of child series
                seriesId = Nothing
                seriesInfo = New EiaSeriesInfo
                okay = ReadSeries(seriesId, True, seriesInfo)
                If Not okay Then Return False

                ' New node, old form
                sinfo = cachedSeriesInfo(seriesId)
                ' For an existing series only the parent changes; the header fields just parsed
                ' are discarded.
                If sinfo IsNot Nothing Then

                    ' Node exists 
                    sinfo.parent = parentId
                Else

                    ' Add new node
                    seriesInfo.parent = parentId
                    cachedSeriesInfo.Add(seriesId, seriesInfo)
                End If

            Else
                ' Something unexpected happened
                Return False
            End If
        Loop

        ReadToken()

        Return True

    End Function

    ''' <summary>
    ''' From each category, follows parent links until a parent id is missing from the table; the
    ''' last id found is that category's root. For example, 5 → 2 → 0 → -1 (absent) gives 0. Parent
    ''' links must not form a cycle, or the inner loop never ends. Returns -1 for an empty table.
    ''' </summary>
    Public Function GetRootCategory() As Integer
        Dim k, p, parent As Integer
        Dim cenum As IDictionaryEnumerator
        Dim cinfo As EiaCategoryInfo = Nothing

        cenum = cachedCategoryInfo.GetEnumerator
        parent = -1
        Do While cenum.MoveNext

            ' Trace our way up
            k = CType(cenum.Key, Integer)
            cinfo = cenum.Value
            Do
                p = k
                k = cinfo.parent
                cinfo = cachedCategoryInfo(k)
            Loop Until cinfo Is Nothing

            ' Is this a new value?
            If (parent >= 0) And (p <> parent) Then DebugBreak()
            parent = p
        Loop

        Return parent

    End Function

    ''' <summary>
    ''' Returns -1 for an unknown id, 1 when its location is 0 or more, and 0 when the location is
    ''' negative.
    ''' </summary>
    Public Function GetCategoryState(categoryid As Integer) As Integer

        Dim cinfo As Object

        cinfo = cachedCategoryInfo(categoryid)
        If cinfo IsNot Nothing Then
            If cinfo.location >= 0 Then
                Return 1
            Else
                Return 0
            End If
        Else
            Return -1
        End If

    End Function


    Public Function GetCategoryDescription(categoryId As Integer) As String
        Dim cinfo As Object

        ' Get the category node
        cinfo = cachedCategoryInfo(categoryId)
        If cinfo IsNot Nothing Then
            Return cinfo.description
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Each call scans the whole category and series tables to find direct children. Output order
    ''' follows Hashtable enumeration, not file order, and each id array lines up index by index
    ''' with its description array. With no children, the ReDim gives empty arrays. An unknown id
    ''' returns False and leaves every output unchanged.
    ''' </summary>
    Public Function GetCategoryInfo(categoryid As Integer, ByRef parentId As Integer, ByRef description As String, ByRef categoryPath As String, ByRef childIds() As Integer, _
                                    ByRef childDescriptions() As String, ByRef childSeriesNames() As String, ByRef childSeriesDescriptions() As String) As Boolean
        Dim i, k, n As Integer
        Dim cenum As IDictionaryEnumerator
        Dim ll As ArrayList
        Dim cinfo As EiaCategoryInfo
        Dim sinfo As EiaSeriesInfo = Nothing
        Dim sid, cid As Object

        ' Get the category node
        cinfo = cachedCategoryInfo(categoryid)
        If cinfo IsNot Nothing Then
            parentId = cinfo.parent
            description = cinfo.description

            ' Find the immediate children
            ll = New ArrayList
            cenum = cachedCategoryInfo.GetEnumerator
            Do While cenum.MoveNext

                ' Is the current node a direct child?
                cinfo = cenum.Value
                If cinfo.parent = categoryid Then
                    ll.Add(cenum.Key)
                End If

            Loop

            ' Dump the array to two output vectors of ids and descriptions
            k = ll.Count
            ReDim childIds(k - 1)
            ReDim childDescriptions(k - 1)
            i = 0
            For Each cid In ll
                childIds(i) = CInt(cid)
                cinfo = cachedCategoryInfo(cid)
                childDescriptions(i) = cinfo.description
                i += 1
            Next

            ' Do the same for child series and their description
            sinfo = Nothing
            ll = New ArrayList
            cenum = cachedSeriesInfo.GetEnumerator
            Do While cenum.MoveNext
                sinfo = cenum.Value
                ' A series has a parent here only if ReadChildSeriesArray linked it.
                If sinfo.parent = categoryid Then
                    ll.Add(cenum.Key)
                End If
            Loop
            n = ll.Count
            ReDim childSeriesNames(n - 1)
            ReDim childSeriesDescriptions(n - 1)
            i = 0
            For Each sid In ll
                childSeriesNames(i) = CStr(sid)
                sinfo = cachedSeriesInfo(sid)
                childSeriesDescriptions(i) = sinfo.description
                i += 1
            Next

            ' Get the full ancestral path
            categoryPath = GetCategoryPath(categoryid)

            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Builds the path from the top down by prepending ancestors. For example, id 7 "Crude" whose
    ''' parent 3 "Petroleum" has an absent parent gives "Petroleum &gt; Crude". An unknown id
    ''' returns Nothing, and as in GetRootCategory the parent links must not cycle.
    ''' </summary>
    Public Function GetCategoryPath(categoryId As Integer, Optional delim As String = " > ") As String
        Dim cinfo As EiaCategoryInfo
        Dim str As String = Nothing

        ' Go up the category tree 
        cinfo = cachedCategoryInfo(categoryId)
        Do While cinfo IsNot Nothing
            If str Is Nothing Then
                str = cinfo.description
            Else
                str = cinfo.description & delim & str
            End If
            cinfo = cachedCategoryInfo(cinfo.parent)
        Loop
        Return str

    End Function

    Public Sub GetCachedObjectCounts(ByRef seriesCount As Integer, ByRef categoryCount As Integer)

        ' Give R some idea of the magnitude of the bulk file
        seriesCount = cachedSeriesInfo.Count
        categoryCount = cachedCategoryInfo.Count

    End Sub

    ''' <summary>
    ''' Expects an object with a "dataset" member whose value is an object of keyed dataset entries.
    ''' Each entry may carry a string category_id, accessURL and modified. When several entries
    ''' match, the last one wins. A field of the wrong type ends reading that entry early instead of
    ''' failing the call.
    ''' </summary>
    Public Function ReadManifest(searchCategoryId As Integer, ByRef searchDatasetUrl As String, ByRef searchDatasetModified As Date) As Boolean
        Dim id, url As String
        Dim modified As Date

        ' Initialize return variable
        searchDatasetUrl = Nothing

        ' Check for opening brace
        PeekToken()
        If t <> JsonTokenType.BeginObject Then Return False

        ' Locate the "dataset" field
        If Not j.SkipToField("dataset") Then Return False

        ReadToken()
        If t <> JsonTokenType.BeginObject Then Return False

        Do
            ReadToken()
            ' The outer loop stops at EndObject or at any token that is not a key.
            If (t = JsonTokenType.EndObject) OrElse (t <> JsonTokenType.Key) Then Exit Do

            ' We have a new dataset
            ReadToken()
            If t <> JsonTokenType.BeginObject Then Return False
            ' An entry without category_id keeps "-1", so it can match only a search for -1.
            id = CStr(-1)
            url = Nothing
            modified = Nothing
            Do
                ReadToken()
                If (t = JsonTokenType.EndObject) OrElse (t <> JsonTokenType.Key) Then
                    Exit Do
                ElseIf val = "category_id" Then
                    ReadToken()
                    If t <> JsonTokenType.String Then
                        Exit Do
                    Else
                        id = CType(val, String)
                    End If
                ElseIf val = "accessURL" Then
                    ReadToken()
                    If t <> JsonTokenType.String Then
                        Exit Do
                    Else
                        url = CType(val, String)
                    End If
                ElseIf val = "modified" Then
                    ReadToken()
                    If t <> JsonTokenType.String Then
                        Exit Do
                    Else
                        ' The modified string is converted to a Date with CType.
                        modified = CType(val, Date)
                    End If
                Else
                    j.SkipValue()
                End If
            Loop

            ' For now, overwrite return url and modified date when the id matches
            If CType(id, Double) = searchCategoryId Then
                searchDatasetUrl = url
                searchDatasetModified = modified
            End If
        Loop

        ' Return "true" if we have a valid url
        Return Len(searchDatasetUrl) > 0

    End Function

End Class
