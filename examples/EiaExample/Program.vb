' Plays EiaParser's caller: hands a JsonReader over a file to EiaParser and prints what it gives back.
'   EiaExample.exe bulk FILE [SERIES_ID ...]   scan a bulk file, list its series (all or the ones
'                                              named, which are then read) and its categories
'   EiaExample.exe web FILE                    read a web reply: series, category or error
'   EiaExample.exe manifest FILE CATEGORY_ID   find the dataset of a category in a manifest
Imports EdxEia
Imports EViewsEdx

Module Program

    ''' <summary>
    ''' Module-level so that the recursive PrintCategory can reach the parser Main built.
    ''' </summary>
    Dim parser As EiaParser

    Function Main(args As String()) As Integer
        ' args(1) is the file in every mode. The whole file is read into one string.
        parser = New EiaParser(New JsonReader(IO.File.ReadAllText(args(1))))
        Dim attr As Object = Nothing, vals As Object = Nothing, dates As Object = Nothing
        Select Case args(0)
            Case "bulk"
                Dim duplicateSeries, duplicateCategories, seriesCount, categoryCount As Integer
                ' False from the scan ends the run with exit code 1.
                If Not parser.ScanBulkFile(True, duplicateSeries, duplicateCategories) Then
                    Console.WriteLine("not a bulk file")
                    Return 1
                End If
                parser.GetCachedObjectCounts(seriesCount, categoryCount)
                Console.WriteLine("series: " & seriesCount & " (" & duplicateSeries & " duplicate), categories: " & categoryCount)

                Dim ids As String() = args.Skip(2).ToArray
                ' With no ids, every cached series is listed. With ids, each named id is listed,
                ' and one not in the file comes back with Nothing as its value.
                Dim series As IDictionaryEnumerator = If(ids.Length = 0, parser.GetCachedSeriesEnumerator, parser.GetSelectedSeriesEnumerator(ids))
                Do While series.MoveNext
                    Dim info As EiaSeriesInfo = series.Value
                    If info Is Nothing Then
                        Console.WriteLine("series " & series.Key & ": not in the file")
                    Else
                        Console.WriteLine("series " & series.Key & ": " & info.description & " (" & info.freq & ", " & info.startText & " to " & info.endText & ")")
                    End If
                Loop
                For Each id As String In ids
                    ' Attributes are read first. Nothing is passed for the second read's attribute
                    ' output, which would duplicate them. AndAlso skips the values when the
                    ' attributes fail, so unknown ids print only the "not in the file" line above.
                    If parser.ReadSeriesAttributesInBulkFile(id, attr) AndAlso parser.ReadSeriesInBulkFile(id, Nothing, vals, dates) Then
                        PrintSeries(id, attr, vals, dates)
                    End If
                Next
                ' Walks the category tree from the root downwards.
                PrintCategory(parser.GetRootCategory, "")

            Case "web"
                If Not parser.ReadWebReply() Then
                    Console.WriteLine("not a web reply")
                    Return 1
                End If
                Console.WriteLine("reply: " & parser.lastObjectType)
                Select Case parser.lastObjectType
                    Case "series"
                        ' A series reply carries no id for the caller, so the series prints with
                        ' an empty id.
                        parser.FetchSeriesFromCache(attr, vals, dates)
                        PrintSeries("", attr, vals, dates)
                    Case "category"
                        PrintCategory(parser.lastCategoryId, "")
                    Case "error"
                        Console.WriteLine("error: " & parser.lastErrorMessage)
                End Select

            Case "manifest"
                Dim url As String = Nothing, modified As Date
                ' CInt throws if the category id given is not a number.
                If Not parser.ReadManifest(CInt(args(2)), url, modified) Then
                    Console.WriteLine("no dataset for category " & args(2))
                    Return 1
                End If
                Console.WriteLine("dataset: " & url & ", modified " & modified.ToString("s"))
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Each attribute row is a name and a value. dates(i) is the date for vals(i).
    ''' </summary>
    Sub PrintSeries(id As String, attr As Object, vals As Object, dates As Object)
        Console.WriteLine("series " & id)
        For row As Integer = 0 To attr.GetUpperBound(0)
            Console.WriteLine("  " & attr(row, 0) & " = " & CStr(attr(row, 1)))
        Next
        For i As Integer = 0 To vals.Length - 1
            Console.WriteLine("  " & dates(i) & " " & CStr(vals(i)))
        Next
    End Sub

    ''' <summary>
    ''' Prints a category and its series, then recurses into each child with a deeper indent. An id
    ''' that GetCategoryInfo rejects prints nothing. A category whose state is not 1 is marked
    ''' "listed only".
    ''' </summary>
    Sub PrintCategory(id As Integer, indent As String)
        Dim parent As Integer, description As String = Nothing, path As String = Nothing
        Dim childIds As Integer() = Nothing, childDescriptions As String() = Nothing
        Dim seriesNames As String() = Nothing, seriesDescriptions As String() = Nothing
        If Not parser.GetCategoryInfo(id, parent, description, path, childIds, childDescriptions, seriesNames, seriesDescriptions) Then Return
        Console.WriteLine(indent & "category " & id & " (parent " & parent & If(parser.GetCategoryState(id) = 1, "", ", listed only") & "): " & path)
        For i As Integer = 0 To seriesNames.Length - 1
            Console.WriteLine(indent & "  series " & seriesNames(i) & ": " & seriesDescriptions(i))
        Next
        For Each child As Integer In childIds
            PrintCategory(child, indent & "  ")
        Next
    End Sub

End Module
