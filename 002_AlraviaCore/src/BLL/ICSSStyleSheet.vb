' Declares a stylesheet with settable contents, href and media, plus read-only path and filename.
Namespace BLL
Public Interface ICSSStyleSheet
    Property contents As String
    Property href As String
    Property media As String
    ReadOnly Property path As String
    ReadOnly Property filename As String
End Interface    
End Namespace
