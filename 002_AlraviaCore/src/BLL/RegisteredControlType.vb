' Read-only business object for a control type, holding an id, a name and a description. Its two
' shared getters use the ControlBase caching settings. When caching is on and the key is present
' they return the cached item or list; otherwise they load through CoreProvider.Control, map each
' ControlTypeDetails row and hand the result to CacheData. No method here inserts, updates or
' deletes, so nothing in this class purges its "regcontroltype_" keys.
Imports Alravia.Base
Imports Alravia.Syndication
Imports System.Collections.Generic
Imports System.Web.UI
Imports System.Web.Management
Imports System.Web.UI.HtmlControls
Imports Alravia.Core.DAL


Namespace BLL
    ''' <summary>
    ''' Inherits ControlBase, so it shares RegisteredControl's provider settings while using its own
    ''' cache key prefix.
    ''' </summary>
    Public Class RegisteredControlType
        Inherits ControlBase

        Public Sub New(ByVal control_type_id As Integer, ByVal Name As String, ByVal Description As String, ByVal created_date As Datetime, ByVal last_modified_date As Datetime, ByVal last_modified_by As String)
            Me.control_type_id = control_type_id
            Me.Name = Name
            Me.Description = Description
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by
        End Sub

        ''' <summary>
        ''' A missing id maps to Nothing, which is returned and handed to CacheData like any other
        ''' result.
        ''' </summary>
        Public Shared Function GetRegisteredControlType(ByVal control_type_id As Integer) As RegisteredControlType
            Dim rv As RegisteredControlType
            Dim cacheKey As String = "regcontroltype_regcontroltype_" & control_type_id.ToString

            rv = Nothing
            If ControlBase.ProviderSettings().EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
                'Retrieve the item from the cache
                rv = CType(BizObject.Cache(cacheKey), RegisteredControlType)
            Else
                'Retrieve the item from the data store
                rv = GetRegisteredControlTypeFromControlTypeDetails(CoreProvider.Control.GetControlType(control_type_id))
                'add the item to the cache
                CacheData(cacheKey, rv)
            End If
            Return rv
        End Function

        ''' <summary>
        ''' All types are cached under one fixed key.
        ''' </summary>
        Public Shared Function GetRegisteredControlTypes() As List(Of RegisteredControlType)
            Dim rv As List(Of RegisteredControlType)
            Dim cacheKey As String = "regcontroltype_regcontroltypes"

            rv = Nothing
            If ControlBase.ProviderSettings().EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
                'Retrieve the item from the cache
                rv = CType(BizObject.Cache(cacheKey), List(Of RegisteredControlType))
            Else
                'Retrieve the item from the data store
                rv = GetRegisteredControlTypeCollectionFromControlTypeDetailsList(CoreProvider.Control.GetControlTypes())
                'add the item to the cache
                CacheData(cacheKey, rv)
            End If
            Return rv
        End Function

        ''' <summary>
        ''' Keeps provider order and maps each row one to one.
        ''' </summary>
        Private Shared Function GetRegisteredControlTypeCollectionFromControlTypeDetailsList(ByVal recordset As List(Of ControlTypeDetails)) As List(Of RegisteredControlType)
            Dim rv As New List(Of RegisteredControlType)
            Dim record As ControlTypeDetails = Nothing

            For Each record In recordset
                rv.Add(GetRegisteredControlTypeFromControlTypeDetails(record))
            Next

            Return rv
        End Function

        ''' <summary>
        ''' Returns Nothing for a Nothing record instead of throwing.
        ''' </summary>
        Private Shared Function GetRegisteredControlTypeFromControlTypeDetails(ByVal record As ControlTypeDetails) As RegisteredControlType
            If record IsNot Nothing Then
                Return New RegisteredControlType(record.control_type_id, record.name, record.Description, record.created_date, record.last_modified_date, record.last_modified_by)
            Else
                Return Nothing
            End If
        End Function

        '*** Fields ***

        Private _control_type_id As Integer
		Private _Name As String 
        Private _Description As String 

        '### Properties ###

        Public Property control_type_id() As Integer
            Get
                Return _control_type_id
            End Get
            Set(ByVal Value As Integer)
                _control_type_id = Value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal Value As String)
                _Description = Value
            End Set
        End Property

    End Class
End Namespace
