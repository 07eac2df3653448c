' Declares the abstract data provider for controls, their types, their per-placement settings,
' their placements on nodes and the HTML content of those placements. Instance resolves the
' subclass named by the Core component's "control" provider entry once and caches it in a shared
' field. The base constructor copies that entry's connection and caching settings into DataAccess.
' Each section pairs a collection mapper, which loops the reader and passes each row to a
' single-row mapper, with abstract operations for subclasses; the mappers are Protected Shared so
' subclasses can turn their own readers into detail objects.
Imports System.Data
Imports Alravia.Base
Imports Alravia.Base.DAL
Imports Alravia.Base.Configuration

Namespace DAL

    ''' Class [ControlDataProvider] 
    ''' A base class that provides data functionality for the controls object.
    ''' Note: controls can be either Themes or Modules
    Public MustInherit Class ControlDataProvider
        Inherits DataAccess

        'Instance of consuming application's data provider
        Private Shared _Instance As ControlDataProvider = Nothing

        'Return the application instance of the control data provider, given the configuration settings of the application 
        Public Shared Function Instance() As ControlDataProvider

            If _Instance Is Nothing Then
                ' The type name is read from configuration only on this first call. Changing the
                ' setting later has no effect for the life of the application domain, because
                ' nothing here clears the shared field. An unresolvable name makes CreateInstance
                ' throw, and a type not derived from ControlDataProvider fails the cast.
                _Instance = CType(Activator.CreateInstance(Type.GetType(Globals.Settings.Components.ComponentItem("Core").Providers.ProviderItem("control").ProviderType)), ControlDataProvider)
            End If
            Return _Instance
        End Function


        ' constructor
        Public Sub New()

            Dim settings As ProviderElement
            ' This is the same "control" entry that Instance reads, so the type that gets created
            ' and the connection settings it receives come from one configuration element.
            settings = Globals.Settings.Components.ComponentItem("Core").Providers.ProviderItem("control")

            ConnectionString = settings.ConnectionString
            EnableCaching = settings.EnableCaching
            CacheDuration = settings.CacheDuration
            settings = Nothing

        End Sub


        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''''''''''''''''''''''''''' Control '''''''''''''''''''''''''''
        'Data mapping function used to return collection of objects from the database reader.
        Protected Shared Function GetControlDetailsCollectionFromReader( _
          ByVal reader As IDataReader) As List(Of ControlDetails)
            Dim res As List(Of ControlDetails) = New List(Of ControlDetails)

            ' Read is called before each mapping, so an empty result yields an empty list. The
            ' reader ends past its last row and stays open for the caller to dispose.
            While reader.Read()
                res.Add(GetControlDetailsFromReader(reader))
            End While

            Return res
        End Function

        'Data mapping function used to return individual objects from the database reader.
        Protected Shared Function GetControlDetailsFromReader( _
          ByVal reader As IDataReader) As ControlDetails


            ' Arguments are positional and must track the ControlDetails constructor. has_editor,
            ' created_date and last_modified_date are cast directly and throw InvalidCastException
            ' on DBNull; ids and text columns go through the DataObject helpers.
            Return New ControlDetails(DataObject.ConvertDBNullToZeroInteger(reader("control_id")), _
          DataObject.ConvertDBNullToZeroInteger(reader("component_id")), _
          DataObject.ConvertDBNullToZeroInteger(reader("root_id")), _
          DataObject.ConvertDBNullToString(reader("Name")), _
          DataObject.ConvertDBNullToString(reader("ascx_source")), _
          DataObject.ConvertDBNullToString(reader("ascx_source_editor")), _
          CType(reader("has_editor"), Boolean), _
          CType(reader("created_date"), Date), _
          CType(reader("last_modified_date"), Date), _
          DataObject.ConvertDBNullToString(reader("last_modified_by")))

        End Function

        'Abstract Methods: derived classes must override these methods 
        Public MustOverride Function GetControl(ByVal control_id As Integer) As ControlDetails
        Public MustOverride Function GetControls() As List(Of ControlDetails)
        ''' <summary>
        ''' Overloaded by signature: the parameterless GetControls and this root_id version sit
        ''' alongside GetRootSpecificControls and GetSharedControls. Implementations decide how
        ''' these differ.
        ''' </summary>
        Public MustOverride Function GetControls(ByVal root_id As Integer) As List(Of ControlDetails)
        Public MustOverride Function GetRootSpecificControls(ByVal root_id As Integer) As List(Of ControlDetails)
        Public MustOverride Function GetSharedControls() As List(Of ControlDetails)
        Public MustOverride Function GetControlsByComponentID(ByVal component_id As Integer) As List(Of ControlDetails)
        Public MustOverride Function GetControlsByControlTypeID(ByVal control_type_id As Integer) As List(Of ControlDetails)
        ''' <summary>
        ''' Insert returns an Integer, while Update and Delete return Boolean. The implementing
        ''' subclass decides what those values mean.
        ''' </summary>
        Public MustOverride Function InsertControl(ByVal control As ControlDetails) As Integer
        Public MustOverride Function UpdateControl(ByVal control As ControlDetails) As Boolean
        Public MustOverride Function DeleteControl(ByVal control_id As Integer) As Boolean

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''''''''''''''''''''''''''' Control Type '''''''''''''''''''''''
        'Data mapping function used to return collection of objects from the database reader.
        Protected Shared Function GetControlTypeDetailsCollectionFromReader( _
          ByVal reader As IDataReader) As List(Of ControlTypeDetails)
            Dim res As List(Of ControlTypeDetails) = New List(Of ControlTypeDetails)

            ' Uses the same loop as the control mapper: one ControlTypeDetails per row and an
            ' empty list for no rows. The reader is left open.
            While reader.Read()
                res.Add(GetControlTypeDetailsFromReader(reader))
            End While

            Return res
        End Function

        'Data mapping function used to return individual objects from the database reader.
        Protected Shared Function GetControlTypeDetailsFromReader( _
          ByVal reader As IDataReader) As ControlTypeDetails


            ' Only the two date columns are cast directly, so they must be non-null. Name and
            ' Description use the string helper.
            Return New ControlTypeDetails(DataObject.ConvertDBNullToZeroInteger(reader("control_type_id")), _
          DataObject.ConvertDBNullToString(reader("Name")), _
          DataObject.ConvertDBNullToString(reader("Description")), _
          CType(reader("created_date"), Date), _
          CType(reader("last_modified_date"), Date), _
          DataObject.ConvertDBNullToString(reader("last_modified_by")))

        End Function

        'Abstract Methods: derived classes must override these methods 
        Public MustOverride Function GetControlType(ByVal control_type_id As Integer) As ControlTypeDetails
        Public MustOverride Function GetControlTypes() As List(Of ControlTypeDetails)
        Public MustOverride Function InsertControlType(ByVal record As ControlTypeDetails) As Integer
        Public MustOverride Function UpdateControlType(ByVal record As ControlTypeDetails) As Boolean
        Public MustOverride Function DeleteControlType(ByVal control_type_id As Integer) As Boolean


        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''''''''''''''''''''''''''' Control Setting '''''''''''''''''''''''
        'Data mapping function used to return collection of objects from the database reader.
        Protected Shared Function GetControlSettingDetailsCollectionFromReader( _
          ByVal reader As IDataReader) As List(Of ControlSettingDetails)
            Dim res As List(Of ControlSettingDetails) = New List(Of ControlSettingDetails)

            While reader.Read()
                res.Add(GetControlSettingDetailsFromReader(reader))
            End While

            Return res
        End Function

        'Data mapping function used to return individual objects from the database reader.
        Protected Shared Function GetControlSettingDetailsFromReader( _
          ByVal reader As IDataReader) As ControlSettingDetails


            ' A setting row is keyed to node_control_id, so it belongs to one placement of a
            ' control on a node rather than to the control itself. always_replicate_on_publish and
            ' the dates are cast directly and fail on DBNull.
            Return New ControlSettingDetails(DataObject.ConvertDBNullToZeroInteger(reader("node_control_setting_id")), _
          DataObject.ConvertDBNullToZeroInteger(reader("node_control_id")), _
          DataObject.ConvertDBNullToString(reader("property_name")), _
          DataObject.ConvertDBNullToString(reader("Value")), _
          CType(reader("always_replicate_on_publish"), Boolean), _
          CType(reader("created_date"), Date), _
          CType(reader("last_modified_date"), Date), _
          DataObject.ConvertDBNullToString(reader("last_modified_by")))

        End Function

        'Abstract Methods: derived classes must override these methods 
        Public MustOverride Function GetControlSetting(ByVal node_control_setting_id As Integer) As ControlSettingDetails
        ''' <summary>
        ''' Takes a node_control_id, so the result is the settings of a single placement.
        ''' </summary>
        Public MustOverride Function GetControlSettings(ByVal node_control_id As Integer) As List(Of ControlSettingDetails)

        Public MustOverride Function InsertControlSetting(ByVal setting As ControlSettingDetails) As Integer
        Public MustOverride Function UpdateControlSetting(ByVal setting As ControlSettingDetails) As Boolean
        ''' <summary>
        ''' Sits beside the separate Insert and Update methods. It returns only a Boolean, so unlike
        ''' InsertControlSetting it hands no Integer back to the caller.
        ''' </summary>
        Public MustOverride Function InsertUpdateControlSetting(ByVal setting As ControlSettingDetails) As Boolean
        Public MustOverride Function DeleteControlSetting(ByVal node_control_setting_id As Integer) As Boolean


        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''''''''''''''''''''''''''' Node Control Setting '''''''''''''''''''''''

        'Data mapping function used to return collection of objects from the database reader.
        Protected Shared Function GetNodeControlDetailsCollectionFromReader( _
          ByVal reader As IDataReader) As List(Of NodeControlDetails)
            Dim res As List(Of NodeControlDetails) = New List(Of NodeControlDetails)

            While reader.Read()
                res.Add(GetNodeControlDetailsFromReader(reader))
            End While

            Return res
        End Function

        'Data mapping function used to return individual objects from the database reader.
        Protected Shared Function GetNodeControlDetailsFromReader( _
          ByVal reader As IDataReader) As NodeControlDetails

            ' display and node_control_key are cast directly, as are the dates, and throw on
            ' DBNull. publish_id and sort_order pass through the integer helper. Arguments follow
            ' the NodeControlDetails constructor order.
            Return New NodeControlDetails(DataObject.ConvertDBNullToZeroInteger(reader("node_control_id")), _
            DataObject.ConvertDBNullToZeroInteger(reader("node_id")), _
            DataObject.ConvertDBNullToZeroInteger(reader("control_id")), _
            DataObject.ConvertDBNullToZeroInteger(reader("publish_id")), _
            DataObject.ConvertDBNullToString(reader("Name")), _
            DataObject.ConvertDBNullToString(reader("contentplaceholder")), _
            CType(reader("display"), Boolean), _
            DataObject.ConvertDBNullToZeroInteger(reader("sort_order")), _
            CType(reader("node_control_key"), Guid), _
            CType(reader("created_date"), Date), _
            CType(reader("last_modified_date"), Date), _
            DataObject.ConvertDBNullToString(reader("last_modified_by")))


        End Function

        'Data mapping function used to return collection of objects from the database reader.
        Protected Shared Function GetNodeControlHtmlDetailsCollectionFromReader( _
          ByVal reader As IDataReader) As List(Of NodeControlHtmlDetails)
            Dim res As List(Of NodeControlHtmlDetails) = New List(Of NodeControlHtmlDetails)

            While reader.Read()
                res.Add(GetNodeControlHtmlDetailsFromReader(reader))
            End While

            Return res
        End Function

        'Data mapping function used to return individual objects from the database reader.
        Protected Shared Function GetNodeControlHtmlDetailsFromReader( _
          ByVal reader As IDataReader) As NodeControlHtmlDetails


            ' content_html is cast with CType to String, so a DBNull in that column throws
            ' InvalidCastException. last_modified_by, by contrast, goes through
            ' ConvertDBNullToString.
            Return New NodeControlHtmlDetails(DataObject.ConvertDBNullToZeroInteger(reader("node_control_id")), _
          CType(reader("content_html"), String), _
          CType(reader("created_date"), Date), _
          CType(reader("last_modified_date"), Date), _
          DataObject.ConvertDBNullToString(reader("last_modified_by")))
        End Function


        'Abstract Methods: derived classes must override these methods 
        Public MustOverride Function GetNodeControl(ByVal node_control_id As Integer) As NodeControlDetails
        Public MustOverride Function GetNodeControls() As List(Of NodeControlDetails)
        Public MustOverride Function GetNodeControls(ByVal display As Boolean) As List(Of NodeControlDetails)

        Public MustOverride Function GetNodeControlsByNodeID(ByVal node_id As Integer, ByVal publish_id As Integer) As List(Of NodeControlDetails)
        ''' <summary>
        ''' This overload adds a display flag to the node and publish filter. The two-argument
        ''' version above carries no display argument.
        ''' </summary>
        Public MustOverride Function GetNodeControlsByNodeID(ByVal node_id As Integer, ByVal publish_id As Integer, ByVal display As Boolean) As List(Of NodeControlDetails)
        Public MustOverride Function GetNodeControlsByContentPlaceHolder(ByVal node_id As Integer, ByVal publish_id As Integer, ByVal contentplaceholder As String) As List(Of NodeControlDetails)
        ''' <summary>
        ''' Receives the list of placeholder names the caller considers valid, and returns node
        ''' controls for the node and publish id measured against that list.
        ''' </summary>
        Public MustOverride Function GetOrphanedNodeControlsByNodeID(ByVal node_id As Integer, ByVal publish_id As Integer, ByVal ValidContentPlaceHolders As List(Of String)) As List(Of NodeControlDetails)

        Public MustOverride Function GetNodeControlsByControlID(ByVal control_id As Integer) As List(Of NodeControlDetails)
        Public MustOverride Function GetNodeControlsByNodeIDAndControlID(ByVal node_id As Integer, ByVal control_id As Integer) As List(Of NodeControlDetails)

        ''' <summary>
        ''' Parameters come in the order publish_id then node_id, the reverse of the ByNodeID
        ''' methods. Both are Integer, so swapped arguments still compile.
        ''' </summary>
        Public MustOverride Function GetNodeControlsByPublishID(ByVal publish_id As Integer, ByVal node_id As Integer) As List(Of NodeControlDetails)

        Public MustOverride Function InsertNodeControl(ByVal nodecontrol As NodeControlDetails) As Integer
        Public MustOverride Function UpdateNodeControl(ByVal nodecontrol As NodeControlDetails) As Boolean
        Public MustOverride Function DeleteNodeControl(ByVal node_control_id As Integer) As Boolean

        ''' <summary>
        ''' Finds node controls through their settings by matching a property_name and a value, both
        ''' passed as strings.
        ''' </summary>
        Public MustOverride Function GetNodeControlsByControlSetting(ByVal property_name As String, ByVal value As String) As List(Of NodeControlDetails)

        ''' <summary>
        ''' Returns only a String for the placement. GetNodeControlHtml returns the full
        ''' NodeControlHtmlDetails record, including its audit fields.
        ''' </summary>
        Public MustOverride Function GetControlHtml(ByVal node_control_id As Integer) As String

        Public MustOverride Function GetNodeControlHtml(ByVal node_control_id As Integer) As NodeControlHtmlDetails
        ''' <summary>
        ''' One method covers both insert and update of a placement's HTML, keyed by the record's
        ''' node_control_id.
        ''' </summary>
        Public MustOverride Function InsertUpdateNodeControlHtml(ByVal record As NodeControlHtmlDetails) As Boolean
        Public MustOverride Function DeleteNodeControlHtml(ByVal node_control_id As Integer) As Boolean


    End Class


End Namespace
