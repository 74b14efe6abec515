''' <summary>
''' What is cached for one category. The location starts negative: known only from a parent's
''' child list until the category object itself is read.
''' </summary>
Public Class EiaCategoryInfo
    Public location As Long = -1
    Public parent As Integer
    Public description As String
    Public notes As String
End Class
