' Stand-in for the vendor's Magellan series service, which can't be had here: a small SOAP server
' on localhost that answers GetContext, SetContext, Search and Refresh from data.xml, wire-compatible
' with the client in DalteVik's Magellan/Reference.vb (document/literal, wrapped).
Imports System.Net
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Serialization
Imports DalteVik.Magellan

Public Class MagellanStub

    Const Ns As String = "http://MagellanAPI/"
    Const SoapNs As String = "http://schemas.xmlsoap.org/soap/envelope/"

    Private ReadOnly data As MagellanData
    Private ReadOnly listener As New HttpListener

    Public Sub New(dataFile As String)
        Using reader As New IO.StreamReader(dataFile)
            data = CType(New XmlSerializer(GetType(MagellanData)).Deserialize(reader), MagellanData)
        End Using
    End Sub

    ''' <summary>Answers requests on http://localhost:port/ from a background thread.</summary>
    Public Sub Start(port As Integer)
        listener.Prefixes.Add("http://localhost:" & port & "/")
        listener.Start()
        Dim serving As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        serving.Start()
    End Sub

    Private Sub Serve()
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Answer(context)
            Catch ex As Exception
                Console.Error.WriteLine(ex)
            End Try
            context.Response.Close()
        Loop
    End Sub

    Private Sub Answer(context As HttpListenerContext)
        Dim reader As XmlReader = XmlReader.Create(context.Request.InputStream)
        reader.ReadToFollowing("Body", SoapNs)
        reader.Read()
        reader.MoveToContent()
        Dim method As MethodInfo = GetType(Service).GetMethod(reader.LocalName)
        Dim args As Object() = CType(Serializer(method, False).Deserialize(reader), Object())

        Dim results As Object() = Nothing
        Dim user As StoredUser = data.Users.Find(Function(u) u.Name = CStr(args(0)) AndAlso u.Password = CStr(args(1)))
        If user IsNot Nothing Then
            Select Case method.Name
                Case "GetContext"
                    results = {user.SearchSeriesUpperbound, user.MnemonicPreference, Nothing}
                Case "SetContext"
                    If args(3) IsNot Nothing Then user.SearchSeriesUpperbound = CInt(args(3))
                    If args(4) IsNot Nothing Then user.MnemonicPreference = CType(args(4), MnemonicPreference)
                    results = {Nothing}
                Case "Search"
                    results = Search(user, CStr(args(3)), CStr(args(4)), CType(args(5), String()))
                Case "Refresh"
                    results = Refresh(user, CType(args(3), IgiSeriesIdForRefresh()), CType(args(4), Boolean?).GetValueOrDefault)
            End Select
        End If

        context.Response.ContentType = "text/xml; charset=utf-8"
        If results Is Nothing Then context.Response.StatusCode = 500
        Using writer As XmlWriter = XmlWriter.Create(context.Response.OutputStream)
            writer.WriteStartElement("soap", "Envelope", SoapNs)
            writer.WriteStartElement("soap", "Body", SoapNs)
            If results Is Nothing Then
                ' A client fault: the service refuses the caller's credentials.
                writer.WriteStartElement("soap", "Fault", SoapNs)
                writer.WriteElementString("faultcode", "soap:Client")
                writer.WriteElementString("faultstring", "Invalid user name or password.")
                writer.WriteEndElement()
            Else
                Serializer(method, True).Serialize(writer, results)
            End If
            writer.WriteEndElement()
            writer.WriteEndElement()
        End Using
    End Sub

    ''' <summary>
    ''' The wrapped element of a call or of its reply, mapped from the client's method as the
    ''' client maps it: the call holds the ByVal parameters, the reply the result and the ByRef ones.
    ''' </summary>
    Private Shared Function Serializer(method As MethodInfo, reply As Boolean) As XmlSerializer
        Dim members As New List(Of XmlReflectionMember)
        If reply Then members.Add(New XmlReflectionMember With {.MemberName = method.Name & "Result", .MemberType = method.ReturnType, .XmlAttributes = New XmlAttributes(method.ReturnTypeCustomAttributes)})
        For Each p As ParameterInfo In method.GetParameters
            If p.ParameterType.IsByRef = reply Then
                members.Add(New XmlReflectionMember With {.MemberName = p.Name, .MemberType = If(reply, p.ParameterType.GetElementType, p.ParameterType), .XmlAttributes = New XmlAttributes(p)})
            End If
        Next
        Dim mapping As XmlMembersMapping = New XmlReflectionImporter().ImportMembersMapping(method.Name & If(reply, "Response", ""), Ns, members.ToArray, True)
        Return XmlSerializer.FromMappings({mapping})(0)
    End Function

    Private Function Search(user As StoredUser, mask As String, keyword As String, banks As String()) As Object()
        If banks IsNot Nothing Then
            For Each bank As String In banks
                If Not data.Series.Exists(Function(s) s.Bank = bank) Then
                    Return {Nothing, New ExceptionInformation With {.TimeStamp = Now, .Message = "Unknown bank " & bank & "."}}
                End If
            Next
        End If

        Dim result As New IgiSearchResult
        If mask IsNot Nothing AndAlso Not Text.RegularExpressions.Regex.IsMatch(mask, "^[A-Z0-9_.*]+$") Then
            result.Status = SearchResultStatus.InvalidSearch
            result.Comment = "Invalid mnemonic mask " & mask & "."
            Return {result, Nothing}
        End If

        Dim found As List(Of StoredSeries) = data.Series.FindAll(
            Function(s) user.Banks.Contains(s.Bank) AndAlso (banks Is Nothing OrElse banks.Length = 0 OrElse banks.Contains(s.Bank)) AndAlso
                (mask Is Nothing OrElse s.Matches(mask)) AndAlso
                (keyword Is Nothing OrElse (s.Header.Attributes.ShortLabel & " " & s.Header.Attributes.LongLabel).ToUpper.Contains(keyword.ToUpper)))
        result.TotalSeriesFound = found.Count
        If found.Count > user.SearchSeriesUpperbound Then
            result.Status = SearchResultStatus.ResultExeedsUserLimit
            found = found.GetRange(0, user.SearchSeriesUpperbound)
        End If
        result.Series = found.ConvertAll(Function(s) s.Header).ToArray
        Return {result, Nothing}
    End Function

    Private Function Refresh(user As StoredUser, ids As IgiSeriesIdForRefresh(), withoutObservations As Boolean) As Object()
        Dim results As New List(Of IgiRefreshResult)
        For Each id As IgiSeriesIdForRefresh In ids
            Dim result As New IgiRefreshResult
            Dim found As List(Of StoredSeries) = data.Series.FindAll(
                Function(s) s.Header.SeriesId.Mnemonic = id.Mnemonic AndAlso s.Header.SeriesId.Version = id.Version AndAlso
                    (id.SeriesType Is Nothing OrElse s.Header.SeriesId.SeriesType = id.SeriesType) AndAlso (id.Bank Is Nothing OrElse s.Bank = id.Bank))
            If id.Bank IsNot Nothing AndAlso Not data.Series.Exists(Function(s) s.Bank = id.Bank) Then
                result.Status = SeriesStatus.InvalidBank
            ElseIf found.Count = 0 Then
                result.Status = SeriesStatus.NotExists
            ElseIf found.Count > 1 Then
                result.Status = SeriesStatus.Ambiguous
            ElseIf Not user.Banks.Contains(found(0).Bank) Then
                result.Status = SeriesStatus.Unsubscribed
            ElseIf id.SyncTime.HasValue AndAlso id.SyncTime.Value >= found(0).Header.Attributes.LastUpdate Then
                result.Status = SeriesStatus.UpToDate
            Else
                result.Status = SeriesStatus.Ok
                result.Series = found(0).Header
                result.SyncTime = found(0).Header.Attributes.LastUpdate
                If Not withoutObservations Then
                    result.Observations = New IgiObservations With {.Start = found(0).Header.Attributes.StartDate,
                        .Vector = Array.ConvertAll(found(0).Values.Split(" "c), Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture))}
                End If
            End If
            results.Add(result)
        Next
        Return {results.ToArray, Nothing}
    End Function

End Class

''' <summary>The contents of data.xml: the series of every bank and the users.</summary>
<XmlRoot(Namespace:="http://MagellanAPI/"), XmlType(Namespace:="http://MagellanAPI/")>
Public Class MagellanData
    <XmlElement("Series")> Public Series As New List(Of StoredSeries)
    <XmlElement("User")> Public Users As New List(Of StoredUser)
End Class

<XmlType(Namespace:="http://MagellanAPI/")>
Public Class StoredSeries
    <XmlAttribute> Public Bank As String
    ''' <summary>The observations from the start date on, separated by spaces.</summary>
    <XmlAttribute> Public Values As String
    Public Header As IgiSeriesHeader

    ''' <summary>A mask with "*" matches the mnemonic, MNEMONIC.VERSION or the whole id.</summary>
    Public Function Matches(mask As String) As Boolean
        Dim id As IgiSeriesId = Header.SeriesId
        Return id.Mnemonic Like mask OrElse (id.Mnemonic & "." & id.Version) Like mask OrElse (id.Mnemonic & "." & id.Version & "." & id.SeriesType) Like mask
    End Function
End Class

<XmlType(Namespace:="http://MagellanAPI/")>
Public Class StoredUser
    <XmlAttribute> Public Name As String
    <XmlAttribute> Public Password As String
    <XmlElement("Bank")> Public Banks As New List(Of String)
    Public SearchSeriesUpperbound As Integer
    Public MnemonicPreference As MnemonicPreference
End Class
