Imports System.IO
Imports System.Xml

Namespace Global.Alravia.Syndication.XmlRpc
    ''' <summary>
    ''' The answer to an XML-RPC call: either the one returned value, or a fault with its code and
    ''' text.
    ''' </summary>
    Public Class XmlRpcResponse
        ''' <summary>
        ''' After Parse, exactly one side is filled: a fault leaves value as Nothing, while a normal
        ''' reply leaves is_fault False, fault_code 0 and fault_string Nothing.
        ''' </summary>
        Public Property value As XmlRpcValue
        Public Property is_fault As Boolean
        Public Property fault_code As Integer
        Public Property fault_string As String

        ''' <summary>
        ''' Reads a &lt;methodResponse&gt; document. DTDs are refused and no external entity is
        ''' resolved.
        ''' </summary>
        Friend Shared Function Parse(ByVal stream As Stream) As XmlRpcResponse
            Dim settings As New XmlReaderSettings()
            ' A reply that carries a DOCTYPE makes doc.Load throw an XmlException, which passes
            ' out through Send to its caller.
            settings.DtdProcessing = DtdProcessing.Prohibit
            settings.XmlResolver = Nothing
            Dim doc As New XmlDocument()
            Using reader As XmlReader = XmlReader.Create(stream, settings)
                doc.Load(reader)
            End Using

            Dim result As New XmlRpcResponse()
            ' The fault branch is checked first, so a reply holding both a fault and params is
            ' treated as a fault.
            Dim fault As XmlElement = DirectCast(doc.SelectSingleNode("/methodResponse/fault/value"), XmlElement)
            If fault IsNot Nothing Then
                result.is_fault = True
                ' TryCast gives Nothing when the fault value is not a struct; is_fault stays True
                ' with code 0 and no text.
                Dim members As Dictionary(Of String, XmlRpcValue) = TryCast(XmlRpcValue.Parse(fault).value, Dictionary(Of String, XmlRpcValue))
                If members IsNot Nothing Then
                    ' CInt converts whatever Parse stored, so a faultCode sent as a string "4"
                    ' still yields 4.
                    If members.ContainsKey("faultCode") Then result.fault_code = CInt(members("faultCode").value)
                    If members.ContainsKey("faultString") Then result.fault_string = CStr(members("faultString").value)
                End If
            Else
                Dim param As XmlElement = DirectCast(doc.SelectSingleNode("/methodResponse/params/param/value"), XmlElement)
                ' Only the first param is read; a reply with neither fault nor param throws rather
                ' than returning an empty response.
                If param Is Nothing Then Throw New XmlException("The reply is not an XML-RPC methodResponse.")
                result.value = XmlRpcValue.Parse(param)
            End If
            Return result
        End Function
    End Class
End Namespace
