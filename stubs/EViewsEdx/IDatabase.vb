' Stand-in for the host's interop library EViewsEdx (the host, EViews, is not rebuilt): the
' database interface a back end implements, as Database implements it, and its enums.

Public Enum OpenCreateMode
    Open
    Create
End Enum

Public Enum ReadWriteMode
    [ReadOnly]
    ReadWrite
End Enum

Public Enum WriteType
    Overwrite
    Merge
End Enum

Public Interface IDatabase
    Sub Close()
    Function GetAttributes() As Object
    Sub SetAttributes(ByVal attr As Object)
    Sub SearchByAttributes(ByVal searchExpr As String, ByVal attrNames As String)
    Function SearchByBrowser(ByVal browserArgs As Object, ByRef attrNames As String) As Object
    Function SearchNext(ByRef objectId As String, ByRef attr As Object) As Boolean
    Sub SearchAbort()
    Sub ReadObjectAttributes(ByVal objectId As String, ByVal destFreqInfo As String, ByRef attr As Object)
    Sub ReadObject(ByVal objectId As String, ByVal destFreqInfo As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object)
    Sub ReadObjects(ByVal objectIds As Object, ByVal destFreqInfo As Object, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object)
    Sub WriteObject(ByRef objectId As String, ByVal attr As Object, ByVal vals As Object, ByVal ids As Object, ByVal overwriteMode As WriteType)
    Sub WriteObjects(ByRef errors As Object, ByRef objectIds As Object, ByVal attr As Object, ByVal vals As Object, ByVal ids As Object, ByVal overwriteMode As WriteType)
    Sub DeleteObject(ByVal objectId As String)
    Sub CopyObject(ByVal srcObjectId As String, ByRef destObjectId As String, Optional ByVal Overwrite As Boolean = False)
    Sub RenameObject(ByVal srcObjectId As String, ByVal destObjectId As String)
    Sub ListObjectAttributes(ByRef attributeList As String, ByVal delim As String, ByRef scanForAttributes As Boolean)
    Sub BeginWrite(ByVal label As String)
    Sub EndWrite(ByVal reserved As Integer)
    Function GetCommandIds() As Object
    Function DoCommand(ByVal commandId As String, ByVal args As Object) As Object
End Interface
