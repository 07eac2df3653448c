Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Web
Imports Alravia.Base
Imports Alravia.Base.Configuration
Imports Alravia.Syndication.XmlRpc

Namespace Ping
Public Class Pingback
    Private Shared ReadOnly pingbackLinkRegex As New Regex("<link\s+rel=""pingback""\s+href=""([^""]+)""", RegexOptions.IgnoreCase Or RegexOptions.Compiled)

    ''' <summary>
    ''' Finds the pingback server target names, by its X-Pingback header or else its
    ''' &lt;link rel="pingback" href="..."&gt;, and calls pingback.ping(source, target) there.
    ''' Returns True only when the server answers without a fault; a target that names no server
    ''' returns False. Failures are logged when logging is enabled and never thrown.
    ''' </summary>
    Public Shared Function Send(ByVal source As Uri, ByVal target As Uri) As Boolean
        Try
            Dim server As String = Nothing
            Dim request As HttpWebRequest = DirectCast(WebRequest.Create(target), HttpWebRequest)
            request.Timeout = 10000
            Using response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)
                server = response.Headers("X-Pingback")
                If String.IsNullOrEmpty(server) Then
                    Using reader As New StreamReader(response.GetResponseStream())
                        Dim link As Match = pingbackLinkRegex.Match(reader.ReadToEnd())
                        If link.Success Then server = HttpUtility.HtmlDecode(link.Groups(1).Value)
                    End Using
                End If
            End Using
            If String.IsNullOrEmpty(server) Then Return False

            Dim rpc As New XmlRpcRequest()
            rpc.methodName = "pingback.ping"
            rpc.params.Add(New XmlRpcValue(source.ToString(), XmlRpcValue.ValueType.String))
            rpc.params.Add(New XmlRpcValue(target.ToString(), XmlRpcValue.ValueType.String))
            Dim reply As XmlRpcResponse = rpc.Send(New Uri(target, server.Trim()))

            If reply.is_fault AndAlso ConfigurationBase.EnableLogging Then
                EventLogger.Write(String.Format("Pingback to {0} failed - {1} {2}", target, reply.fault_code, reply.fault_string), "Ping.Pingback", True)
            End If
            Return Not reply.is_fault
        Catch ex As Exception
            If ConfigurationBase.EnableLogging Then
                EventLogger.Write(ex.ToString(), "Ping.Pingback", True)
            End If
            Return False
        End Try
    End Function
End Class
End Namespace
