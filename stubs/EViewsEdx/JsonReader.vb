' Stand-in for the host's interop library EViewsEdx (the host, EViews, is not rebuilt): a JSON
' tokenizer over a text, with the calls that EiaParser makes.

Public Enum JsonTokenType
    BeginObject
    EndObject
    BeginArray
    EndArray
    Key
    [String]
    Number
    [Boolean]
    Null
    EndOfFile
    [Error]
End Enum

''' <summary>
''' Reads tokens one at a time. Commas and colons only separate tokens; a string followed by a
''' colon is a Key. A position is a character offset into the text.
''' </summary>
Public Class JsonReader

    Private ReadOnly text As String
    Private pos As Integer
    ''' <summary>Start offsets of the objects and arrays that are open.</summary>
    Private ReadOnly openStarts As New Stack(Of Integer)
    Private lastClosedStart As Integer = -1

    Public Sub New(jsonText As String)
        text = jsonText
    End Sub

    Public Function GetPosition() As Long
        Return pos
    End Function

    Public Sub Restart(position As Long)
        pos = CInt(position)
        openStarts.Clear()
        lastClosedStart = -1
    End Sub

    Public Function ReadToken(ByRef val As Object) As JsonTokenType
        Dim start As Integer
        Dim t As JsonTokenType = Scan(val, start)
        If t = JsonTokenType.BeginObject OrElse t = JsonTokenType.BeginArray Then
            openStarts.Push(start)
        ElseIf (t = JsonTokenType.EndObject OrElse t = JsonTokenType.EndArray) AndAlso openStarts.Count > 0 Then
            lastClosedStart = openStarts.Pop()
        End If
        Return t
    End Function

    Public Function PeekToken(ByRef val As Object) As JsonTokenType
        Dim saved As Integer = pos
        Dim t As JsonTokenType = Scan(val, 0)
        pos = saved
        Return t
    End Function

    ''' <summary>Skips the next value, with all that an object or array holds.</summary>
    Public Sub SkipValue()
        Dim v As Object = Nothing
        Dim depth As Integer = 0
        Do
            Select Case ReadToken(v)
                Case JsonTokenType.BeginObject, JsonTokenType.BeginArray
                    depth += 1
                Case JsonTokenType.EndObject, JsonTokenType.EndArray
                    depth -= 1
                Case JsonTokenType.EndOfFile, JsonTokenType.Error
                    Return
            End Select
        Loop While depth > 0
    End Sub

    ''' <summary>Goes back to the start of the object or array that was last closed.</summary>
    Public Sub RewindValue()
        If lastClosedStart >= 0 Then pos = lastClosedStart
    End Sub

    ''' <summary>
    ''' Enters the object ahead and stops before the value of its top-level key name.
    ''' </summary>
    Public Function SkipToField(name As String) As Boolean
        Dim v As Object = Nothing
        If ReadToken(v) <> JsonTokenType.BeginObject Then Return False
        Do While ReadToken(v) = JsonTokenType.Key
            If CStr(v) = name Then Return True
            SkipValue()
        Loop
        Return False
    End Function

    Private Function Scan(ByRef val As Object, ByRef start As Integer) As JsonTokenType
        val = Nothing
        Do While pos < text.Length AndAlso (Char.IsWhiteSpace(text(pos)) OrElse text(pos) = ","c OrElse text(pos) = ":"c)
            pos += 1
        Loop
        start = pos
        ' The text may end only where no object or array is open.
        If pos >= text.Length Then Return If(openStarts.Count > 0, JsonTokenType.Error, JsonTokenType.EndOfFile)

        Select Case text(pos)
            Case "{"c
                pos += 1
                Return JsonTokenType.BeginObject
            Case "}"c
                pos += 1
                Return JsonTokenType.EndObject
            Case "["c
                pos += 1
                Return JsonTokenType.BeginArray
            Case "]"c
                pos += 1
                Return JsonTokenType.EndArray
            Case """"c
                Return ScanString(val)
            Case "t"c, "f"c, "n"c
                For Each word As String In {"true", "false", "null"}
                    If String.CompareOrdinal(text, pos, word, 0, word.Length) = 0 Then
                        pos += word.Length
                        If word = "null" Then Return JsonTokenType.Null
                        val = (word = "true")
                        Return JsonTokenType.Boolean
                    End If
                Next
                Return JsonTokenType.Error
        End Select

        Dim m = System.Text.RegularExpressions.Regex.Match(text.Substring(pos, Math.Min(64, text.Length - pos)), "^-?\d+(\.\d+)?([eE][+-]?\d+)?")
        If Not m.Success Then Return JsonTokenType.Error
        pos += m.Length
        val = Double.Parse(m.Value, System.Globalization.CultureInfo.InvariantCulture)
        Return JsonTokenType.Number
    End Function

    Private Function ScanString(ByRef val As Object) As JsonTokenType
        Dim sb As New System.Text.StringBuilder
        Dim p As Integer = pos + 1
        Do
            If p >= text.Length Then Return JsonTokenType.Error
            Dim c As Char = text(p)
            If c = """"c Then Exit Do
            If c = "\"c Then
                If p + 1 >= text.Length Then Return JsonTokenType.Error
                p += 1
                Select Case text(p)
                    Case "b"c : c = ChrW(8)
                    Case "f"c : c = ChrW(12)
                    Case "n"c : c = ChrW(10)
                    Case "r"c : c = ChrW(13)
                    Case "t"c : c = ChrW(9)
                    Case "u"c
                        Dim code As Integer
                        If p + 4 >= text.Length OrElse Not Integer.TryParse(text.Substring(p + 1, 4), System.Globalization.NumberStyles.HexNumber, Nothing, code) Then Return JsonTokenType.Error
                        c = ChrW(code)
                        p += 4
                    Case """"c, "\"c, "/"c : c = text(p)
                    Case Else : Return JsonTokenType.Error
                End Select
            End If
            sb.Append(c)
            p += 1
        Loop
        pos = p + 1
        val = sb.ToString

        ' A string that a colon follows is an object's key.
        Do While p + 1 < text.Length AndAlso Char.IsWhiteSpace(text(p + 1))
            p += 1
        Loop
        If p + 1 < text.Length AndAlso text(p + 1) = ":"c Then Return JsonTokenType.Key
        Return JsonTokenType.String
    End Function

End Class
