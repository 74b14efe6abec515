' Calls a remote SOAP web service and maps its XML requests and responses onto .NET types. Service
' inherits SoapHttpClientProtocol, which does the HTTP and XML work. Each synchronous method
' passes its arguments to Invoke in order and unpacks the returned object array by position. Each
' async method calls InvokeAsync with a callback that it builds once and then reuses; that
' callback raises a typed Completed event whose EventArgs read the same positional array. The data
' classes and enums describe the message shapes for XmlSerializer, and the shadowed Url and
' UseDefaultCredentials properties share one flag that decides whether default credentials follow
' the endpoint.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Magellan
    
    ''' <summary>
    ''' Client proxy for the service binding. The synchronous methods block until the response
    ''' arrives. The XxxAsync methods return at once and report back through the matching
    ''' XxxCompleted event. The instance holds the URL, the credentials setting and one cached
    ''' completion callback per operation, so its settings apply to every call made through it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://MagellanAPI/")>  _
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Built on the first TestAsync call and reused after that, so repeated async calls share
        ''' one delegate instance instead of allocating a new one each time; the other five
        ''' OperationCompleted fields follow the same rule for their operations.
        ''' </summary>
        Private TestOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SearchOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RefreshOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetBanksOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SetContextOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetContextOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the default-credentials choice counts as settled: either the caller set
        ''' UseDefaultCredentials, or the constructor found a non-local endpoint. While False, the
        ''' Url setter may switch default credentials off when the endpoint moves away from
        ''' localhost.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The endpoint comes from the application settings. The assignment runs through the
        ''' shadowed Url setter below, and that setter's first test is on the base URL and needs a
        ''' False flag, which is still the field's default at this point.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = Global.DalteVik.My.MySettings.Default.DalteVik_Magellan_Service
            ' Example: a settings URL with host localhost and port 8080 counts as local, so
            ' default credentials are switched on. They are marked as not explicitly chosen, which
            ' lets a later move to a remote URL turn them off again.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local endpoint leaves the base credentials setting untouched and marks it
                ' as settled, so later Url changes never switch default credentials off behind the
                ' caller's back.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows, not Overrides: this logic runs only when the property is reached through a
        ''' reference typed as Service. Code that holds the object as SoapHttpClientProtocol sets
        ''' the base URL directly and skips the credentials check.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three must hold. The current endpoint is local, the flag is still False, and
                ' the new endpoint is not local. Example: the constructor set a localhost URL on
                ' port 8080, then the caller assigns a remote host; default credentials are turned
                ' off so they are not sent to that host. Going from remote to local, or from local
                ' to local, changes nothing.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes through MyBase rather than the shadowed property, so the flag stays
                    ' False and the constructor's choice still counts as not explicit.
                    MyBase.UseDefaultCredentials = false
                End If
                ' Stored only after the check, because the check has to read the old endpoint from
                ' MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any value set through this property, True or False, marks the choice as explicit. From
        ''' then on the Url setter leaves credentials alone whatever endpoint is assigned.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised only from the completion callbacks of the XxxAsync methods; the synchronous
        ''' methods never raise these events.
        ''' </summary>
        Public Event TestCompleted As TestCompletedEventHandler
        
        Public Event SearchCompleted As SearchCompletedEventHandler
        
        Public Event RefreshCompleted As RefreshCompletedEventHandler
        
        Public Event GetBanksCompleted As GetBanksCompletedEventHandler
        
        Public Event SetContextCompleted As SetContextCompletedEventHandler
        
        Public Event GetContextCompleted As GetContextCompletedEventHandler
        
        ''' <summary>
        ''' The attribute binds this method to the Test SOAP action as a wrapped, literal document
        ''' message. Invoke returns the response parts in the order the service declares them. Here
        ''' index 0 is the method's return value and index 1 fills the ByRef ErrorInformation, so a
        ''' server-side error arrives as data while the call itself still returns normally.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://MagellanAPI/Test", RequestNamespace:="http://MagellanAPI/", ResponseNamespace:="http://MagellanAPI/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Test(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByRef ErrorInformation As ExceptionInformation) As String
            ' New Object(-1) {} has an upper bound of -1, which makes it a zero-length array: the
            ' request carries no parameters.
            Dim results() As Object = Me.Invoke("Test", New Object(-1) {})
            ErrorInformation = CType(results(1),ExceptionInformation)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Same as the overload below with no user state, so the completion event reports UserState
        ''' as Nothing.
        ''' </summary>
        Public Overloads Sub TestAsync()
            Me.TestAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' userState goes to the base class with the call. It comes back in the event args and is
        ''' the key CancelAsync uses to find the call.
        ''' </summary>
        Public Overloads Sub TestAsync(ByVal userState As Object)
            If (Me.TestOperationCompleted Is Nothing) Then
                Me.TestOperationCompleted = AddressOf Me.OnTestOperationCompleted
            End If
            Me.InvokeAsync("Test", New Object(-1) {}, Me.TestOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when the async call finishes. TestCompletedEvent is the backing delegate field that
        ''' Visual Basic declares for the TestCompleted event; when nobody has subscribed it is
        ''' Nothing, and the result is dropped without building event args.
        ''' </summary>
        Private Sub OnTestOperationCompleted(ByVal arg As Object)
            If (Not (Me.TestCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The raw result array, the transport error, the cancel flag and the user state
                ' are wrapped into the typed args. Those args throw from their accessors if the
                ' call failed or was cancelled.
                RaiseEvent TestCompleted(Me, New TestCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Six inputs go out as request elements. The IsNullable ones are written as nil when
        ''' Nothing instead of being left out. Because bankList has an XmlElement attribute, each
        ''' entry becomes a separate bankList element with no wrapping element. Index 0 of the
        ''' response is the search result and index 1 is the error information.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://MagellanAPI/Search", RequestNamespace:="http://MagellanAPI/", ResponseNamespace:="http://MagellanAPI/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Search(ByVal User As String, ByVal password As String, ByVal ApplicationName As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal mnemonicMask As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal keyword As String, <System.Xml.Serialization.XmlElementAttribute("bankList", IsNullable:=true)> ByVal bankList() As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByRef ErrorInformation As ExceptionInformation) As IgiSearchResult
            ' Invoke maps array entries to request elements by position, so this order must match
            ' the parameter order of the attributed method signature.
            Dim results() As Object = Me.Invoke("Search", New Object() {User, password, ApplicationName, mnemonicMask, keyword, bankList})
            ErrorInformation = CType(results(1),ExceptionInformation)
            Return CType(results(0),IgiSearchResult)
        End Function
        
        Public Overloads Sub SearchAsync(ByVal User As String, ByVal password As String, ByVal ApplicationName As String, ByVal mnemonicMask As String, ByVal keyword As String, ByVal bankList() As String)
            Me.SearchAsync(User, password, ApplicationName, mnemonicMask, keyword, bankList, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same request layout as Search, but without the ByRef ErrorInformation. The error details
        ''' arrive at index 1 of the results in SearchCompletedEventArgs instead.
        ''' </summary>
        Public Overloads Sub SearchAsync(ByVal User As String, ByVal password As String, ByVal ApplicationName As String, ByVal mnemonicMask As String, ByVal keyword As String, ByVal bankList() As String, ByVal userState As Object)
            If (Me.SearchOperationCompleted Is Nothing) Then
                Me.SearchOperationCompleted = AddressOf Me.OnSearchOperationCompleted
            End If
            Me.InvokeAsync("Search", New Object() {User, password, ApplicationName, mnemonicMask, keyword, bankList}, Me.SearchOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises SearchCompleted only when a handler is attached, passing on the call's result
        ''' array, error, cancel flag and user state.
        ''' </summary>
        Private Sub OnSearchOperationCompleted(ByVal arg As Object)
            If (Not (Me.SearchCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SearchCompleted(Me, New SearchCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends the list of series to refresh, an optional flag and an optional date range.
        ''' DataType "date" writes dates without a time part, and a Nullable with no value is
        ''' written as nil. The return attribute makes each element of the returned array a repeated
        ''' RefreshResult element. Index 0 is that array and index 1 is the error information.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://MagellanAPI/Refresh", RequestNamespace:="http://MagellanAPI/", ResponseNamespace:="http://MagellanAPI/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Refresh(ByVal User As String, ByVal password As String, ByVal ApplicationName As String, <System.Xml.Serialization.XmlElementAttribute("seriesList")> ByVal seriesList() As IgiSeriesIdForRefresh, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal WithoutObservations As Nullable(Of Boolean), <System.Xml.Serialization.XmlElementAttribute(DataType:="date", IsNullable:=true)> ByVal startdate As Nullable(Of Date), <System.Xml.Serialization.XmlElementAttribute(DataType:="date", IsNullable:=true)> ByVal enddate As Nullable(Of Date), <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByRef ErrorInformation As ExceptionInformation) As <System.Xml.Serialization.XmlElementAttribute("RefreshResult")> IgiRefreshResult()
            ' Seven values in signature order, with the two dates last; swapping startdate and
            ' enddate here would silently send the range reversed.
            Dim results() As Object = Me.Invoke("Refresh", New Object() {User, password, ApplicationName, seriesList, WithoutObservations, startdate, enddate})
            ErrorInformation = CType(results(1),ExceptionInformation)
            Return CType(results(0),IgiRefreshResult())
        End Function
        
        Public Overloads Sub RefreshAsync(ByVal User As String, ByVal password As String, ByVal ApplicationName As String, ByVal seriesList() As IgiSeriesIdForRefresh, ByVal WithoutObservations As Nullable(Of Boolean), ByVal startdate As Nullable(Of Date), ByVal enddate As Nullable(Of Date))
            Me.RefreshAsync(User, password, ApplicationName, seriesList, WithoutObservations, startdate, enddate, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same seven-value request as Refresh, handed to InvokeAsync with the lazily built
        ''' callback; the result array reaches the caller through RefreshCompletedEventArgs.
        ''' </summary>
        Public Overloads Sub RefreshAsync(ByVal User As String, ByVal password As String, ByVal ApplicationName As String, ByVal seriesList() As IgiSeriesIdForRefresh, ByVal WithoutObservations As Nullable(Of Boolean), ByVal startdate As Nullable(Of Date), ByVal enddate As Nullable(Of Date), ByVal userState As Object)
            If (Me.RefreshOperationCompleted Is Nothing) Then
                Me.RefreshOperationCompleted = AddressOf Me.OnRefreshOperationCompleted
            End If
            Me.InvokeAsync("Refresh", New Object() {User, password, ApplicationName, seriesList, WithoutObservations, startdate, enddate}, Me.RefreshOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises RefreshCompleted only when a handler is attached; the typed args give the
        ''' IgiRefreshResult array at index 0 and the error information at index 1.
        ''' </summary>
        Private Sub OnRefreshOperationCompleted(ByVal arg As Object)
            If (Not (Me.RefreshCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RefreshCompleted(Me, New RefreshCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' SubscribedOnly is optional and goes out as nil when it has no value. The response is a
        ''' single IgiBank, and any further banks hang below it through its Children arrays, so
        ''' callers walk a tree rather than a flat list.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://MagellanAPI/GetBanks", RequestNamespace:="http://MagellanAPI/", ResponseNamespace:="http://MagellanAPI/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetBanks(ByVal User As String, ByVal password As String, ByVal ApplicationName As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal SubscribedOnly As Nullable(Of Boolean), <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByRef ErrorInformation As ExceptionInformation) As IgiBank
            Dim results() As Object = Me.Invoke("GetBanks", New Object() {User, password, ApplicationName, SubscribedOnly})
            ErrorInformation = CType(results(1),ExceptionInformation)
            Return CType(results(0),IgiBank)
        End Function
        
        Public Overloads Sub GetBanksAsync(ByVal User As String, ByVal password As String, ByVal ApplicationName As String, ByVal SubscribedOnly As Nullable(Of Boolean))
            Me.GetBanksAsync(User, password, ApplicationName, SubscribedOnly, Nothing)
        End Sub
        
        ''' <summary>
        ''' Builds the GetBanks completion callback on first use, then queues the four-value
        ''' request; the result arrives through GetBanksCompleted.
        ''' </summary>
        Public Overloads Sub GetBanksAsync(ByVal User As String, ByVal password As String, ByVal ApplicationName As String, ByVal SubscribedOnly As Nullable(Of Boolean), ByVal userState As Object)
            If (Me.GetBanksOperationCompleted Is Nothing) Then
                Me.GetBanksOperationCompleted = AddressOf Me.OnGetBanksOperationCompleted
            End If
            Me.InvokeAsync("GetBanks", New Object() {User, password, ApplicationName, SubscribedOnly}, Me.GetBanksOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetBanksCompleted only when a handler is attached, wrapping the result array so
        ''' that Result and ErrorInformation read indexes 0 and 1.
        ''' </summary>
        Private Sub OnGetBanksOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetBanksCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetBanksCompleted(Me, New GetBanksCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' SetContext has no out parameters. Its only response part is the error information,
        ''' returned under the element name ErrorInformation, so it sits at index 0 and is the
        ''' function's return value. The two settings are optional and go out as nil when they have
        ''' no value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://MagellanAPI/SetContext", RequestNamespace:="http://MagellanAPI/", ResponseNamespace:="http://MagellanAPI/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetContext(ByVal User As String, ByVal password As String, ByVal ApplicationName As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal SearchSeriesUpperbound As Nullable(Of Integer), <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal MnemonicPreference As Nullable(Of MnemonicPreference)) As <System.Xml.Serialization.XmlElementAttribute("ErrorInformation", IsNullable:=true)> ExceptionInformation
            ' The five values follow the signature order; the last two are Nullable and reach the
            ' serializer boxed, or as Nothing when they have no value.
            Dim results() As Object = Me.Invoke("SetContext", New Object() {User, password, ApplicationName, SearchSeriesUpperbound, MnemonicPreference})
            Return CType(results(0),ExceptionInformation)
        End Function
        
        Public Overloads Sub SetContextAsync(ByVal User As String, ByVal password As String, ByVal ApplicationName As String, ByVal SearchSeriesUpperbound As Nullable(Of Integer), ByVal MnemonicPreference As Nullable(Of MnemonicPreference))
            Me.SetContextAsync(User, password, ApplicationName, SearchSeriesUpperbound, MnemonicPreference, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues SetContext asynchronously; SetContextCompletedEventArgs.Result then holds the
        ''' error information, since that is the only response part.
        ''' </summary>
        Public Overloads Sub SetContextAsync(ByVal User As String, ByVal password As String, ByVal ApplicationName As String, ByVal SearchSeriesUpperbound As Nullable(Of Integer), ByVal MnemonicPreference As Nullable(Of MnemonicPreference), ByVal userState As Object)
            If (Me.SetContextOperationCompleted Is Nothing) Then
                Me.SetContextOperationCompleted = AddressOf Me.OnSetContextOperationCompleted
            End If
            Me.InvokeAsync("SetContext", New Object() {User, password, ApplicationName, SearchSeriesUpperbound, MnemonicPreference}, Me.SetContextOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises SetContextCompleted only when a handler is attached; there is no separate
        ''' ErrorInformation accessor because index 0 already is it.
        ''' </summary>
        Private Sub OnSetContextOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetContextCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SetContextCompleted(Me, New SetContextCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The response carries three parts: SearchSeriesUpperbound at index 0 as the return value,
        ''' MnemonicPreference at index 1 and ErrorInformation at index 2. Both of the first two may
        ''' be nil, which is why they are Nullable.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://MagellanAPI/GetContext", RequestNamespace:="http://MagellanAPI/", ResponseNamespace:="http://MagellanAPI/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetContext(ByVal User As String, ByVal password As String, ByVal ApplicationName As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByRef MnemonicPreference As Nullable(Of MnemonicPreference), <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByRef ErrorInformation As ExceptionInformation) As <System.Xml.Serialization.XmlElementAttribute("SearchSeriesUpperbound", IsNullable:=true)> Nullable(Of Integer)
            Dim results() As Object = Me.Invoke("GetContext", New Object() {User, password, ApplicationName})
            ' A nil element comes back as Nothing. Converting it explicitly gives a Nullable with
            ' no value, so HasValue is False instead of the cast failing. Example: with no
            ' preference stored, results(1) is Nothing and MnemonicPreference.HasValue ends up
            ' False.
            If (results(1) Is Nothing) Then
                MnemonicPreference = CType(Nothing,Nullable(Of MnemonicPreference))
            Else
                MnemonicPreference = CType(results(1),Nullable(Of MnemonicPreference))
            End If
            ' ExceptionInformation is a reference type, so a Nothing entry simply yields Nothing
            ' and needs no branch.
            ErrorInformation = CType(results(2),ExceptionInformation)
            ' Same handling as index 1. A nil upper bound returns an empty Nullable(Of Integer)
            ' rather than 0, so callers can tell "not set" apart from zero.
            If (results(0) Is Nothing) Then
                Return CType(Nothing,Nullable(Of Integer))
            Else
                Return CType(results(0),Nullable(Of Integer))
            End If
        End Function
        
        Public Overloads Sub GetContextAsync(ByVal User As String, ByVal password As String, ByVal ApplicationName As String)
            Me.GetContextAsync(User, password, ApplicationName, Nothing)
        End Sub
        
        ''' <summary>
        ''' The request carries only the three identifying values; the three response parts come
        ''' back through GetContextCompletedEventArgs in the same positions as the synchronous call.
        ''' </summary>
        Public Overloads Sub GetContextAsync(ByVal User As String, ByVal password As String, ByVal ApplicationName As String, ByVal userState As Object)
            If (Me.GetContextOperationCompleted Is Nothing) Then
                Me.GetContextOperationCompleted = AddressOf Me.OnGetContextOperationCompleted
            End If
            Me.InvokeAsync("GetContext", New Object() {User, password, ApplicationName}, Me.GetContextOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetContextCompleted only when a handler is attached; its args expose indexes 0, 1
        ''' and 2 as Result, MnemonicPreference and ErrorInformation.
        ''' </summary>
        Private Sub OnGetContextOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetContextCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetContextCompleted(Me, New GetContextCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending async call that was started with this same userState object. Such a
        ''' call then completes with Cancelled set, and reading its Result throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Error details the service returns as a normal response part rather than as a SOAP fault. A
    ''' filled-in instance does not raise an exception, so callers must check it themselves.
    ''' Transport failures and SOAP faults still surface as exceptions, or as Error in the async
    ''' event args.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1087.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://MagellanAPI/")>  _
    Public Class ExceptionInformation
        
        ''' <summary>
        ''' A plain Date, not Nullable: if the element is missing, TimeStamp keeps the default Date
        ''' value rather than signalling that it is absent.
        ''' </summary>
        Private timeStampField As Date
        
        Private messageField As String
        
        Private stackTraceField As String
        
        Public Property TimeStamp() As Date
            Get
                Return Me.timeStampField
            End Get
            Set
                Me.timeStampField = value
            End Set
        End Property
        
        Public Property Message() As String
            Get
                Return Me.messageField
            End Get
            Set
                Me.messageField = value
            End Set
        End Property
        
        Public Property StackTrace() As String
            Get
                Return Me.stackTraceField
            End Get
            Set
                Me.stackTraceField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One node of a bank tree. Each node may hold child IgiBank nodes through Children, so
    ''' GetBanks can describe the whole hierarchy with a single root object. Order is an integer
    ''' from the service and is kept as received; nothing here sorts by it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1087.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://MagellanAPI/")>  _
    Public Class IgiBank
        
        Private bankIdField As String
        
        Private nameField As String
        
        Private orderField As Integer
        
        Private descriptionField As String
        
        Private shortDescriptionField As String
        
        ''' <summary>
        ''' Serialized as a Children element wrapping the child IgiBank items. It can be Nothing for
        ''' a node without children, so recursive walks must check it before iterating.
        ''' </summary>
        Private childrenField() As IgiBank
        
        Public Property BankId() As String
            Get
                Return Me.bankIdField
            End Get
            Set
                Me.bankIdField = value
            End Set
        End Property
        
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        Public Property Order() As Integer
            Get
                Return Me.orderField
            End Get
            Set
                Me.orderField = value
            End Set
        End Property
        
        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property
        
        Public Property ShortDescription() As String
            Get
                Return Me.shortDescriptionField
            End Get
            Set
                Me.shortDescriptionField = value
            End Set
        End Property
        
        Public Property Children() As IgiBank()
            Get
                Return Me.childrenField
            End Get
            Set
                Me.childrenField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' A run of numeric observations and the date tied to it. The serializer fills Vector and Start
    ''' from the response and nothing here computes with them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1087.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://MagellanAPI/")>  _
    Public Class IgiObservations
        
        ''' <summary>
        ''' With the XmlElement attribute on Vector, each value is its own repeated Vector element
        ''' rather than one wrapped list, so the array is built from however many such elements
        ''' arrive.
        ''' </summary>
        Private vectorField() As Double
        
        Private startField As Date
        
        <System.Xml.Serialization.XmlElementAttribute("Vector")>  _
        Public Property Vector() As Double()
            Get
                Return Me.vectorField
            End Get
            Set
                Me.vectorField = value
            End Set
        End Property
        
        ''' <summary>
        ''' DataType "date" reads and writes only the calendar date; any time part of a Date
        ''' assigned here is not sent.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
        Public Property Start() As Date
            Get
                Return Me.startField
            End Get
            Set
                Me.startField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One entry of the Refresh response. It pairs a series header and its observations with a
    ''' per-series Status, so one Refresh call can succeed for some series and report NotExists or
    ''' Unsubscribed for others.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1087.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://MagellanAPI/")>  _
    Public Class IgiRefreshResult
        
        Private seriesField As IgiSeriesHeader
        
        Private observationsField As IgiObservations
        
        Private statusField As SeriesStatus
        
        ''' <summary>
        ''' Nullable, and written as nil when it has no value, so callers can tell a missing sync
        ''' time apart from a real one.
        ''' </summary>
        Private syncTimeField As Nullable(Of Date)
        
        Public Property Series() As IgiSeriesHeader
            Get
                Return Me.seriesField
            End Get
            Set
                Me.seriesField = value
            End Set
        End Property
        
        Public Property Observations() As IgiObservations
            Get
                Return Me.observationsField
            End Get
            Set
                Me.observationsField = value
            End Set
        End Property
        
        Public Property Status() As SeriesStatus
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property SyncTime() As Nullable(Of Date)
            Get
                Return Me.syncTimeField
            End Get
            Set
                Me.syncTimeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Identity plus descriptive attributes of one series; both Search results and Refresh results
    ''' use it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1087.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://MagellanAPI/")>  _
    Public Class IgiSeriesHeader
        
        Private seriesIdField As IgiSeriesId
        
        Private attributesField As IgiAttributes
        
        Public Property SeriesId() As IgiSeriesId
            Get
                Return Me.seriesIdField
            End Get
            Set
                Me.seriesIdField = value
            End Set
        End Property
        
        Public Property Attributes() As IgiAttributes
            Get
                Return Me.attributesField
            End Get
            Set
                Me.attributesField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' XmlInclude registers the derived IgiSeriesIdForRefresh with the serializer. A property
    ''' declared as IgiSeriesId can then hold the derived type and is written with an xsi:type
    ''' marker instead of failing serialization. Without it, reading or writing such a value throws.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1087.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://MagellanAPI/"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(IgiSeriesIdForRefresh))>  _
    Public Class IgiSeriesId
        
        Private mnemonicField As String
        
        Private versionField As String
        
        Private seriesTypeField As String
        
        Public Property Mnemonic() As String
            Get
                Return Me.mnemonicField
            End Get
            Set
                Me.mnemonicField = value
            End Set
        End Property
        
        Public Property Version() As String
            Get
                Return Me.versionField
            End Get
            Set
                Me.versionField = value
            End Set
        End Property
        
        Public Property SeriesType() As String
            Get
                Return Me.seriesTypeField
            End Get
            Set
                Me.seriesTypeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Series key used in the Refresh request. It adds Bank and SyncTime to the inherited Mnemonic,
    ''' Version and SeriesType, and the serializer writes the base-class elements before these.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1087.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://MagellanAPI/")>  _
    Public Class IgiSeriesIdForRefresh
        Inherits IgiSeriesId
        
        Private bankField As String
        
        Private syncTimeField As Nullable(Of Date)
        
        Public Property Bank() As String
            Get
                Return Me.bankField
            End Get
            Set
                Me.bankField = value
            End Set
        End Property
        
        ''' <summary>
        ''' IsNullable makes an empty value go out as a nil element rather than being left out of
        ''' the request.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property SyncTime() As Nullable(Of Date)
            Get
                Return Me.syncTimeField
            End Get
            Set
                Me.syncTimeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Descriptive metadata of a series, filled only by deserializing responses. StartDate and
    ''' EndDate carry DataType "date" and so are date-only, while LastUpdate is a full date and
    ''' time. All three are non-nullable, so a missing element leaves the default Date value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1087.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://MagellanAPI/")>  _
    Public Class IgiAttributes
        
        Private frequencyField As String
        
        ''' <summary>
        ''' The XmlElement attribute makes each bank a repeated BankList element with no wrapper;
        ''' the array is Nothing if none arrive. SourceList below works the same way.
        ''' </summary>
        Private bankListField() As String
        
        Private startDateField As Date
        
        Private endDateField As Date
        
        Private lastUpdateField As Date
        
        Private sourceListField() As String
        
        Private unitField As String
        
        Private scaleField As String
        
        ''' <summary>
        ''' Conversion and Distribution are plain Integers as sent by the service; nothing in the
        ''' shown code interprets their values.
        ''' </summary>
        Private conversionField As Integer
        
        Private distributionField As Integer
        
        Private shortLabelField As String
        
        Private longLabelField As String
        
        Private explorerLabelField As String
        
        Public Property Frequency() As String
            Get
                Return Me.frequencyField
            End Get
            Set
                Me.frequencyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("BankList")>  _
        Public Property BankList() As String()
            Get
                Return Me.bankListField
            End Get
            Set
                Me.bankListField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
        Public Property StartDate() As Date
            Get
                Return Me.startDateField
            End Get
            Set
                Me.startDateField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
        Public Property EndDate() As Date
            Get
                Return Me.endDateField
            End Get
            Set
                Me.endDateField = value
            End Set
        End Property
        
        Public Property LastUpdate() As Date
            Get
                Return Me.lastUpdateField
            End Get
            Set
                Me.lastUpdateField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("SourceList")>  _
        Public Property SourceList() As String()
            Get
                Return Me.sourceListField
            End Get
            Set
                Me.sourceListField = value
            End Set
        End Property
        
        Public Property Unit() As String
            Get
                Return Me.unitField
            End Get
            Set
                Me.unitField = value
            End Set
        End Property
        
        Public Property Scale() As String
            Get
                Return Me.scaleField
            End Get
            Set
                Me.scaleField = value
            End Set
        End Property
        
        Public Property Conversion() As Integer
            Get
                Return Me.conversionField
            End Get
            Set
                Me.conversionField = value
            End Set
        End Property
        
        Public Property Distribution() As Integer
            Get
                Return Me.distributionField
            End Get
            Set
                Me.distributionField = value
            End Set
        End Property
        
        Public Property ShortLabel() As String
            Get
                Return Me.shortLabelField
            End Get
            Set
                Me.shortLabelField = value
            End Set
        End Property
        
        Public Property LongLabel() As String
            Get
                Return Me.longLabelField
            End Get
            Set
                Me.longLabelField = value
            End Set
        End Property
        
        Public Property ExplorerLabel() As String
            Get
                Return Me.explorerLabelField
            End Get
            Set
                Me.explorerLabelField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Response of Search. Status says whether the search ran or why it was refused. Comment is
    ''' free text from the service. TotalSeriesFound is a separate count from the server and is not
    ''' computed from the length of Series.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1087.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://MagellanAPI/")>  _
    Public Class IgiSearchResult
        
        Private statusField As SearchResultStatus
        
        Private commentField As String
        
        Private totalSeriesFoundField As Integer
        
        ''' <summary>
        ''' Filled from repeated Series elements with no wrapper, per the attribute on the property.
        ''' It can be Nothing, for example when Status is not Success, so check it before reading
        ''' its length.
        ''' </summary>
        Private seriesField() As IgiSeriesHeader
        
        Public Property Status() As SearchResultStatus
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
            End Set
        End Property
        
        Public Property Comment() As String
            Get
                Return Me.commentField
            End Get
            Set
                Me.commentField = value
            End Set
        End Property
        
        Public Property TotalSeriesFound() As Integer
            Get
                Return Me.totalSeriesFoundField
            End Get
            Set
                Me.totalSeriesFoundField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("Series")>  _
        Public Property Series() As IgiSeriesHeader()
            Get
                Return Me.seriesField
            End Get
            Set
                Me.seriesField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Event data for TestCompleted. It keeps the raw result array from the async call and exposes
    ''' typed views of it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TestCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same positional layout as the array from the synchronous Test call: 0 is the returned
        ''' string, 1 is the error information.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' RaiseExceptionIfNecessary throws InvalidOperationException if the call was cancelled, or
        ''' TargetInvocationException wrapping Error if it failed. The array is only read after a
        ''' successful call.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        Public ReadOnly Property ErrorInformation() As ExceptionInformation
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),ExceptionInformation)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The serializer maps these members to and from the XML by their exact names. Renaming or
    ''' respelling a member breaks reading any response that uses the old text.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1087.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://MagellanAPI/")>  _
    Public Enum SearchResultStatus
        
        Success
        
        InvalidSearch
        
        ExpressionTooComplex
        
        ResultExeedsCountLimit
        
        ResultExeedsServerLimit
        
        ResultExeedsUserLimit
    End Enum
    
    ''' <summary>
    ''' Per-series outcome inside an IgiRefreshResult. The same name matching applies: a value the
    ''' service sends that is not listed here makes deserialization throw.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1087.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://MagellanAPI/")>  _
    Public Enum SeriesStatus
        
        Ok
        
        UpToDate
        
        NotExists
        
        InvalidMnemonic
        
        InvalidSeriesType
        
        InvalidBank
        
        Ambiguous
        
        Unsubscribed
    End Enum
    
    ''' <summary>
    ''' Optional setting carried by SetContext and returned by GetContext; the member names must
    ''' match the service's strings exactly.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1087.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://MagellanAPI/")>  _
    Public Enum MnemonicPreference
        
        DRI
        
        WEFA
    End Enum
    
    ''' <summary>
    ''' Handler signature for TestCompleted; sender is the Service instance that started the call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0")>  _
    Public Delegate Sub TestCompletedEventHandler(ByVal sender As Object, ByVal e As TestCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0")>  _
    Public Delegate Sub SearchCompletedEventHandler(ByVal sender As Object, ByVal e As SearchCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for SearchCompleted. Result is index 0, the IgiSearchResult, and ErrorInformation
    ''' is index 1, mirroring the synchronous Search call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SearchCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Throws first if the call failed or was cancelled, so handlers should check Error and
        ''' Cancelled before reading it.
        ''' </summary>
        Public ReadOnly Property Result() As IgiSearchResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),IgiSearchResult)
            End Get
        End Property
        
        Public ReadOnly Property ErrorInformation() As ExceptionInformation
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),ExceptionInformation)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0")>  _
    Public Delegate Sub RefreshCompletedEventHandler(ByVal sender As Object, ByVal e As RefreshCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for RefreshCompleted. Result gives the per-series IgiRefreshResult array and
    ''' ErrorInformation gives the error details, both read only after RaiseExceptionIfNecessary
    ''' passes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RefreshCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As IgiRefreshResult()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),IgiRefreshResult())
            End Get
        End Property
        
        Public ReadOnly Property ErrorInformation() As ExceptionInformation
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),ExceptionInformation)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0")>  _
    Public Delegate Sub GetBanksCompletedEventHandler(ByVal sender As Object, ByVal e As GetBanksCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for GetBanksCompleted. Result is the root IgiBank of the returned tree and
    ''' ErrorInformation is index 1.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetBanksCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As IgiBank
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),IgiBank)
            End Get
        End Property
        
        Public ReadOnly Property ErrorInformation() As ExceptionInformation
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),ExceptionInformation)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0")>  _
    Public Delegate Sub SetContextCompletedEventHandler(ByVal sender As Object, ByVal e As SetContextCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for SetContextCompleted. Because SetContext's only response part is the error
    ''' information, Result itself is that ExceptionInformation and there is no second accessor.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SetContextCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ExceptionInformation
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ExceptionInformation)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0")>  _
    Public Delegate Sub GetContextCompletedEventHandler(ByVal sender As Object, ByVal e As GetContextCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for GetContextCompleted, with three response parts: 0 is the series upper bound,
    ''' 1 is the mnemonic preference, 2 is the error information.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetContextCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' A nil element arrives as Nothing, and casting Nothing to Nullable(Of Integer) yields an
        ''' empty value rather than 0, matching what the synchronous GetContext returns.
        ''' </summary>
        Public ReadOnly Property Result() As System.Nullable(Of Integer)
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Nullable(Of Integer))
            End Get
        End Property
        
        Public ReadOnly Property MnemonicPreference() As System.Nullable(Of MnemonicPreference)
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),System.Nullable(Of MnemonicPreference))
            End Get
        End Property
        
        ''' <summary>
        ''' Index 2, not 1 as in the other event args, because GetContext returns two values ahead
        ''' of the error information.
        ''' </summary>
        Public ReadOnly Property ErrorInformation() As ExceptionInformation
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(2),ExceptionInformation)
            End Get
        End Property
    End Class
End Namespace
