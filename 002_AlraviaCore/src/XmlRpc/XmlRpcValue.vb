Imports System.Globalization
Imports System.Xml

Namespace Global.Alravia.Syndication.XmlRpc
    ''' <summary>
    ''' One XML-RPC value with its type. A Struct holds a Dictionary(Of String, XmlRpcValue), an
    ''' Array a List(Of XmlRpcValue); the other types hold the plain .NET value.
    ''' </summary>
    Public Class XmlRpcValue
        Public Enum ValueType
            [String]
            Int
            [Boolean]
            [Double]
            DateTime
            Base64
            Struct
            Array
        End Enum

        ''' <summary>
        ''' The runtime type of value must match type, because WriteTo casts by type; for example, a
        ''' Struct holding a List throws InvalidCastException.
        ''' </summary>
        Public Property value As Object
        Public Property type As ValueType

        Public Sub New(ByVal value As Object, ByVal type As ValueType)
            Me.value = value
            Me.type = type
        End Sub

        ''' <summary>
        ''' Writes the value element, e.g. &lt;value&gt;&lt;string&gt;...&lt;/string&gt;&lt;/value&gt;.
        ''' </summary>
        Friend Sub WriteTo(ByVal writer As XmlWriter)
            writer.WriteStartElement("value")
            Select Case type
                Case ValueType.String
                    writer.WriteElementString("string", CStr(value))
                Case ValueType.Int
                    ' CInt rounds a non-integer value to even, so a Double 2.5 is written as 2.
                    writer.WriteElementString("int", CInt(value).ToString(CultureInfo.InvariantCulture))
                Case ValueType.Boolean
                    writer.WriteElementString("boolean", If(CBool(value), "1", "0"))
                Case ValueType.Double
                    ' The "R" format lets Parse recover the identical Double, and the invariant
                    ' culture keeps "." as the decimal separator.
                    writer.WriteElementString("double", CDbl(value).ToString("R", CultureInfo.InvariantCulture))
                Case ValueType.DateTime
                    ' Milliseconds, time zone and Kind are dropped; the pattern is the same one
                    ' Parse passes to ParseExact, so written values read back.
                    writer.WriteElementString("dateTime.iso8601", CDate(value).ToString("yyyyMMdd'T'HH:mm:ss", CultureInfo.InvariantCulture))
                Case ValueType.Base64
                    writer.WriteElementString("base64", Convert.ToBase64String(CType(value, Byte())))
                Case ValueType.Struct
                    writer.WriteStartElement("struct")
                    ' Members are written in the dictionary's enumeration order, each as a name
                    ' element followed by its nested value.
                    For Each member As KeyValuePair(Of String, XmlRpcValue) In CType(value, Dictionary(Of String, XmlRpcValue))
                        writer.WriteStartElement("member")
                        writer.WriteElementString("name", member.Key)
                        member.Value.WriteTo(writer)
                        writer.WriteEndElement()
                    Next
                    writer.WriteEndElement()
                Case ValueType.Array
                    writer.WriteStartElement("array")
                    writer.WriteStartElement("data")
                    For Each item As XmlRpcValue In CType(value, List(Of XmlRpcValue))
                        item.WriteTo(writer)
                    Next
                    writer.WriteEndElement()
                    writer.WriteEndElement()
            End Select
            writer.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Reads a &lt;value&gt; element. A value with no type element is a string, as the
        ''' XML-RPC specification says.
        ''' </summary>
        Friend Shared Function Parse(ByVal element As XmlElement) As XmlRpcValue
            Dim typed As XmlElement = Nothing
            ' Only the first child element decides the type; text, whitespace and comment nodes
            ' before it are skipped.
            For Each child As XmlNode In element.ChildNodes
                If TypeOf child Is XmlElement Then
                    typed = DirectCast(child, XmlElement)
                    Exit For
                End If
            Next
            ' The untyped string keeps its whitespace, while the typed cases below trim it before
            ' parsing.
            If typed Is Nothing Then Return New XmlRpcValue(element.InnerText, ValueType.String)

            Dim text As String = typed.InnerText
            Select Case typed.Name
                Case "i4", "int"
                    ' Both i4 and int map to Int; text that is not numeric or overflows Int32
                    ' makes Integer.Parse throw, and the exception reaches the caller.
                    Return New XmlRpcValue(Integer.Parse(text.Trim, CultureInfo.InvariantCulture), ValueType.Int)
                Case "boolean"
                    ' Any text other than "1" reads as False, including "true".
                    Return New XmlRpcValue(text.Trim = "1", ValueType.Boolean)
                Case "double"
                    Return New XmlRpcValue(Double.Parse(text.Trim, CultureInfo.InvariantCulture), ValueType.Double)
                Case "dateTime.iso8601"
                    ' ParseExact throws when the text has fractional seconds or a zone suffix.
                    Return New XmlRpcValue(Date.ParseExact(text.Trim, "yyyyMMdd'T'HH:mm:ss", CultureInfo.InvariantCulture), ValueType.DateTime)
                Case "base64"
                    Return New XmlRpcValue(Convert.FromBase64String(text.Trim), ValueType.Base64)
                Case "struct"
                    Dim members As New Dictionary(Of String, XmlRpcValue)
                    ' When a name repeats, the later member overwrites the earlier one; a member
                    ' with no name or no value element throws a NullReferenceException.
                    For Each member As XmlElement In typed.SelectNodes("member")
                        members(member.SelectSingleNode("name").InnerText) = Parse(DirectCast(member.SelectSingleNode("value"), XmlElement))
                    Next
                    Return New XmlRpcValue(members, ValueType.Struct)
                Case "array"
                    Dim items As New List(Of XmlRpcValue)
                    ' Only values under data are read, each parsed recursively, so nested arrays
                    ' and structs keep their order.
                    For Each item As XmlElement In typed.SelectNodes("data/value")
                        items.Add(Parse(item))
                    Next
                    Return New XmlRpcValue(items, ValueType.Array)
                ' Unknown type names, such as nil, fall back to a String holding the untrimmed
                ' inner text.
                Case Else
                    Return New XmlRpcValue(text, ValueType.String)
            End Select
        End Function
    End Class
End Namespace
