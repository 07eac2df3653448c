' Fetches a URL with a default GET request and returns the trimmed response body as text.
Imports System.Net
Imports System.IO

Public Class RemoteAPI

    Public Shared Function GetRESTQueryResults(ByVal URI As String) As String
        ' Example: http://tempuri.org/GetCurrentWeather?zipCode=10038

        Dim req As HttpWebRequest = CType(WebRequest.Create(URI), HttpWebRequest)

        Dim response As HttpWebResponse = Nothing
        Dim result As String = Nothing
        Try
            response = CType(req.GetResponse, System.Net.HttpWebResponse)

            Using sr As StreamReader = New StreamReader(response.GetResponseStream)
                result = sr.ReadToEnd().Trim()
            End Using
        Catch ex As Exception
            ' Failures, including HTTP error statuses that make GetResponse throw WebException,
            ' come back as text wrapped in an error tag instead of being thrown.
            result = String.Format("<error>{0}</error>", ex.Message)
        End Try
        Return result
    End Function

End Class
