' Declares the contract for a theme's stylesheet set: callers set output flags and a theme, then
' read the derived paths, the stylesheets grouped by string key, and header HTML. Two lookups
' resolve a query-string group key to a group or to its contents as one string.
Namespace BLL
Public Interface ICSSManifest
    Property removewhitespace As Boolean
    Property compress As Boolean
    Property bundle As Boolean
    Property theme As [String]
    ReadOnly Property path As [String]
    ReadOnly Property path_theme As [String]
    ReadOnly Property path_manifest As [String]
    ReadOnly Property validated As Boolean
    ReadOnly Property stylesheets As Dictionary(Of [String], List(Of ThemeCSSStyleSheet))
    Function Contains(cssfile As String) As Boolean
    Function GetConditionStylesheetGroupContentsByQueryStringGroupKey(qs_key As String) As String
    Function GetConditionByQueryStringGroupKey(key As String) As List(Of ThemeCSSStyleSheet)
    Function GetHeaderHtml() As String
End Interface
End Namespace
