' Implements the control data provider against SQL Server, turning each call into one stored
' procedure run on a fresh SqlConnection; orphaned node controls are the exception and use one
' parameterised text query. Every method follows the same order: build the command, add the
' parameters, open the connection, then run it through the inherited ExecuteReader,
' ExecuteNonQuery or ExecuteScalar helper. The result is turned into details objects, an id or a
' flag before the Using block closes the connection. Row mapping is left to inherited
' Get...FromReader and Get...CollectionFromReader helpers, which run while the connection is still
' open. No field of this class holds state; each call reads only the inherited ConnectionString,
' so the methods need no particular calling order.
Imports Alravia.Base.DAL
Imports System.Data.SqlClient

Namespace DAL.SqlClient

    ''' <summary>
    ''' Covers controls, control types, control settings, node controls, node control HTML and a
    ''' lookup of node controls by setting. The five single-record Get methods that use a reader
    ''' return Nothing when no row comes back. Every Update, Delete and InsertUpdate method returns
    ''' True only when exactly one affected row is reported. Each Insert method returns the id the
    ''' procedure writes to an output parameter.
    ''' </summary>
    Public Class SqlControlDataProvider
        Inherits ControlDataProvider

        ''' <summary>
        ''' Returns the first row mapped by GetControlDetailsFromReader, or Nothing when the
        ''' procedure returns no rows; any further rows are ignored.
        ''' </summary>
        Public Overrides Function GetControl(ByVal control_id As Integer) As ControlDetails

            ' The connection is created per call and disposed at End Using, so the reader must be
            ' consumed inside this block; reading it after the block would find the connection
            ' closed.
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetControl_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@control_id", Data.SqlDbType.Int).Value = control_id

                conn.Open()

                ' Starts as Nothing so an empty result falls through to the Return below
                ' unchanged.
                Dim rec As ControlDetails = Nothing

                ' The cast throws InvalidCastException if the inherited ExecuteReader hands back a
                ' reader of another type, so this method depends on it returning a SqlDataReader.
                Dim reader As SqlDataReader = CType(Me.ExecuteReader(dbCommand), SqlDataReader)
                If reader.Read() Then
                    rec = GetControlDetailsFromReader(reader)
                End If

                ' Returning from inside Using still disposes the connection, after rec has already
                ' been filled.
                Return rec

            End Using
        End Function

        Public Overrides Function GetControls() As System.Collections.Generic.List(Of ControlDetails)
            Dim results As System.Collections.Generic.List(Of ControlDetails) = Nothing

            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetControls_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                conn.Open()

                Dim reader = Me.ExecuteReader(dbCommand)
                ' The collection is built here, before End Using closes the connection, because
                ' the mapper reads rows from the live reader.
                results = GetControlDetailsCollectionFromReader(reader)
            End Using

            ' The result is whatever the collection mapper returned; it is Nothing only if that
            ' helper returns Nothing.
            Return results
        End Function

        Public Overrides Function GetControls(ByVal root_id As Integer) As System.Collections.Generic.List(Of ControlDetails)
            Dim results As System.Collections.Generic.List(Of ControlDetails) = Nothing

            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetControls_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                ' root_id is sent as given here, not passed through ConvertZeroIntegerToDBNull, so
                ' 0 reaches the procedure as 0.
                dbCommand.Parameters.Add("@root_id", Data.SqlDbType.Int).Value = root_id

                conn.Open()

                Dim reader = Me.ExecuteReader(dbCommand)
                results = GetControlDetailsCollectionFromReader(reader)
            End Using

            Return results
        End Function

        ''' <summary>
        ''' Uses a separate procedure from GetControls(root_id), so the two can return different
        ''' sets for the same root_id.
        ''' </summary>
        Public Overrides Function GetRootSpecificControls(ByVal root_id As Integer) As System.Collections.Generic.List(Of ControlDetails)
            Dim results As System.Collections.Generic.List(Of ControlDetails) = Nothing

            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetRootSpecificControls_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@root_id", Data.SqlDbType.Int).Value = root_id

                conn.Open()

                Dim reader = Me.ExecuteReader(dbCommand)
                results = GetControlDetailsCollectionFromReader(reader)
            End Using

            Return results
        End Function

        ''' <summary>
        ''' Takes no parameters; the procedure alone decides which controls count as shared.
        ''' </summary>
        Public Overrides Function GetSharedControls() As System.Collections.Generic.List(Of ControlDetails)
            Dim results As System.Collections.Generic.List(Of ControlDetails) = Nothing

            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetSharedControls_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                conn.Open()

                Dim reader = Me.ExecuteReader(dbCommand)
                results = GetControlDetailsCollectionFromReader(reader)
            End Using

            Return results
        End Function

        ''' <summary>
        ''' Lists the controls the procedure returns for one component id, mapped in the order the
        ''' procedure returns them.
        ''' </summary>
        Public Overrides Function GetControlsByComponentID(ByVal component_id As Integer) As System.Collections.Generic.List(Of ControlDetails)
            Dim results As System.Collections.Generic.List(Of ControlDetails) = Nothing

            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetControlsByComponentID_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@component_id", Data.SqlDbType.Int).Value = component_id

                conn.Open()

                Dim reader = Me.ExecuteReader(dbCommand)
                results = GetControlDetailsCollectionFromReader(reader)
            End Using

            Return results
        End Function

        ''' <summary>
        ''' Same reader-to-collection pattern as the other list methods, keyed by control type id.
        ''' </summary>
        Public Overrides Function GetControlsByControlTypeID(ByVal control_type_id As Integer) As System.Collections.Generic.List(Of ControlDetails)
            Dim results As System.Collections.Generic.List(Of ControlDetails) = Nothing

            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetControlsByControlTypeID_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@control_type_id", Data.SqlDbType.Int).Value = control_type_id

                conn.Open()

                Dim reader = Me.ExecuteReader(dbCommand)
                results = GetControlDetailsCollectionFromReader(reader)
            End Using

            Return results
        End Function

        ''' <summary>
        ''' Inserts a control and returns the new control_id that the procedure writes to the output
        ''' parameter.
        ''' </summary>
        Public Overrides Function InsertControl(ByVal control As ControlDetails) As Integer
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_InsertControl_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                ' component_id and root_id go through ConvertZeroIntegerToDBNull, so an unset
                ' integer id is handled by that helper rather than sent directly.
                dbCommand.Parameters.Add("@component_id", Data.SqlDbType.Int).Value = ConvertZeroIntegerToDBNull(control.component_id)
                dbCommand.Parameters.Add("@root_id", Data.SqlDbType.Int).Value = ConvertZeroIntegerToDBNull(control.root_id)
                ' Name and ascx_source are assigned as they stand; a Nothing string is not
                ' converted here, and SqlClient treats a parameter whose Value is Nothing as not
                ' supplied.
                dbCommand.Parameters.Add("@Name", Data.SqlDbType.NVarChar, 50).Value = control.Name
                dbCommand.Parameters.Add("@ascx_source", Data.SqlDbType.NVarChar, 500).Value = control.ascx_source
                ' Only the editor source goes through ConvertEmptyStringToDBNull; the other
                ' strings are sent unchanged.
                dbCommand.Parameters.Add("@ascx_source_editor", Data.SqlDbType.NVarChar, 500).Value = ConvertEmptyStringToDBNull(control.ascx_source_editor)
                dbCommand.Parameters.Add("@has_editor", Data.SqlDbType.Bit).Value = control.has_editor
                dbCommand.Parameters.Add("@last_modified_by", Data.SqlDbType.NVarChar, 50).Value = control.last_modified_by
                ' Output only: no value is sent; the procedure fills it, and it is read back after
                ' execution.
                dbCommand.Parameters.Add("@control_id", Data.SqlDbType.Int).Direction = Data.ParameterDirection.Output

                conn.Open()

                ' The row count is discarded; success is judged only by the output id read next.
                Me.ExecuteNonQuery(dbCommand)

                ' Must come after ExecuteNonQuery, since SqlClient fills output parameters only
                ' when the command completes. If the procedure leaves the output unset, its Value
                ' is DBNull and CInt throws InvalidCastException.
                Return CInt(dbCommand.Parameters("@control_id").Value)
            End Using
        End Function

        ''' <summary>
        ''' Sends every column, including control_id as the key, so fields left empty on the object
        ''' are written as they are. Returns True only for exactly one affected row.
        ''' </summary>
        Public Overrides Function UpdateControl(ByVal control As ControlDetails) As Boolean
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_UpdateControl_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                ' control_id is sent as given; unlike component_id and root_id it is not passed
                ' through ConvertZeroIntegerToDBNull.
                dbCommand.Parameters.Add("@control_id", Data.SqlDbType.Int).Value = control.control_id
                dbCommand.Parameters.Add("@component_id", Data.SqlDbType.Int).Value = ConvertZeroIntegerToDBNull(control.component_id)
                dbCommand.Parameters.Add("@root_id", Data.SqlDbType.Int).Value = ConvertZeroIntegerToDBNull(control.root_id)
                dbCommand.Parameters.Add("@Name", Data.SqlDbType.NVarChar, 50).Value = control.Name
                dbCommand.Parameters.Add("@ascx_source", Data.SqlDbType.NVarChar, 500).Value = control.ascx_source
                dbCommand.Parameters.Add("@ascx_source_editor", Data.SqlDbType.NVarChar, 500).Value = ConvertEmptyStringToDBNull(control.ascx_source_editor)
                dbCommand.Parameters.Add("@has_editor", Data.SqlDbType.Bit).Value = control.has_editor
                dbCommand.Parameters.Add("@last_modified_by", Data.SqlDbType.NVarChar, 50).Value = control.last_modified_by

                conn.Open()

                ' Any count other than 1 returns False, such as 0 when no row matched or 2 when
                ' more than one did.
                Return (Me.ExecuteNonQuery(dbCommand) = 1)
            End Using
        End Function

        ''' <summary>
        ''' Removes one control by id; returns False when the affected-row count is not exactly 1.
        ''' </summary>
        Public Overrides Function DeleteControl(ByVal control_id As Integer) As Boolean
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_DeleteControl_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@control_id", Data.SqlDbType.Int).Value = control_id

                conn.Open()

                ' A missing id usually gives a count of 0 and so returns False rather than
                ' throwing.
                Return (Me.ExecuteNonQuery(dbCommand) = 1)
            End Using
        End Function

        ' ************************************************************************************
        ' *** ControlType Methods                                                              
        ' ************************************************************************************
        Public Overrides Function GetControlType(ByVal control_type_id As Integer) As ControlTypeDetails

            ' Same single-row pattern as GetControl: the first row is mapped by
            ' GetControlTypeDetailsFromReader, otherwise Nothing is returned.
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_controltype_GetControlType_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@control_type_id", Data.SqlDbType.Int).Value = control_type_id

                conn.Open()

                Dim rec As ControlTypeDetails = Nothing

                ' The cast to SqlDataReader has the same dependency on the inherited ExecuteReader
                ' as in GetControl.
                Dim reader As SqlDataReader = CType(Me.ExecuteReader(dbCommand), SqlDataReader)
                If reader.Read() Then
                    rec = GetControlTypeDetailsFromReader(reader)
                End If

                Return rec

            End Using
        End Function

        ''' <summary>
        ''' Returns all control types the procedure yields, mapped while the connection is open.
        ''' </summary>
        Public Overrides Function GetControlTypes() As System.Collections.Generic.List(Of ControlTypeDetails)
            Dim results As System.Collections.Generic.List(Of ControlTypeDetails) = Nothing

            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_controltype_GetControlTypes_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                conn.Open()

                Dim reader = Me.ExecuteReader(dbCommand)
                results = GetControlTypeDetailsCollectionFromReader(reader)
            End Using

            Return results
        End Function

        Public Overrides Function InsertControlType(ByVal record As ControlTypeDetails) As Integer
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_controltype_InsertControlType_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                ' With only shortens the calls; every parameter is added to this command's
                ' collection.
                With dbCommand.Parameters
                    .Add("@Name", Data.SqlDbType.NVarChar, 50).Value = record.Name
                    .Add("@Description", Data.SqlDbType.NVarChar, 50).Value = record.Description
                    .Add("@last_modified_by", Data.SqlDbType.NVarChar, 50).Value = record.last_modified_by
                    ' Output only; read back after ExecuteNonQuery below.
                    .Add("@control_type_id", Data.SqlDbType.Int).Direction = Data.ParameterDirection.Output
                End With

                conn.Open()

                Me.ExecuteNonQuery(dbCommand)

                ' CInt throws if the procedure leaves @control_type_id as DBNull.
                Return CInt(dbCommand.Parameters("@control_type_id").Value)
            End Using
        End Function

        ''' <summary>
        ''' Overwrites Name, Description and last_modified_by for the given control_type_id; True
        ''' only for exactly one affected row.
        ''' </summary>
        Public Overrides Function UpdateControlType(ByVal record As ControlTypeDetails) As Boolean
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_controltype_UpdateControlType_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                With dbCommand.Parameters
                    .Add("@control_type_id", Data.SqlDbType.Int).Value = record.control_type_id
                    .Add("@Name", Data.SqlDbType.NVarChar, 50).Value = record.Name
                    .Add("@Description", Data.SqlDbType.NVarChar, 50).Value = record.Description
                    .Add("@last_modified_by", Data.SqlDbType.NVarChar, 50).Value = record.last_modified_by
                End With

                conn.Open()

                ' 0 affected rows, for example an unknown id, gives False.
                Return (Me.ExecuteNonQuery(dbCommand) = 1)
            End Using
        End Function

        ''' <summary>
        ''' Deletes one control type; the count check treats anything other than one row as failure.
        ''' </summary>
        Public Overrides Function DeleteControlType(ByVal control_type_id As Integer) As Boolean
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_controltype_DeleteControlType_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@control_type_id", Data.SqlDbType.Int).Value = control_type_id

                conn.Open()

                Return (Me.ExecuteNonQuery(dbCommand) = 1)
            End Using
        End Function

        ' ************************************************************************************
        ' *** ControlSetting Methods                                                          
        ' ************************************************************************************
        Public Overrides Function GetControlSetting(ByVal node_control_setting_id As Integer) As ControlSettingDetails

            ' Reads one control setting by its node_control_setting_id; Nothing when no row is
            ' returned.
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetControlSetting_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                ' The key is the per-node setting id, not node_control_id; GetControlSettings
                ' below uses node_control_id.
                dbCommand.Parameters.Add("@node_control_setting_id", Data.SqlDbType.Int).Value = node_control_setting_id

                conn.Open()

                Dim rec As ControlSettingDetails = Nothing

                ' The row is mapped by GetControlSettingDetailsFromReader before the connection
                ' closes.
                Dim reader As SqlDataReader = CType(Me.ExecuteReader(dbCommand), SqlDataReader)
                If reader.Read() Then
                    rec = GetControlSettingDetailsFromReader(reader)
                End If

                Return rec

            End Using
        End Function

        ''' <summary>
        ''' Returns every setting the procedure finds for one node control.
        ''' </summary>
        Public Overrides Function GetControlSettings(ByVal node_control_id As Integer) As System.Collections.Generic.List(Of ControlSettingDetails)
            Dim results As System.Collections.Generic.List(Of ControlSettingDetails) = Nothing

            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetControlSettings_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@node_control_id", Data.SqlDbType.Int).Value = node_control_id

                conn.Open()

                Dim reader = Me.ExecuteReader(dbCommand)
                results = GetControlSettingDetailsCollectionFromReader(reader)
            End Using

            Return results
        End Function

        ''' <summary>
        ''' Inserts one setting and returns the new node_control_setting_id from the output
        ''' parameter.
        ''' </summary>
        Public Overrides Function InsertControlSetting(ByVal setting As ControlSettingDetails) As Integer
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_InsertControlSetting_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                ' Value is sent unchanged here, whereas InsertUpdateControlSetting passes it
                ' through ConvertEmptyStringToDBNull, so the two paths can store an empty value
                ' differently.
                dbCommand.Parameters.Add("@node_control_id", Data.SqlDbType.Int).Value = setting.node_control_id
                dbCommand.Parameters.Add("@property_name", Data.SqlDbType.NVarChar, 50).Value = setting.property_name
                dbCommand.Parameters.Add("@Value", Data.SqlDbType.NVarChar, 255).Value = setting.Value
                dbCommand.Parameters.Add("@always_replicate_on_publish", Data.SqlDbType.Bit).Value = setting.always_replicate_on_publish
                ' last_modified_by goes through ConvertEmptyStringToDBNull here, while the
                ' control, control type and node control methods send it unchanged.
                dbCommand.Parameters.Add("@last_modified_by", Data.SqlDbType.NVarChar, 50).Value = ConvertEmptyStringToDBNull(setting.last_modified_by)
                dbCommand.Parameters.Add("@node_control_setting_id", Data.SqlDbType.Int).Direction = Data.ParameterDirection.Output

                conn.Open()

                Me.ExecuteNonQuery(dbCommand)

                ' Read after execution; CInt throws if the output is DBNull.
                Return CInt(dbCommand.Parameters("@node_control_setting_id").Value)
            End Using
        End Function

        ''' <summary>
        ''' Updates a setting located by node_control_setting_id; True only for exactly one affected
        ''' row.
        ''' </summary>
        Public Overrides Function UpdateControlSetting(ByVal setting As ControlSettingDetails) As Boolean
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_UpdateControlSetting_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@node_control_setting_id", Data.SqlDbType.Int).Value = setting.node_control_setting_id
                dbCommand.Parameters.Add("@node_control_id", Data.SqlDbType.Int).Value = setting.node_control_id
                dbCommand.Parameters.Add("@property_name", Data.SqlDbType.NVarChar, 50).Value = setting.property_name
                dbCommand.Parameters.Add("@Value", Data.SqlDbType.NVarChar, 255).Value = setting.Value
                dbCommand.Parameters.Add("@always_replicate_on_publish", Data.SqlDbType.Bit).Value = setting.always_replicate_on_publish
                ' Same empty-string handling as InsertControlSetting, so both write
                ' last_modified_by alike.
                dbCommand.Parameters.Add("@last_modified_by", Data.SqlDbType.NVarChar, 50).Value = ConvertEmptyStringToDBNull(setting.last_modified_by)
                conn.Open()

                Return (Me.ExecuteNonQuery(dbCommand) = 1)
            End Using
        End Function

        ''' <summary>
        ''' Sends no setting id, only node_control_id and property_name, so the procedure receives
        ''' nothing else to find an existing row by. It returns a Boolean, not a new id, so callers
        ''' cannot get the id of an inserted row from this call.
        ''' </summary>
        Public Overrides Function InsertUpdateControlSetting(ByVal setting As ControlSettingDetails) As Boolean
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_InsertUpdateControlSetting_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@node_control_id", Data.SqlDbType.Int).Value = setting.node_control_id
                dbCommand.Parameters.Add("@property_name", Data.SqlDbType.NVarChar, 50).Value = setting.property_name
                ' Value goes through ConvertEmptyStringToDBNull here but not in
                ' InsertControlSetting or UpdateControlSetting.
                dbCommand.Parameters.Add("@Value", Data.SqlDbType.NVarChar, 255).Value = ConvertEmptyStringToDBNull(setting.Value)
                dbCommand.Parameters.Add("@always_replicate_on_publish", Data.SqlDbType.Bit).Value = setting.always_replicate_on_publish
                dbCommand.Parameters.Add("@last_modified_by", Data.SqlDbType.NVarChar, 50).Value = ConvertEmptyStringToDBNull(setting.last_modified_by)
                conn.Open()

                ' True only when the procedure reports exactly one affected row, whether it
                ' inserted or updated.
                Return (Me.ExecuteNonQuery(dbCommand) = 1)
            End Using
        End Function

        ''' <summary>
        ''' Deletes one setting by its own id; any count other than 1 gives False.
        ''' </summary>
        Public Overrides Function DeleteControlSetting(ByVal node_control_setting_id As Integer) As Boolean
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_DeleteControlSetting_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@node_control_setting_id", Data.SqlDbType.Int).Value = node_control_setting_id

                conn.Open()

                Return (Me.ExecuteNonQuery(dbCommand) = 1)
            End Using
        End Function

        ' ************************************************************************************
        ' *** NodeControl Methods                                                          
        ' ************************************************************************************
        Public Overrides Function GetNodeControl(ByVal node_control_id As Integer) As NodeControlDetails

            ' Reads one node control by id; Nothing when the procedure returns no row.
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetNodeControl_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@node_control_id", Data.SqlDbType.Int).Value = node_control_id

                conn.Open()

                Dim rec As NodeControlDetails = Nothing

                Dim reader As SqlDataReader = CType(Me.ExecuteReader(dbCommand), SqlDataReader)
                If reader.Read() Then
                    rec = GetNodeControlDetailsFromReader(reader)
                End If

                Return rec

            End Using
        End Function

        Public Overrides Function GetNodeControls() As System.Collections.Generic.List(Of NodeControlDetails)
            Dim results As System.Collections.Generic.List(Of NodeControlDetails) = Nothing

            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetNodeControls_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                conn.Open()

                Dim reader = Me.ExecuteReader(dbCommand)
                results = GetNodeControlDetailsCollectionFromReader(reader)
            End Using

            Return results
        End Function

        Public Overrides Function GetNodeControls(ByVal display As Boolean) As System.Collections.Generic.List(Of NodeControlDetails)
            Dim results As System.Collections.Generic.List(Of NodeControlDetails) = Nothing

            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetNodeControls_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@display", Data.SqlDbType.Bit).Value = display

                conn.Open()

                Dim reader = Me.ExecuteReader(dbCommand)
                results = GetNodeControlDetailsCollectionFromReader(reader)
            End Using

            Return results
        End Function

        ''' <summary>
        ''' Lists the node controls the procedure returns for one control id.
        ''' </summary>
        Public Overrides Function GetNodeControlsByControlID(ByVal control_id As Integer) As System.Collections.Generic.List(Of NodeControlDetails)
            Dim results As System.Collections.Generic.List(Of NodeControlDetails) = Nothing

            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetNodeControlsByControlID_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@control_id", Data.SqlDbType.Int).Value = control_id

                conn.Open()

                Dim reader = Me.ExecuteReader(dbCommand)
                results = GetNodeControlDetailsCollectionFromReader(reader)
            End Using

            Return results
        End Function

        ''' <summary>
        ''' Sends both ids as given; neither goes through ConvertZeroIntegerToDBNull.
        ''' </summary>
        Public Overrides Function GetNodeControlsByNodeIDAndControlID(ByVal node_id As Integer, ByVal control_id As Integer) As System.Collections.Generic.List(Of NodeControlDetails)
            Dim results As System.Collections.Generic.List(Of NodeControlDetails) = Nothing

            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetNodeControlsByNodeIDAndControlID_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@node_id", Data.SqlDbType.Int).Value = node_id
                dbCommand.Parameters.Add("@control_id", Data.SqlDbType.Int).Value = control_id

                conn.Open()

                Dim reader = Me.ExecuteReader(dbCommand)
                results = GetNodeControlDetailsCollectionFromReader(reader)
            End Using

            Return results
        End Function

        ''' <summary>
        ''' node_id is sent as given, while publish_id goes through ConvertZeroIntegerToDBNull.
        ''' </summary>
        Public Overrides Function GetNodeControlsByNodeID(ByVal node_id As Integer, ByVal publish_id As Integer) As System.Collections.Generic.List(Of NodeControlDetails)
            Dim results As System.Collections.Generic.List(Of NodeControlDetails) = Nothing

            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetNodeControlsByNodeID_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@node_id", Data.SqlDbType.Int).Value = node_id
                ' The conversion helper decides what a publish_id of 0 becomes before it reaches
                ' the procedure.
                dbCommand.Parameters.Add("@publish_id", Data.SqlDbType.Int).Value = ConvertZeroIntegerToDBNull(publish_id)

                conn.Open()

                Dim reader = Me.ExecuteReader(dbCommand)
                results = GetNodeControlDetailsCollectionFromReader(reader)
            End Using

            Return results
        End Function

        Public Overrides Function GetNodeControlsByNodeID(ByVal node_id As Integer, ByVal publish_id As Integer, ByVal display As Boolean) As System.Collections.Generic.List(Of NodeControlDetails)
            Dim results As System.Collections.Generic.List(Of NodeControlDetails) = Nothing

            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetNodeControlsByNodeID_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@node_id", Data.SqlDbType.Int).Value = node_id
                dbCommand.Parameters.Add("@publish_id", Data.SqlDbType.Int).Value = ConvertZeroIntegerToDBNull(publish_id)
                ' Omitting this parameter, as the other overload does, leaves display to the
                ' procedure's default.
                dbCommand.Parameters.Add("@display", Data.SqlDbType.Bit).Value = display

                conn.Open()

                Dim reader = Me.ExecuteReader(dbCommand)
                results = GetNodeControlDetailsCollectionFromReader(reader)
            End Using

            Return results
        End Function

        ''' <summary>
        ''' The argument order is publish_id first, then node_id, the reverse of
        ''' GetNodeControlsByNodeID.
        ''' </summary>
        Public Overrides Function GetNodeControlsByPublishID(ByVal publish_id As Integer, ByVal node_id As Integer) As System.Collections.Generic.List(Of NodeControlDetails)
            Dim results As System.Collections.Generic.List(Of NodeControlDetails) = Nothing

            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetNodeControlsByPublishID_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                ' Here publish_id is sent as given and node_id is the one passed through
                ' ConvertZeroIntegerToDBNull, the opposite of the by-node methods.
                dbCommand.Parameters.Add("@publish_id", Data.SqlDbType.Int).Value = publish_id
                dbCommand.Parameters.Add("@node_id", Data.SqlDbType.Int).Value = ConvertZeroIntegerToDBNull(node_id)

                conn.Open()

                Dim reader = Me.ExecuteReader(dbCommand)
                results = GetNodeControlDetailsCollectionFromReader(reader)
            End Using

            Return results
        End Function

        ''' <summary>
        ''' Filters one node's controls by content placeholder name; publish_id goes through
        ''' ConvertZeroIntegerToDBNull as in the by-node methods.
        ''' </summary>
        Public Overrides Function GetNodeControlsByContentPlaceHolder(ByVal node_id As Integer, ByVal publish_id As Integer, ByVal contentplaceholder As String) As System.Collections.Generic.List(Of NodeControlDetails)
            Dim results As System.Collections.Generic.List(Of NodeControlDetails) = Nothing

            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetNodeControlsByContentPlaceHolder_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@node_id", Data.SqlDbType.Int).Value = node_id
                dbCommand.Parameters.Add("@publish_id", Data.SqlDbType.Int).Value = ConvertZeroIntegerToDBNull(publish_id)
                ' The placeholder name is sent as a parameter, so its text never becomes part of
                ' the SQL.
                dbCommand.Parameters.Add("@contentplaceholder", Data.SqlDbType.NVarChar, 50).Value = contentplaceholder

                conn.Open()

                Dim reader = Me.ExecuteReader(dbCommand)
                results = GetNodeControlDetailsCollectionFromReader(reader)
            End Using

            Return results
        End Function

        ''' <summary>
        ''' Finds a node's controls whose contentplaceholder is not in the valid list, using dynamic
        ''' text SQL because a stored procedure cannot take a variable-length IN list. Each valid
        ''' name gets its own parameter, so the names never enter the SQL text.
        ''' </summary>
        Public Overrides Function GetOrphanedNodeControlsByNodeID(ByVal node_id As Integer, _
                                                                  ByVal publish_id As Integer, _
                                                                  ByVal ValidContentPlaceHolders As List(Of String)) As System.Collections.Generic.List(Of NodeControlDetails)

            ' phStr collects the parameter names and phValues their values in the same order, so
            ' the name @phN always pairs with phValues(N).
            Dim phStr As String = ""
            Dim ph As String = Nothing
            Dim phValues As New List(Of String)
            ' Iterating a ValidContentPlaceHolders that is Nothing throws NullReferenceException;
            ' an empty list skips the loop.
            For Each ph In ValidContentPlaceHolders
                If phStr.Length > 0 Then
                    phStr = phStr & ","
                End If
                ' phValues.Count is read before Add, so the first name is @ph0. For example, the
                ' list main, side gives phStr "@ph0,@ph1" and phValues holding main and side.
                phStr = phStr & "@ph" & phValues.Count.ToString()
                phValues.Add(ph)
            Next

            ' An empty list would leave "NOT IN ()", which is a T-SQL syntax error; the literal ''
            ' keeps the list non-empty, so every row whose placeholder is not '' counts as
            ' orphaned.
            If String.IsNullOrEmpty(phStr) Then phStr = "''"

            ' node_id and publish_id are Integers, so formatting them gives only digits.
            ' publish_id is not passed through ConvertZeroIntegerToDBNull here, so 0 produces
            ' "publish_id=0". Rows with a NULL publish_id always match. For example, node 5,
            ' publish 3 and two names give "WHERE node_id=5 AND (publish_id=3 OR publish_id IS
            ' NULL) AND contentplaceholder NOT IN (@ph0,@ph1) ORDER BY sort_order".
            Dim sql As String = String.Format("SELECT * FROM alravia_nodecontrol_tbl (NOLOCK) WHERE node_id={0} AND (publish_id={1} OR publish_id IS NULL) AND contentplaceholder NOT IN ({2}) ORDER BY sort_order", node_id, publish_id, phStr)

            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand(sql, conn)
                ' Text rather than StoredProcedure, since the command is the SQL built above.
                dbCommand.CommandType = Data.CommandType.Text

                ' One parameter is added per collected name, matching the @phN placeholders in
                ' phStr.
                For i As Integer = 0 To phValues.Count - 1
                    ' A Nothing entry is sent as an empty string rather than a null value.
                    dbCommand.Parameters.Add("@ph" & i.ToString(), Data.SqlDbType.NVarChar, 255).Value = If(phValues(i), "")
                Next

                conn.Open()

                Dim reader = Me.ExecuteReader(dbCommand)
                ' Returning inside Using still lets the mapper read every row before the
                ' connection is disposed.
                Return GetNodeControlDetailsCollectionFromReader(reader)
            End Using
        End Function

        Public Overrides Function InsertNodeControl(ByVal nodecontrol As NodeControlDetails) As Integer
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_InsertNodeControl_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@node_id", Data.SqlDbType.Int).Value = nodecontrol.node_id
                dbCommand.Parameters.Add("@control_id", Data.SqlDbType.Int).Value = nodecontrol.control_id
                ' publish_id goes through ConvertZeroIntegerToDBNull, matching how the by-node
                ' reads send it.
                dbCommand.Parameters.Add("@publish_id", Data.SqlDbType.Int).Value = ConvertZeroIntegerToDBNull(nodecontrol.publish_id)
                ' Name goes through ConvertEmptyStringToDBNull, while contentplaceholder and
                ' last_modified_by are sent unchanged.
                dbCommand.Parameters.Add("@Name", Data.SqlDbType.NVarChar, 50).Value = ConvertEmptyStringToDBNull(nodecontrol.Name)
                dbCommand.Parameters.Add("@contentplaceholder", Data.SqlDbType.NVarChar, 255).Value = nodecontrol.contentplaceholder
                dbCommand.Parameters.Add("@display", Data.SqlDbType.Bit).Value = nodecontrol.display
                dbCommand.Parameters.Add("@last_modified_by", Data.SqlDbType.NVarChar, 50).Value = nodecontrol.last_modified_by
                ' Output only, filled by the procedure and read after ExecuteNonQuery.
                dbCommand.Parameters.Add("@node_control_id", Data.SqlDbType.Int).Direction = Data.ParameterDirection.Output
                conn.Open()

                Me.ExecuteNonQuery(dbCommand)
                ' CInt throws if the procedure returns no id.
                Return CInt(dbCommand.Parameters("@node_control_id").Value)
            End Using

        End Function

        ''' <summary>
        ''' Writes every column of the node control, including sort_order, for the given
        ''' node_control_id; True only for exactly one affected row.
        ''' </summary>
        Public Overrides Function UpdateNodeControl(ByVal nodecontrol As NodeControlDetails) As Boolean
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_UpdateNodeControl_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@node_control_id", Data.SqlDbType.Int).Value = nodecontrol.node_control_id
                dbCommand.Parameters.Add("@node_id", Data.SqlDbType.Int).Value = nodecontrol.node_id
                dbCommand.Parameters.Add("@control_id", Data.SqlDbType.Int).Value = nodecontrol.control_id
                dbCommand.Parameters.Add("@publish_id", Data.SqlDbType.Int).Value = ConvertZeroIntegerToDBNull(nodecontrol.publish_id)
                dbCommand.Parameters.Add("@Name", Data.SqlDbType.NVarChar, 50).Value = ConvertEmptyStringToDBNull(nodecontrol.Name)
                dbCommand.Parameters.Add("@contentplaceholder", Data.SqlDbType.NVarChar, 255).Value = nodecontrol.contentplaceholder
                ' sort_order is sent as held on the object, so callers reordering controls must
                ' set it before calling.
                dbCommand.Parameters.Add("@sort_order", Data.SqlDbType.Int).Value = nodecontrol.sort_order
                dbCommand.Parameters.Add("@display", Data.SqlDbType.Bit).Value = nodecontrol.display
                dbCommand.Parameters.Add("@last_modified_by", Data.SqlDbType.NVarChar, 50).Value = nodecontrol.last_modified_by

                conn.Open()

                Return (Me.ExecuteNonQuery(dbCommand) = 1)
            End Using
        End Function

        ''' <summary>
        ''' Deletes one node control by id; any count other than 1 gives False.
        ''' </summary>
        Public Overrides Function DeleteNodeControl(ByVal node_control_id As Integer) As Boolean
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_DeleteNodeControl_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@node_control_id", Data.SqlDbType.Int).Value = node_control_id

                conn.Open()

                Return (Me.ExecuteNonQuery(dbCommand) = 1)
            End Using
        End Function

        ' ************************************************************************************
        ' *** NodeControl Setting methods
        ' ************************************************************************************
        Public Overrides Function GetNodeControlsByControlSetting(ByVal property_name As String, ByVal value As String) As System.Collections.Generic.List(Of NodeControlDetails)
            ' Finds node controls through their settings, matching a property name and value, both
            ' sent as given without null conversion.
            Dim results As System.Collections.Generic.List(Of NodeControlDetails) = Nothing

            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetNodeControlsByControlSetting_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                ' Both strings are parameters, not SQL text; a Nothing string is treated by
                ' SqlClient as not supplied.
                dbCommand.Parameters.Add("@property_name", Data.SqlDbType.NVarChar, 50).Value = property_name
                dbCommand.Parameters.Add("@Value", Data.SqlDbType.NVarChar, 255).Value = value

                conn.Open()

                Dim reader = Me.ExecuteReader(dbCommand)
                results = GetNodeControlDetailsCollectionFromReader(reader)
            End Using

            Return results
        End Function

        ' ************************************************************************************
        ' *** NodeControlHtml methods
        ' ************************************************************************************
        Public Overrides Function GetControlHtml(ByVal node_control_id As Integer) As String
            ' Returns only the HTML text of one node control, using a scalar call rather than a
            ' reader.
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetControlHtml_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@node_control_id", Data.SqlDbType.Int).Value = node_control_id

                conn.Open()

                ' The scalar result, the first column of the first row, goes through
                ' ConvertDBNullToString before being returned as a String.
                Return ConvertDBNullToString(Me.ExecuteScalar(dbCommand))
            End Using
        End Function

        Public Overrides Function GetNodeControlHtml(ByVal node_control_id As Integer) As NodeControlHtmlDetails

            ' Returns the full HTML record mapped by GetNodeControlHtmlDetailsFromReader, or
            ' Nothing when no row comes back.
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_GetNodeControlHtml_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@node_control_id", Data.SqlDbType.Int).Value = node_control_id
                conn.Open()

                Dim rec As NodeControlHtmlDetails = Nothing

                Dim reader As SqlDataReader = CType(Me.ExecuteReader(dbCommand), SqlDataReader)
                If reader.Read() Then
                    rec = GetNodeControlHtmlDetailsFromReader(reader)
                End If

                Return rec

            End Using
        End Function

        ''' <summary>
        ''' Sends no separate id for the HTML row, only node_control_id, so each call names one node
        ''' control; True only when exactly one row is reported as affected.
        ''' </summary>
        Public Overrides Function InsertUpdateNodeControlHtml(ByVal record As NodeControlHtmlDetails) As Boolean
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_InsertUpdateNodeControlHtml_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                With dbCommand.Parameters
                    .Add("@node_control_id", Data.SqlDbType.Int).Value = record.node_control_id
                    ' NText takes no size argument; content_html goes through
                    ' ConvertEmptyStringToDBNull before it is sent.
                    .Add("@content_html", Data.SqlDbType.NText).Value = ConvertEmptyStringToDBNull(record.content_html)
                    .Add("@last_modified_by", Data.SqlDbType.NVarChar, 50).Value = ConvertEmptyStringToDBNull(record.last_modified_by)
                End With
                conn.Open()

                Return (Me.ExecuteNonQuery(dbCommand) = 1)
            End Using
        End Function

        ''' <summary>
        ''' Removes the HTML stored for one node control; any count other than 1 gives False.
        ''' </summary>
        Public Overrides Function DeleteNodeControlHtml(ByVal node_control_id As Integer) As Boolean
            Using conn As New SqlConnection(Me.ConnectionString)
                Dim dbCommand As New SqlCommand("alravia_core_control_DeleteNodeControlHtml_sp", conn)
                dbCommand.CommandType = Data.CommandType.StoredProcedure

                dbCommand.Parameters.Add("@node_control_id", Data.SqlDbType.Int).Value = node_control_id

                conn.Open()

                Return (Me.ExecuteNonQuery(dbCommand) = 1)
            End Using
        End Function

    End Class

End Namespace
