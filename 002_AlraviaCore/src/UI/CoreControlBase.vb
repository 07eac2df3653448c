' Base for node controls, with an admin-preview test and the Publish property that
' IPublishObjectControl requires.
Namespace UI
    Public MustInherit Class CoreControlBase
        Inherits NodeControlBase
        Implements IPublishObjectControl

        ''' <summary>
        ''' True only when the page's master file path contains path_admin_masters, as
        ''' BaseAdminPage's default master does. An empty MasterPageFile gives False.
        ''' </summary>
        Protected Function IsAdminPreview() As Boolean
            If String.IsNullOrEmpty(Me.Page.MasterPageFile) = False Then
                If Me.Page.MasterPageFile.Contains(Groove.path_admin_masters) Then
                    Return True
                Else : Return False
                End If
            Else : Return False
            End If
        End Function

        Private _publish As Boolean = True
        Public Property Publish() As Boolean Implements IPublishObjectControl.Publish
            Get
                Return True
            End Get
            Set(ByVal value As Boolean)
                _publish = True
            End Set
        End Property

    End Class
End Namespace
