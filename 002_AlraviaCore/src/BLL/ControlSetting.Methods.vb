#Region "Using Statements"
Imports System.Configuration
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.Caching
Imports Alravia.Base
Imports Alravia.Core.DAL
#End Region

Namespace BLL
    Partial Public Class ControlSetting
        Inherits ControlBase

#Region "Constructors"

        ''' <summary>
        ''' Creates a new ControlSetting object.
        ''' </summary>
        ''' <param name="node_control_setting_id">Node_control_setting_id.</param>
        ''' <param name="node_control_id">Node_control_id.</param>
        ''' <param name="property_name">Setting property name.</param>
        ''' <param name="value">Setting value.</param>
        ''' <param name="always_replicate_on_publish">Dictate if the setting should be always replicated (Inherit in children Nodes)</param>
        ''' <param name="created_date">Created_date.</param>
        ''' <param name="last_modified_date">Last_modified_date.</param>
        ''' <param name="last_modified_by">Last_modified_by.</param>
        Public Sub New _
            ( _
            node_control_setting_id As Integer, _
            node_control_id As Integer, _
            property_name As String, _
            value As String, _
            always_replicate_on_publish As Boolean, _
            created_date As DateTime, _
            last_modified_date As DateTime, _
            last_modified_by As String)
            ' Copies each value as given. It is used to map one DAL row into a ControlSetting.
            Me.node_control_setting_id = node_control_setting_id
            Me.node_control_id = node_control_id
            Me.property_name = property_name
            Me.value = value
            Me.always_replicate_on_publish = always_replicate_on_publish
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by
        End Sub

#End Region

#Region "Public Shared Methods"

        ''' <summary>
        ''' Returns a ControlSetting object filled with the data taken from the DB.
        ''' </summary>
        ''' <param name="node_control_setting_id">Node_control_setting_id.</param>
        ''' <returns>A ControlSetting object filled with the data taken from the DB.</returns>
        Public Shared Function GetControlSetting(node_control_setting_id As Integer) As ControlSetting
            ' Create a cacheKey
            Dim cacheKey As String = "controlsetting_controlsetting_" & node_control_setting_id.ToString()

            ' Setting 15 is stored under "controlsetting_controlsetting_15". All keys here start
            ' with "controlsetting_controlsetting", but the writes below purge different parts of
            ' that space, so check them when adding a key.
            Dim result As ControlSetting = Nothing
            ' Check if the policy enables caching
            If (ProviderSettings().EnableCaching And Not BizObject.Cache(cacheKey) Is Nothing) Then
                ' Get the item from the Cache
                result = CType(BizObject.Cache(cacheKey), ControlSetting)
            Else
                ' Get the item from the DAL
                result = GetControlSettingFromControlSettingDetails(CoreProvider.Control().GetControlSetting(node_control_setting_id))
                ' Cache the item
                CacheData(cacheKey, result)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Returns a collection of all the ControlSetting of the specified node control.
        ''' </summary>
        ''' <returns> A ControlSetting Collection filled with the data taken from the DB.</returns>
        Public Shared Function GetControlSettings(node_control_id As Integer) As List(Of ControlSetting)
            ' Create a cacheKey
            Dim cacheKey As String = "controlsetting_controlsettings_node_" & node_control_id.ToString()

            ' Node control 7 is stored under "controlsetting_controlsettings_node_7".
            Dim result As List(Of ControlSetting) = Nothing
            ' Check if the policy enables caching
            If (ProviderSettings().EnableCaching And Not BizObject.Cache(cacheKey) Is Nothing) Then
                ' Get the item from the Cache
                result = CType(BizObject.Cache(cacheKey), List(Of ControlSetting))
            Else
                ' Get the item from the DAL
                result = GetControlSettingCollectionFromControlSettingDetailsList(CoreProvider.Control().GetControlSettings(node_control_id))
                ' Cache the item
                CacheData(cacheKey, result)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Returns the ControlSetting of the specified node control, keyed by property name.
        ''' </summary>
        ''' <returns> A ControlSetting Dictionary filled with the data taken from the DB.</returns>
        Public Shared Function GetControlSettingsDictionary(node_control_id As Integer) As Dictionary(Of String, ControlSetting)
            ' Create a cacheKey
            Dim cacheKey As String = "controlsetting_controlsettings_node_dictionary_" & node_control_id.ToString()
            ' The list is fetched before the cache test, so a provider read can happen even when
            ' the dictionary itself is cached.
            Dim RecordList As List(Of ControlSetting) = GetControlSettings(node_control_id)
            ' Replaced by the cached instance on a hit, and filled only on a miss.
            Dim result As New Dictionary(Of String, ControlSetting)

            ' Check if the policy enables caching
            If (ProviderSettings().EnableCaching And Not BizObject.Cache(cacheKey) Is Nothing) Then
                ' Get the item from the Cache
                result = CType(BizObject.Cache(cacheKey), Dictionary(Of String, ControlSetting))
            Else

                Dim Record As ControlSetting = Nothing
                For Each Record In RecordList
                    ' Dictionary.Add throws ArgumentException when two settings share a
                    ' property_name, and ArgumentNullException when one is Nothing. Keys compare
                    ' case-sensitively, so "Width" and "width" are separate entries.
                    result.Add(Record.property_name, Record)
                Next
                ' Cache the item
                CacheData(cacheKey, result)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Updates the current instance in the database.
        ''' </summary>
        ''' <returns>True if the update is successful, False otherwise.</returns>
        Public Function Update() As Boolean
            Return UpdateControlSetting(node_control_setting_id, node_control_id, property_name, value, always_replicate_on_publish)
        End Function

        ''' <summary>
        ''' Deletes an entry from the database based on the value of the current instance's Node_control_setting_id property.
        ''' </summary>
        ''' <returns>True if delete is successful, False otherwise.</returns>
        Public Function Delete() As Boolean
            Dim itemDeleted As Boolean = DeleteControlSetting(node_control_setting_id)
            If itemDeleted Then
                ' Nothing assigned to an Integer is 0, so a deleted instance ends with id 0.
                node_control_setting_id = Nothing
            End If
            Return itemDeleted
        End Function

        ''' <summary>
        ''' Creates a new ControlSetting and uses the Provider to save it to the database.
        ''' </summary>
        ''' <param name="node_control_id">Node_control_id.</param>
        ''' <param name="property_name">Setting property name.</param>
        ''' <param name="Value">Setting value.</param>
        ''' <param name="always_replicate_on_publish">Dictate if the setting should be always replicated (Inherit in children Nodes)</param>
        ''' <returns>The primary key of the new item. If the method fails, the return value is 0.</returns>
        Public Shared Function InsertControlSetting(node_control_id As Integer, property_name As String, Value As String, Optional always_replicate_on_publish As Boolean = True) As Integer
            ' Create the DAL object
            Dim dalObject As New DAL.ControlSettingDetails _
            ( _
            0, _
            node_control_id, _
            ConvertNullToEmptyString(property_name), _
            ConvertNullToEmptyString(Value), _
            always_replicate_on_publish, _
                DateTime.MinValue, _
                DateTime.MinValue, _
                CurrentUserName)

            ' Save the item
            Dim node_control_setting_id As Integer = CoreProvider.Control().InsertControlSetting(dalObject)

            'purge all
            PurgeCacheItems("controlsetting_controlsettings")

            ' The purged string covers the list and dictionary keys. Single-item keys start
            ' "controlsetting_controlsetting_" and are left alone, because the new id has no entry
            ' yet. The purge runs even when the provider returns 0.
            Return node_control_setting_id
        End Function

        ''' <summary>
        ''' Updates an entry in the database based on its primary key.
        ''' </summary>
        ''' <param name="node_control_setting_id">Node_control_setting_id.</param>
        ''' <param name="node_control_id">Node_control_id.</param>
        ''' <param name="property_name">Setting property name.</param>
        ''' <param name="Value">Setting value.</param>
        ''' <param name="always_replicate_on_publish">Dictate if the setting should be always replicated (Inherit in children Nodes)</param>
        ''' <returns>True if the update is successful, False otherwise.</returns>
        Public Shared Function UpdateControlSetting(node_control_setting_id As Integer, node_control_id As Integer, property_name As String, Value As String, Optional always_replicate_on_publish As Boolean = True) As Boolean
            ' Create the DAL object
            Dim dalObject As New DAL.ControlSettingDetails _
            ( _
            node_control_setting_id, _
            node_control_id, _
            ConvertNullToEmptyString(property_name), _
            ConvertNullToEmptyString(Value), _
            always_replicate_on_publish, _
                DateTime.MinValue, _
                DateTime.MinValue, _
                CurrentUserName)

            ' Save the item
            Dim itemSaved As Boolean = CoreProvider.Control().UpdateControlSetting(dalObject)

            'purge all
            PurgeCacheItems("controlsetting_controlsettings_node_" & node_control_id.ToString)
            PurgeCacheItems("controlsetting_controlsettings_node_dictionary_" & node_control_id.ToString)
            'purge this item
            PurgeCacheItems("controlsetting_controlsetting_" & node_control_setting_id.ToString)

            ' Purges the list and dictionary keys of this node control and the key of this
            ' setting. The purge runs whether or not the save succeeded.
            Return itemSaved
        End Function

        ''' <summary>
        ''' Inserts or updates an entry in the database.
        ''' </summary>
        ''' <param name="node_control_id">Node_control_id.</param>
        ''' <param name="property_name">Setting property name.</param>
        ''' <param name="Value">Setting value.</param>
        ''' <param name="always_replicate_on_publish">Dictate if the setting should be always replicated (Inherit in children Nodes)</param>
        ''' <returns>True if the update is successful, False otherwise.</returns>
        Public Shared Function InsertUpdateControlSetting(node_control_id As Integer, property_name As String, Value As String, Optional always_replicate_on_publish As Boolean = True) As Boolean
            ' Create the DAL object
            Dim dalObject As New DAL.ControlSettingDetails _
            ( _
            0, _
            node_control_id, _
            property_name, _
            Value, _
            always_replicate_on_publish, _
            DateTime.MinValue, _
            DateTime.MinValue, _
            CurrentUserName)

            ' Save the item
            Dim itemSaved As Boolean = CoreProvider.Control().InsertUpdateControlSetting(dalObject)

            'purge all, single items too, since the id of an updated row is not known here
            PurgeCacheItems("controlsetting_controlsetting")

            ' Unlike InsertControlSetting and UpdateControlSetting, the strings go to the provider
            ' without ConvertNullToEmptyString, so Nothing reaches it unchanged. The id is 0
            ' whether the row ends up inserted or updated.
            Return itemSaved
        End Function

        ''' <summary>
        ''' Deletes an entry from the database based on its primary key.
        ''' </summary>
        ''' <param name="node_control_setting_id">ID of the control setting to delete.</param>
        ''' <returns>True if the delete is successful, False otherwise.</returns>
        Public Shared Function DeleteControlSetting(node_control_setting_id As Integer) As Boolean
            ' Delete the item
            Dim itemDeleted As Boolean = CoreProvider.Control().DeleteControlSetting(node_control_setting_id)

            'purge all
            PurgeCacheItems("controlsetting_controlsetting")
            ' "controlsetting_controlsetting" begins every key built here, so single items, lists
            ' and dictionaries of all node controls are cleared. Unlike DeleteComment, no event is
            ' raised.
            Return itemDeleted
        End Function

#End Region

#Region "Private Static Methods"

        ''' <summary>
        ''' recordset must not be Nothing, since For Each over Nothing throws
        ''' NullReferenceException.
        ''' </summary>
        Private Shared Function GetControlSettingCollectionFromControlSettingDetailsList(recordset As List(Of DAL.ControlSettingDetails)) As List(Of ControlSetting)
            Dim record As DAL.ControlSettingDetails = Nothing
            Dim collection As New List(Of ControlSetting)
            For Each record In recordset
                collection.Add(GetControlSettingFromControlSettingDetails(record))
            Next
            Return collection
        End Function

        ''' <summary>
        ''' A Nothing record maps to Nothing, which GetControlSetting then returns for a missing id.
        ''' </summary>
        Private Shared Function GetControlSettingFromControlSettingDetails(record As DAL.ControlSettingDetails) As ControlSetting
            If Not record Is Nothing Then
                Return New ControlSetting _
                ( _
                record.node_control_setting_id, _
                record.node_control_id, _
                record.property_name, _
                record.Value, _
                record.always_replicate_on_publish, _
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
