''' <summary>
''' What a scan caches for one series: where its object starts in the bulk file, its parent
''' category and header fields.
''' </summary>
Public Class EiaSeriesInfo
    Public location As Long
    ''' <summary>-1 until a category lists the series, so it is no child of the root 0.</summary>
    Public parent As Integer = -1
    Public description As String
    Public freq As String
    Public startText As String
    Public endText As String
    Public lastUpdate As Date
End Class
