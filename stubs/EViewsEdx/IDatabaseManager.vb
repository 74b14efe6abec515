' Stand-in for the host's interop library EViewsEdx (the host, EViews, is not rebuilt): the
' manager interface through which the host opens a back end's databases and its preferences.

Public Interface IDatabaseManager
    Function OpenDb(ByVal databaseId As String, ByVal oc_mode As OpenCreateMode, ByVal rw_mode As ReadWriteMode, ByVal server As String, ByVal username As String, ByVal password As String) As IDatabase
    Sub ShowPreferences()
End Interface
