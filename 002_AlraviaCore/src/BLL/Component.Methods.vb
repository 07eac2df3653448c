#Region "Using Statements"
Imports System.Configuration
Imports System.Collections.Generic
Imports System.Web
Imports Alravia.Base
Imports Alravia.Core.DAL
#End Region

Namespace BLL
    Partial Public Class Component
        Inherits ComponentBase

#Region "Constructors"

        ''' <summary>
        ''' Creates a new Component object.
        ''' </summary>
        ''' <param name="component_id">component_id.</param>
        ''' <param name="root_id">root_id.</param>
        ''' <param name="name">name.</param>
        ''' <param name="menu_text">menu_text.</param>
        ''' <param name="panel_ascx">panel_ascx.</param>
        ''' <param name="manages_node">manages_node.</param>
        ''' <param name="admin_virtual_path">admin_virtual_path.</param>
        ''' <param name="created_date">created_date.</param>
        ''' <param name="last_modified_date">last_modified_date.</param>
        ''' <param name="last_modified_by">last_modified_by.</param>
        Public Sub New _
            ( _
            component_id As Integer, _
            root_id As Integer, _
            name As String, _
            menu_text As String, _
            panel_ascx As String, _
            manages_node As Boolean, _
            admin_virtual_path As String, _
            created_date As DateTime, _
            last_modified_date As DateTime, _
            last_modified_by As String)
            ' Copies each value as given. admin_virtual_path is stored as a template and only
            ' expanded when read.
            Me.component_id = component_id
            Me.root_id = root_id
            Me.name = name
            Me.menu_text = menu_text
            Me.panel_ascx = panel_ascx
            Me.manages_node = manages_node
            Me.admin_virtual_path = admin_virtual_path
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by
        End Sub

#End Region

#Region "Public Shared Methods"

        ''' <summary>
        ''' Returns a Component object filled with the data taken from the DB.
        ''' </summary>
        ''' <param name="component_id">Component_id.</param>
        ''' <returns>A Component object filled with the data taken from the DB.</returns>
        Public Shared Function GetComponent(component_id As Integer) As Component
            ' Create a cacheKey
            Dim cacheKey As String = "component_component_" & component_id.ToString()

            ' Component 7 is stored under "component_component_7". Every key in this class starts
            ' with "component_component", the string PurgeCache passes, so new keys should keep
            ' that start.
            Dim result As Component = Nothing
            ' Check if the policy enables caching
            If (ProviderSettings().EnableCaching And Not BizObject.Cache(cacheKey) Is Nothing) Then
                ' Get the item from the Cache
                result = CType(BizObject.Cache(cacheKey), Component)
            Else
                ' Get the item from the DAL
                result = GetComponentFromComponentDetails(CoreProvider.Component().GetComponent(component_id))
                ' Cache the item
                CacheData(cacheKey, result)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Gets a Component object by name looping through the collection of all declared Components
        ''' </summary>
        ''' <returns>A Componenent object, or null if the specified component name was not found</returns>
        Public Shared Function GetComponentByName(name As String, Optional root_id As Integer = 0) As Component
            ' This is done to force checking string comparisons to lower 
            ' case compliant so can show up for default Component names 
            ' we have a case match
            name = name.ToLower().Trim()

            ' Create a cacheKey
            Dim cacheKey As String = "component_component_name_" & root_id.ToString() & "_" & name

            ' Lowercasing and trimming shape the cache key: " News " and "news" in root 0 both use
            ' "component_component_name_0_news". A Nothing name throws on ToLower. The comparison
            ' below ignores case on its own.
            Dim result As Component = Nothing

            If ProviderSettings().EnableCaching And Not BizObject.Cache(cacheKey) Is Nothing Then
                ' Get the item from the Cache
                result = CType(BizObject.Cache(cacheKey), Component)
            Else

                ' Searches only the components of root_id, which is 0 when omitted.
                Dim items = GetComponents(root_id)

                '
                ' Look for the specified component
                '
                Dim exit_for_loop As Boolean = False
                ' The first component whose name matches with OrdinalIgnoreCase wins.
                For Each result In items
                    If String.Equals(result.name, name, StringComparison.OrdinalIgnoreCase) Then
                        exit_for_loop = True
                        Exit For
                    End If
                Next

                ' For Each leaves result on the last item when nothing matched, so it must be
                ' reset here. An empty list also ends with Nothing. Only a found component is
                ' cached, so an unknown name repeats the search on every call.
                If Not exit_for_loop = True Then
                    result = Nothing
                Else
                    ' Cache the item
                    CacheData(cacheKey, result)
                End If

            End If

            Return result

        End Function

        ''' <summary>
        ''' Clears every key this class builds, single items and lists alike, because all of them
        ''' start with "component_component".
        ''' </summary>
        Public Sub PurgeCache()
            'purge all
            BizObject.PurgeCacheItems("component_component")
        End Sub

        ''' <summary>
        ''' One entry holds the components of every root.
        ''' </summary>
        Public Shared Function GetComponents() As List(Of Component)
            ' Create a cacheKey
            Dim cacheKey As String = "component_components"

            Dim result As List(Of Component) = Nothing
            ' Check if the policy enables caching
            If (ProviderSettings().EnableCaching And Not BizObject.Cache(cacheKey) Is Nothing) Then
                ' Get the item from the Cache
                result = CType(BizObject.Cache(cacheKey), List(Of Component))
            Else
                ' Get the item from the DAL
                result = GetComponentCollectionFromComponentDetailsList(CoreProvider.Component().GetComponents())
                ' Cache the item
                CacheData(cacheKey, result)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Returns a collection of all components that are loaded for the specified root.
        ''' </summary>
        Public Shared Function GetComponents(root_id As Integer) As List(Of Component)
            ' Create a cacheKey
            Dim cacheKey As String = "component_components_" & root_id.ToString()

            ' Root 5 is stored under "component_components_5".
            Dim result As List(Of Component) = Nothing
            ' Check if the policy enables caching
            If (ProviderSettings().EnableCaching And Not BizObject.Cache(cacheKey) Is Nothing) Then
                ' Get the item from the Cache
                result = CType(BizObject.Cache(cacheKey), List(Of Component))
            Else
                ' Get the item from the DAL
                result = GetComponentCollectionFromComponentDetailsList(CoreProvider.Component().GetComponents(root_id))
                ' Cache the item
                CacheData(cacheKey, result)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Gets a collection of components that manage a node
        ''' </summary>
        ''' <param name="root_id">root_id.</param>
        Public Shared Function GetComponentsManageNode(root_id As Integer) As List(Of Component)
            ' Create a cacheKey
            Dim cacheKey As String = "component_components_managesnode" & root_id.ToString()

            ' There is no separator before the id, so root 12 gives
            ' "component_components_managesnode12".
            Dim result As List(Of Component) = Nothing
            ' Check if the policy enables caching
            If (ProviderSettings().EnableCaching And Not BizObject.Cache(cacheKey) Is Nothing) Then
                ' Get the item from the Cache
                result = CType(BizObject.Cache(cacheKey), List(Of Component))
            Else
                ' Get the item from the DAL
                result = GetComponentCollectionFromComponentDetailsList(CoreProvider.Component().GetComponentsManageNode(root_id))
                ' Cache the item
                CacheData(cacheKey, result)
            End If
            Return result
        End Function

#End Region

#Region "Private Static Methods"

        ''' <summary>
        ''' recordset must not be Nothing, since For Each over Nothing throws
        ''' NullReferenceException.
        ''' </summary>
        Private Shared Function GetComponentCollectionFromComponentDetailsList(recordset As List(Of DAL.ComponentDetails)) As List(Of Component)
            Dim record As DAL.ComponentDetails = Nothing
            Dim collection As New List(Of Component)
            For Each record In recordset
                collection.Add(GetComponentFromComponentDetails(record))
            Next
            Return collection
        End Function

        ''' <summary>
        ''' A Nothing record maps to Nothing, which GetComponent then returns for a missing id.
        ''' </summary>
        Private Shared Function GetComponentFromComponentDetails(record As DAL.ComponentDetails) As Component
            If Not record Is Nothing Then
                Return New Component _
                ( _
                record.component_id, _
                record.root_id, _
                record.name, _
                record.menu_text, _
                record.panel_ascx, _
                record.manages_node, _
                record.admin_virtual_path, _
                record.created_date, _
                record.last_modified_date, _
                record.last_modified_by _
                )
            End If
            Return Nothing
        End Function

#End Region

    End Class
End Namespace
