' Defines the abstract data-access layer for roots, plus the shared code that concrete root
' providers reuse. Both the settings and the concrete type come from the "root" provider entry of
' the Core component configuration. The constructor copies the connection and caching values, and
' Instance creates the configured subclass once and hands it back on every later call. Subclasses
' turn their query results into RootDetails through the row-mapping functions.
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports System.Configuration
Imports System.Web

Imports Alravia.Base

Namespace DAL

    '************************************************************************/
    ' rootdataprovider
    '/************************************************************************

    Public MustInherit Class RootDataProvider
        Inherits Alravia.Base.DAL.DataAccess

        ' constructor

        Public Sub New()
            ' Runs for every subclass. A missing "root" entry makes the lookup fail here, before
            ' any query is made.
            Dim provider As Alravia.Base.Configuration.ProviderElement = Alravia.Base.Globals.Settings.Components("Core").Providers("root")
            Me.ConnectionString = provider.ConnectionString
            Me.EnableCaching = provider.EnableCaching
            Me.CacheDuration = provider.CacheDuration
            ' Only drops the local reference, since the values are already stored on the instance.
            provider = Nothing
        End Sub

        '**** static methods

        Protected Shared Function GetRootDetailsCollectionFromReader(ByVal reader As IDataReader) As List(Of RootDetails)

            ' Reads every remaining row in order. A result with no rows yields an empty list
            ' rather than Nothing.
            Dim rootdetailscollection As New List(Of RootDetails)

            While reader.Read()
                rootdetailscollection.Add(GetRootDetailsFromReader(reader))
            End While

            Return rootdetailscollection

        End Function 'GetRootDetailsCollectionFromReader

        Protected Shared Function GetRootDetailsFromReader(ByVal reader As IDataReader) As RootDetails

            ' Maps the current row only, so Read must already have returned True. Each column is
            ' read into a local and then passed by position to RootDetails, so the argument order
            ' below must match that constructor.
            Dim objRoot_id As Integer = ConvertDBNullToZeroInteger(reader("root_id"))
            Dim objName As String = ConvertDBNullToString(reader("name"))
            Dim objDescription As String = ConvertDBNullToString(reader("description"))
            ' website_key, both flags and both dates are taken straight from the column with no
            ' DBNull handling. A null in any of them fails the implicit conversion with
            ' InvalidCastException.
            Dim objWebsite_key As Guid = reader("website_key")
            Dim objAdmin_initial_root As Boolean = reader("admin_initial_root")
            Dim objDefault_node_id As Integer = ConvertDBNullToZeroInteger(reader("default_node_id"))
            Dim objChild_layout_node_id As Integer = ConvertDBNullToZeroInteger(reader("child_layout_node_id"))
            Dim objEmbedded_control_node_id As Integer = ConvertDBNullToZeroInteger(reader("embedded_control_node_id"))
            Dim objEnforce_primary_domain As Boolean = reader("enforce_primary_domain")
            Dim objCreated_date As DateTime = reader("created_date")
            Dim objLast_modified_date As DateTime = reader("last_modified_date")
            Dim objLast_modified_by As String = ConvertDBNullToString(reader("last_modified_by"))

            Return New RootDetails( _
                objRoot_id _
                , objName _
                , objDescription _
                , objWebsite_key _
                , objAdmin_initial_root _
                , objDefault_node_id _
                , objChild_layout_node_id _
                , objEmbedded_control_node_id _
                , objEnforce_primary_domain _
                , objCreated_date _
                , objLast_modified_date _
                , objLast_modified_by _
                )


        End Function 'GetRootDetailsFromReader

        ' singleton pattern using a configured provider

        Private Shared _Instance As RootDataProvider = Nothing

        ' singleton static method
        Public Shared Function Instance() As RootDataProvider

            ' The provider is created on the first call and cached for later calls. If
            ' ProviderType cannot be resolved, Type.GetType returns Nothing and CreateInstance
            ' throws ArgumentNullException. A type that is not a RootDataProvider fails the CType.
            If _Instance Is Nothing Then
                _Instance = CType(Activator.CreateInstance(Type.GetType(Alravia.Base.Globals.Settings.Components("Core").Providers("root").ProviderType)), RootDataProvider)
            End If

            Return _Instance

        End Function

        '****** virtual/abstract methods -- to be overriden/implemented by a data provider ******/

        ' root methods

        Public MustOverride Function GetAdminInitialRoot() As RootDetails
        Public MustOverride Function GetRoot(ByVal root_id As Integer) As RootDetails
        Public MustOverride Function GetRootByDomainName(ByVal domain_name As String) As RootDetails
        Public MustOverride Function GetRoots() As List(Of RootDetails)
        Public MustOverride Function InsertRoot(ByVal root As RootDetails) As Integer
        Public MustOverride Function UpdateRoot(ByVal root As RootDetails) As Boolean
        Public MustOverride Function DeleteRoot(ByVal root_id As Integer) As Boolean
        Public MustOverride Function SetAdminInitialRoot(ByVal root_id As Integer) As Boolean

    End Class
End Namespace
