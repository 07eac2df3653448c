' Walks an ASP.NET control tree and raises custom web events. GetChildControlList flattens a
' container's descendants into one list, and the two placeholder helpers filter that list for
' ContentPlaceHolder controls, returning them either as a list or keyed by ID. RecordDeletedEvent
' formats a deletion message naming the signed-in user and passes it, with a fixed event code, to
' CustomWebEvent.
Imports System.Configuration.ConfigurationElementCollection
Imports System.Web
Imports System.Web.Configuration
Imports System.Web.UI.WebControls
Imports System.Web.UI

Public Class Reflection
    ' This method will retreive a list of controls in a container 
    Public Shared Function GetChildControlList(ByVal container As Control, Optional ByVal ControlType As String = "") As List(Of Control)
        ' Depth-first walk where each control is added before its own descendants, so children A
        ' (containing A1) and B yield A, A1, B.
        Dim result As New List(Of Control)
        For Each ctrl As Control In container.Controls
            result.Add(ctrl)
            If ctrl.Controls.Count > 0 Then
                result.AddRange(GetChildControlList(ctrl))
            End If
        Next
        Return result
    End Function
    Public Shared Function ContentPlaceHolderList(ByVal container As Control) As List(Of System.Web.UI.WebControls.ContentPlaceHolder)
        Dim result As New List(Of System.Web.UI.WebControls.ContentPlaceHolder)
        Dim ListOfControls As List(Of System.Web.UI.Control)
        Dim ctrl As System.Web.UI.Control = Nothing
        ListOfControls = GetChildControlList(container)
        For Each ctrl In ListOfControls
            If TypeOf (ctrl) Is System.Web.UI.WebControls.ContentPlaceHolder Then
                result.Add(ctrl)
            End If
        Next
        Return result
    End Function
    Public Shared Function ContentPlaceHolderDictionary(ByVal container As Control) As Dictionary(Of String, ContentPlaceHolder)
        Dim result As New Dictionary(Of String, System.Web.UI.WebControls.ContentPlaceHolder)
        Dim ListOfControls As List(Of System.Web.UI.Control)
        Dim ctrl As System.Web.UI.Control = Nothing
        ListOfControls = GetChildControlList(container)
        For Each ctrl In ListOfControls
            If TypeOf (ctrl) Is System.Web.UI.WebControls.ContentPlaceHolder Then
                ' The declared ID is the key, so two placeholders anywhere in the tree with the
                ' same ID make Add throw ArgumentException.
                result.Add(ctrl.ID, ctrl)
            End If
        Next
        Return result
    End Function
    Public Shared Function GetClientIDByControlID(ByVal container As Control, ByVal id As String) As Object
        ' FindControl searches within the container's naming container; when nothing matches, the
        ' result is an empty string, not Nothing.
        Dim ctrl As Control = container.FindControl(id)
        If Not ctrl Is Nothing Then Return ctrl.ClientID
        Return ""

    End Function
End Class
Public Class RecordDeletedEvent
    Inherits CustomWebEvent

    Const _eventCode As Integer = 100010
    Const _message As String = "The {0} with ID = {1} was deleted by user {2}."

    Sub New(ByVal entity As String, ByVal id As Integer, ByVal eventSource As String)
        ' Needs a current request with a user, e.g. entity "Article", id 7 gives "The Article with
        ' ID = 7 was deleted by user " plus the login name.
        MyBase.New(String.Format(_message, entity, id, HttpContext.Current.User.Identity.Name), eventSource, _eventCode)
    End Sub

End Class
Public MustInherit Class CustomWebEvent
    Inherits System.Web.Management.WebBaseEvent

    Public Sub New(ByVal message As String, ByVal eventSource As Object, ByVal eventCode As Integer)
        MyBase.New(message, eventSource, eventCode)
    End Sub

    ''' <summary>
    ''' Mono has no health monitoring: its WebBaseEvent.Raise throws NotImplementedException. There
    ''' the event goes nowhere, as a custom event does under the default health-monitoring rules.
    ''' </summary>
    Public Overrides Sub Raise()
        Try
            MyBase.Raise()
        Catch ex As NotImplementedException
        End Try
    End Sub
End Class
