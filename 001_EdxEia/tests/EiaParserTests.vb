Imports EViewsEdx
Imports Xunit

''' <summary>
''' EiaParser with the JsonReader over the sample files of examples/EiaExample.
''' </summary>
Public Class EiaParserTests

    ''' <summary>
    ''' Reads the whole sample into one string first. The samples sit in a "samples" folder beside
    ''' the test assembly, and the JsonReader is built over that string.
    ''' </summary>
    Private Shared Function Parser(sample As String) As EiaParser
        Return New EiaParser(New JsonReader(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "samples", sample))))
    End Function

    ''' <summary>
    ''' Every lookup below needs a cache filled by a successful scan: series reads, enumerators and
    ''' category queries. The duplicate counts are not needed here, so literals are passed for them.
    ''' </summary>
    Private Shared Function ScannedBulkFile() As EiaParser
        Dim p As EiaParser = Parser("bulk.txt")
        Assert.True(p.ScanBulkFile(True, 0, 0))
        Return p
    End Function

    ''' <summary>
    ''' Attributes arrive as a two-column array, with the name in column 0 and the value in column
    ''' 1. Dictionary.Add throws on a repeated name, so an attribute listed twice fails the calling
    ''' test.
    ''' </summary>
    Private Shared Function Attributes(attr As Object) As Dictionary(Of String, Object)
        Dim named As New Dictionary(Of String, Object)
        For row As Integer = 0 To attr.GetUpperBound(0)
            named.Add(attr(row, 0), attr(row, 1))
        Next
        Return named
    End Function

    ''' <summary>
    ''' With bulk.txt, the scan must cache four series and five categories and report one duplicate
    ''' series. Editing the sample changes all three numbers.
    ''' </summary>
    <Fact>
    Public Sub ScanBulkFile_CountsSeriesAndCategoriesAndDuplicates()
        Dim p As EiaParser = Parser("bulk.txt")
        Dim duplicateSeries, duplicateCategories, seriesCount, categoryCount As Integer
        Assert.True(p.ScanBulkFile(True, duplicateSeries, duplicateCategories))
        p.GetCachedObjectCounts(seriesCount, categoryCount)
        Assert.Equal({4, 1, 5}, {seriesCount, duplicateSeries, categoryCount})
    End Sub

    ''' <summary>
    ''' The bulk text is one JSON object per line, separated here by vbLf. A good first line does
    ''' not rescue the scan: a bad literal (tru) or a truncated data array on a later line makes
    ''' ScanBulkFile return False.
    ''' </summary>
    <Fact>
    Public Sub ScanBulkFile_MalformedTextGivesFalse()
        Dim series As String = "{""series_id"":""A.M"",""f"":""M"",""data"":[[""201003"",1]]}" & vbLf
        Assert.False(New EiaParser(New JsonReader(series & "{""series_id"":""B.M"",""f"":tru}")).ScanBulkFile(True, 0, 0))
        Assert.False(New EiaParser(New JsonReader(series & "{""series_id"":""B.M"",""data"":[[")).ScanBulkFile(True, 0, 0))
    End Sub

    ''' <summary>
    ''' Attributes come back rewritten by frequency. Raw keys such as "201003" in the data become an
    ''' ISO day for weekly data and yyyyMmm for monthly data (2023M09). last_update keeps its UTC
    ''' offset.
    ''' </summary>
    <Fact>
    Public Sub ReadSeriesAttributesInBulkFile_RewritesFreqAndDates()
        Dim p As EiaParser = ScannedBulkFile()
        Dim attr As Object = Nothing

        Assert.True(p.ReadSeriesAttributesInBulkFile("PET.WCRSTUS1.W", attr))
        Dim weekly As Dictionary(Of String, Object) = Attributes(attr)
        Assert.Equal("W", weekly("freq"))
        Assert.Equal("Weekly U.S. Ending Stocks of Crude Oil", weekly("description"))
        Assert.Equal("2023-12-29", weekly("start"))
        Assert.Equal("2024-01-10T10:30:00-05:00", weekly("last_update"))
        Assert.Equal("Thousand Barrels", weekly("units"))

        Assert.True(p.ReadSeriesAttributesInBulkFile("PET.RWTC.M", attr))
        Dim monthly As Dictionary(Of String, Object) = Attributes(attr)
        Assert.Equal({"2023M09", "2023M12"}, {monthly("start"), monthly("end")})
        ' A field the monthly series does not carry, latlon, must be absent from the array, not
        ' present with an empty value.
        Assert.False(monthly.ContainsKey("latlon"))

        ' Quarterly dates use yyyyQn, for example 2023Q1.
        Assert.True(p.ReadSeriesAttributesInBulkFile("ELEC.GEN.ALL-US-99.Q", attr))
        Assert.Equal("2023Q1", Attributes(attr)("start"))
    End Sub

    ''' <summary>
    ''' Observations come newest first, from 2023M12 down to 2023M09. The two oldest months have no
    ''' value in the sample and come back as NaN, not dropped.
    ''' </summary>
    <Fact>
    Public Sub ReadSeriesInBulkFile_GivesMonthlyDatesAndNaNForGaps()
        Dim p As EiaParser = ScannedBulkFile()
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        Assert.True(p.ReadSeriesInBulkFile("PET.RWTC.M", attr, vals, ids))
        Assert.Equal({"2023M12", "2023M11", "2023M10", "2023M09"}, ids)
        Assert.Equal({71.9, 77.69, Double.NaN, Double.NaN}, vals)
        Assert.Equal("M", Attributes(attr)("freq"))
    End Sub

    ''' <summary>
    ''' A series object with no data key still reads as True. A.M is read first into the same
    ''' variables, so the empty arrays after reading B.A show that the outputs are replaced, not
    ''' left holding A.M's observation.
    ''' </summary>
    <Fact>
    Public Sub ReadSeriesInBulkFile_SeriesWithoutDataHasNoObservations()
        Dim p As New EiaParser(New JsonReader("{""series_id"":""A.M"",""f"":""M"",""data"":[[""201003"",1]]}" & vbLf & "{""series_id"":""B.A"",""f"":""A""}"))
        Assert.True(p.ScanBulkFile(True, 0, 0))
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        Assert.True(p.ReadSeriesInBulkFile("A.M", attr, vals, ids))
        Assert.True(p.ReadSeriesInBulkFile("B.A", attr, vals, ids))
        Assert.Empty(vals)
        Assert.Empty(ids)
    End Sub

    ''' <summary>
    ''' An id the scan did not cache makes both reads return False rather than throw. Each call uses
    ''' a freshly scanned parser.
    ''' </summary>
    <Fact>
    Public Sub ReadSeriesInBulkFile_UnknownIdGivesFalse()
        Dim attr As Object = Nothing
        Assert.False(ScannedBulkFile().ReadSeriesInBulkFile("PET.NOPE.M", attr, Nothing, Nothing))
        Assert.False(ScannedBulkFile().ReadSeriesAttributesInBulkFile("PET.NOPE.M", attr))
    End Sub

    <Fact>
    Public Sub SeriesEnumerators_ListAllCachedOrTheChosen()
        Dim p As EiaParser = ScannedBulkFile()
        Dim all As New List(Of String)
        Dim e As IDictionaryEnumerator = p.GetCachedSeriesEnumerator
        Do While e.MoveNext
            all.Add(e.Key)
        Loop
        ' Sorted before comparing, because the enumeration order is not part of what is asserted.
        all.Sort()
        Assert.Equal({"ELEC.GEN.ALL-US-99.Q", "PET.RWTC.D", "PET.RWTC.M", "PET.WCRSTUS1.W"}, all)

        ' The selected enumerator yields every requested id. An id missing from the cache comes
        ' back with Nothing as its value, so callers must check it, as Program does.
        Dim chosen As New Dictionary(Of String, EiaSeriesInfo)
        e = p.GetSelectedSeriesEnumerator({"PET.RWTC.D", "PET.NOPE.M"})
        Do While e.MoveNext
            chosen.Add(e.Key, e.Value)
        Loop
        Assert.Equal("D", chosen("PET.RWTC.D").freq)
        Assert.Equal(241335, chosen("PET.RWTC.D").parent)
        Assert.Null(chosen("PET.NOPE.M"))
    End Sub

    ''' <summary>
    ''' FetchSeriesFromCache takes no id: it returns the series the last web reply put in the cache.
    ''' Unlike the bulk sample, this reply has a value (85.64) for 2023M10.
    ''' </summary>
    <Fact>
    Public Sub ReadWebReply_SeriesReplyIsFetchedFromTheCache()
        Dim p As EiaParser = Parser("series-reply.json")
        Assert.True(p.ReadWebReply())
        Assert.Equal("series", p.lastObjectType)
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        p.FetchSeriesFromCache(attr, vals, ids)
        Assert.Equal({"2023M12", "2023M11", "2023M10"}, ids)
        Assert.Equal({71.9, 77.69, 85.64}, vals)
        Assert.Equal("2024-01-10T13:31:50-05:00", Attributes(attr)("last_update"))
    End Sub

    ''' <summary>
    ''' An error reply still parses, so ReadWebReply returns True. The failure is visible only
    ''' through lastObjectType and lastErrorMessage.
    ''' </summary>
    <Fact>
    Public Sub ReadWebReply_ErrorReplyGivesItsMessage()
        Dim p As EiaParser = Parser("error-reply.json")
        Assert.True(p.ReadWebReply())
        Assert.Equal("error", p.lastObjectType)
        Assert.StartsWith("invalid series_id.", p.lastErrorMessage)
    End Sub

    <Fact>
    Public Sub Categories_BrowseTheScannedTree()
        Dim p As EiaParser = ScannedBulkFile()
        Dim parent As Integer, description As String = Nothing, path As String = Nothing
        Dim childIds As Integer() = Nothing, childDescriptions As String() = Nothing
        Dim seriesNames As String() = Nothing, seriesDescriptions As String() = Nothing

        ' The root is id 0 and reports parent -1. Its two children are compared after sorting.
        Assert.Equal(0, p.GetRootCategory)
        Assert.True(p.GetCategoryInfo(0, parent, description, path, childIds, childDescriptions, seriesNames, seriesDescriptions))
        Assert.Equal(-1, parent)
        Assert.Equal({714755, 714804}, childIds.OrderBy(Function(id) id))
        ' The quarterly series is in no category, so it is no child of the root.
        Assert.Empty(seriesNames)

        ' The path joins descriptions from the root down with " > ". A category holding only
        ' series has an empty child list.
        Assert.True(p.GetCategoryInfo(241335, parent, description, path, childIds, childDescriptions, seriesNames, seriesDescriptions))
        Assert.Equal(714755, parent)
        Assert.Equal("EIA Data Sets > Petroleum > Spot Prices", path)
        Assert.Equal({"PET.RWTC.D", "PET.RWTC.M"}, seriesNames.OrderBy(Function(id) id))
        Assert.Empty(childIds)

        ' GetCategoryPath uses the separator it is given in place of " > ".
        Assert.Equal("EIA Data Sets/Petroleum", p.GetCategoryPath(714755, "/"))
        ' The states are 1 for 714755, 0 for 714804, which the root lists, and -1 for 42, an id
        ' GetCategoryInfo rejects below.
        Assert.Equal({1, 0, -1}, {p.GetCategoryState(714755), p.GetCategoryState(714804), p.GetCategoryState(42)})
        Assert.Equal("Natural Gas", p.GetCategoryDescription(714804))
        Assert.False(p.GetCategoryInfo(42, parent, description, path, childIds, childDescriptions, seriesNames, seriesDescriptions))
    End Sub

    ''' <summary>
    ''' A category reply caches the category, its parent 0, its child categories and its series. A
    ''' child it only names (241335) gets state 0.
    ''' </summary>
    <Fact>
    Public Sub ReadWebReply_CategoryReplyListsItsChildren()
        Dim p As EiaParser = Parser("category-reply.json")
        Dim parent As Integer, description As String = Nothing, path As String = Nothing
        Dim childIds As Integer() = Nothing, childDescriptions As String() = Nothing
        Dim seriesNames As String() = Nothing, seriesDescriptions As String() = Nothing

        Assert.True(p.ReadWebReply())
        Assert.Equal("category", p.lastObjectType)
        Assert.True(p.GetCategoryInfo(p.lastCategoryId, parent, description, path, childIds, childDescriptions, seriesNames, seriesDescriptions))
        Assert.Equal({714755, 0}, {p.lastCategoryId, parent})
        Assert.Equal({"Spot Prices", "Weekly Stocks"}, childDescriptions.OrderBy(Function(d) d))
        Assert.Equal({"PET.CRUDE.A"}, seriesNames)
        Assert.Equal({"U.S. Field Production of Crude Oil, Annual"}, seriesDescriptions)
        Assert.Equal(0, p.GetCategoryState(241335))
    End Sub

    <Fact>
    Public Sub ReadManifest_FindsTheDatasetOfACategory()
        Dim url As String = Nothing, modified As Date
        Assert.True(Parser("manifest.json").ReadManifest(714755, url, modified))
        Assert.Equal("https://example.invalid/bulk/PET.zip", url)
        ' Compared in UTC: 13:31:50 at -05:00 is 18:31:50 UTC. Converting both sides keeps the
        ' check independent of the machine's time zone.
        Assert.Equal(New DateTimeOffset(2024, 1, 10, 13, 31, 50, TimeSpan.FromHours(-5)).UtcDateTime, modified.ToUniversalTime)
        ' Category 5 has no dataset in the manifest, so the call returns False.
        Assert.False(Parser("manifest.json").ReadManifest(5, url, modified))
    End Sub

End Class
