' Plays the host's part for the Magellan back end: creates the DatabaseManager, opens a database
' and runs one command, printing what the back end gives back.
'   MagellanHost.exe [-proxy HOST:PORT[:USER[:PASSWORD]]] SERVER DATABASE USER PASSWORD COMMAND
' Commands: search EXPR | attrs ID | read ID | reads ID ... | prefs [COMMAND]
Imports System.Runtime.InteropServices

Module Program

    Function Main(args As String()) As Integer
        Dim manager As New DalteVik.DatabaseManager
        Dim a As New List(Of String)(args)
        If a(0) = "-proxy" Then
            ' The host hands its own proxy settings over, for HTTP and HTTPS alike.
            Dim proxy As String() = a(1).Split(":"c)
            manager.proxyServer = proxy(0)
            manager.proxyServerSSL = proxy(0)
            manager.proxyPort = CInt(proxy(1))
            manager.proxyPortSSL = manager.proxyPort
            If proxy.Length > 2 Then manager.proxyUser = proxy(2)
            If proxy.Length > 3 Then manager.proxyPassword = proxy(3)
            a.RemoveRange(0, 2)
        End If

        Try
            Dim db As EViewsEdx.IDatabase = manager.OpenDb(a(1), EViewsEdx.OpenCreateMode.Open, EViewsEdx.ReadWriteMode.ReadOnly, a(0), a(2), a(3))
            Dim attributeList As String = "description"
            db.ListObjectAttributes(attributeList, ",", False)
            Console.WriteLine("database: " & CStr(db.GetAttributes()) & "; object attributes: " & attributeList)

            If a(4) = "prefs" Then
                ' The preferences dialog; a command after it runs with the values it set.
                manager.ShowPreferences()
                Console.WriteLine("timeout: " & manager.timeout & " s; series per read: " & manager.seriesPerRead)
                a.RemoveAt(4)
            End If

            Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
            Select Case If(a.Count > 4, a(4), "")
                Case "search"
                    db.SearchByAttributes(a(5), Nothing)
                    Dim id As String = Nothing
                    Do
                        Try
                            If Not db.SearchNext(id, attr) Then Exit Do
                            PrintObject(id, attr, Nothing)
                        Catch ex As COMException When ex.ErrorCode = -2147219466
                            ' No search result yet: the host waits and asks again. Once it has
                            ' shown forms, the result comes through their message loop.
                            If TypeOf Threading.SynchronizationContext.Current Is Windows.Forms.WindowsFormsSynchronizationContext Then Windows.Forms.Application.DoEvents()
                            Threading.Thread.Sleep(50)
                        End Try
                    Loop
                Case "attrs"
                    db.ReadObjectAttributes(a(5), Nothing, attr)
                    PrintObject(a(5), attr, Nothing)
                Case "read"
                    db.ReadObject(a(5), Nothing, attr, vals, ids)
                    PrintObject(a(5), attr, vals)
                Case "reads"
                    ' At most the manager's series per read go in one request; 0 puts all in one.
                    Dim objectIds As List(Of String) = a.GetRange(5, a.Count - 5)
                    Dim batch As Integer = If(manager.seriesPerRead > 0, manager.seriesPerRead, objectIds.Count)
                    For first As Integer = 0 To objectIds.Count - 1 Step batch
                        Dim some As String() = objectIds.GetRange(first, Math.Min(batch, objectIds.Count - first)).ToArray
                        db.ReadObjects(some, Nothing, attr, vals, ids)
                        Console.WriteLine("request of " & some.Length)
                        For i As Integer = 0 To some.Length - 1
                            PrintObject(some(i), attr(i), vals(i))
                        Next
                    Next
            End Select
            Return 0
        Catch ex As COMException
            Console.WriteLine("error " & ex.ErrorCode & ": " & ex.Message)
            Return 1
        End Try
    End Function

    Sub PrintObject(id As String, attr As Object, vals As Object)
        Console.WriteLine(id)
        If TypeOf attr Is ErrorWrapper Then
            Console.WriteLine("  error " & CType(attr, ErrorWrapper).ErrorCode)
            Return
        End If
        For row As Integer = 0 To attr.GetUpperBound(0)
            If attr(row, 0) IsNot Nothing Then Console.WriteLine("  " & attr(row, 0) & " = " & CStr(attr(row, 1)))
        Next
        If vals IsNot Nothing Then Console.WriteLine("  values: " & String.Join(" ", CType(vals, Double())))
    End Sub

End Module
