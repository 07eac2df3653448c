' Shared helpers for RSS objects: MakeItem and GetSafeXml build HTML-encoded XML element strings,
' CacheData stores data under a key for a set number of minutes, and the GetChildItemInnerText
' readers pull a child node's text out of an XML item. Each typed reader first calls
' GetChildItemInnerText and then converts the text, returning Nothing, the default DateTime or -1
' instead of throwing when the child is missing or cannot be parsed.
Imports Alravia.Base

Public MustInherit Class RssBase
    Inherits BizObject

    Protected Shared Function MakeItem(ByVal element As String, ByVal value As String) As String
        ' Empty values produce no element, and neither does the default DateTime formatted as RFC
        ' 1123, which is what GetChildItemInnerTextDateTime yields for a missing date, so optional
        ' fields drop out of the output.
        If Not String.IsNullOrEmpty(value) And Not String.Equals(value, New DateTime().ToString("r")) Then
            Return String.Format("<{0}>{1}</{0}>", element, GetSafeXml(value))
        End If
        Return String.Empty
    End Function

    Protected Shared Function GetSafeXml(ByVal value As String) As String
        ' Relies on HttpContext.Current, so it works only while a web request is being handled.
        Return Web.HttpContext.Current.Server.HtmlEncode(value)
    End Function

    Protected Shared Sub CacheData(ByVal key As String, ByVal data As Object, ByVal cacheDurationMinutes As Integer)
        ' The expiry is absolute: with 15 minutes the entry expires 15 minutes after insertion,
        ' and the zero time span adds no sliding renewal.
        Cache.Insert(key, data, Nothing, Date.Now.AddMinutes(cacheDurationMinutes), TimeSpan.Zero)
    End Sub


    Protected Shared Function GetChildItemInnerTextUri(ByVal item As Xml.XmlNode, ByVal child_local_name As String) As Uri
        Dim value As String = GetChildItemInnerText(item, child_local_name)
        Dim result As Uri
        If Not String.IsNullOrEmpty(value) Then
            Try
                result = New Uri(value)
            Catch ex As Exception
                result = Nothing
            End Try

        Else
            result = Nothing
        End If
        Return result
    End Function 'GetChildItemInnerTextUri


    Protected Shared Function GetChildItemInnerTextDateTime(ByVal item As Xml.XmlNode, ByVal child_local_name As String) As DateTime
        Dim value As String = GetChildItemInnerText(item, child_local_name)
        Dim result As DateTime
        If Not String.IsNullOrEmpty(value) Then
            Try
                result = DateTime.Parse(value)
            Catch ex As Exception
                ' Assigning Nothing gives DateTime's default value, the same value returned when
                ' the child is absent.
                result = Nothing
            End Try

        End If     '?             'stay buggered - http://blogs.msdn.com/bclteam/archive/2005/07/19/440919.aspx
        Return result
    End Function 'GetChildItemInnerTextDateTime


    Protected Shared Function GetChildItemInnerTextInteger(ByVal item As Xml.XmlNode, ByVal child_local_name As String) As Integer
        Dim value As String = GetChildItemInnerText(item, child_local_name)
        ' -1 marks both a missing child and text such as "abc" that CType cannot convert.
        Dim result As Integer = -1
        If Not String.IsNullOrEmpty(value) Then
            Try
                result = CType(value, Integer)
            Catch ex As Exception
                result = -1
            End Try

        End If
        Return result

    End Function 'GetChildItemInnerTextInteger

    Protected Shared Function GetChildItemInnerText(ByVal item As Xml.XmlNode, ByVal child_local_name As String) As String
        Dim result As String = String.Empty
        ' Only the first node matched by the XPath name is read, and an absent child gives an
        ' empty string.
        If item.SelectSingleNode(child_local_name) IsNot Nothing Then
            result = item.SelectSingleNode(child_local_name).InnerText
        End If
        Return result
    End Function 'GetChildItemInnerText
End Class
