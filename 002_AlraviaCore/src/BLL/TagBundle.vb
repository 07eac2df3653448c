' Business object for a named group of tags within a root, sharing the TagBase base class with
' Tag. Bundles are listed per root through the core provider's Tag data access and cached under
' "tagbundle_tagbundles_root_<root_id>". Inserting calls PurgeCacheItems with
' "tagbundle_tagbundles", and deleting calls it with "tag", a string that starts every Tag and
' TagBundle cache key.
Imports Alravia.Base
Imports Alravia.Core.DAL

Namespace BLL

Public Class TagBundle
    Inherits BLL.TagBase

    Private _bundle_id As Int32
    Private _root_id As Int32
    Private _name As String

#Region "Constructor"

    Public Sub New(ByVal bundle_id As Int32, ByVal root_id As Int32, ByVal name As String, _
        ByVal created_date As Date, ByVal last_modified_date As Date, ByVal last_modified_by As String)

        Me.bundle_id = bundle_id
        Me.root_id = root_id
        Me.name = name
        Me.created_date = created_date
        Me.last_modified_date = last_modified_date
        Me.last_modified_by = last_modified_by

    End Sub

#End Region

#Region "Shared Methods"

    ''' <summary>
    ''' Cache-aside: returns the cached list when caching is on and the key holds one, otherwise
    ''' loads and converts provider records and caches them; root 4 uses
    ''' "tagbundle_tagbundles_root_4".
    ''' </summary>
    Public Shared Function GetTagBundles(ByVal root_id As Int32) As List(Of TagBundle)
        Dim cache_key As String = "tagbundle_tagbundles_root_" & root_id.ToString()
        Dim rt As List(Of TagBundle) = Nothing
        If (ProviderSettings.EnableCaching) And (Not (BizObject.Cache(cache_key) Is Nothing)) Then
            rt = DirectCast(BizObject.Cache(cache_key), List(Of TagBundle))
        Else
            rt = BLL.TagBundle.GetTagBundleCollectionFromTagBundleDetailsList(DAL.CoreProvider.Tag.GetTagBundles(root_id))
            BLL.TagBundle.CacheData(cache_key, rt)
        End If
        Return rt
    End Function

#End Region


#Region "Insert Methods"

    Public Shared Function InsertTagBundle(ByVal root_id As Int32, ByVal Name As String) As Int32
        Dim rd As New DAL.TagBundleDetails(
            0, root_id, Name, Nothing, Nothing, BizObject.CurrentUserName)

        ' Returns the provider's result for the new row; the list key for every root begins with
        ' the purged string.
        Dim rt As Int32 = DAL.CoreProvider.Tag.InsertTagBundle(rd)
        BizObject.PurgeCacheItems("tagbundle_tagbundles")
        Return rt
    End Function

#End Region

#Region "Delete Methods"

    Public Function Delete() As Boolean
        Dim rowsAffected As Boolean = TagBundle.DeleteTagBundle(Me.bundle_id)
        ' bundle_id becomes 0, the Int32 value of Nothing, even if the delete fails.
        Me.bundle_id = Nothing
        Return rowsAffected
    End Function

    Public Shared Function DeleteTagBundle(ByVal bundle_id As Int32) As Boolean
        Dim rowsAffected As Boolean = DAL.CoreProvider.Tag.DeleteTagBundle(bundle_id)
        ' The purge runs on every call, whether or not a row was deleted.
        BizObject.PurgeCacheItems("tag")
        Return rowsAffected

    End Function


#End Region

#Region "Class Specific Helper Functions"


    ''' <summary>
    ''' One TagBundle per record, keeping order; a Nothing record becomes a Nothing entry.
    ''' </summary>
    Private Shared Function GetTagBundleCollectionFromTagBundleDetailsList(ByVal recordset As List(Of DAL.TagBundleDetails)) As List(Of TagBundle)
        Dim coll As New List(Of TagBundle)
        Dim rowData As DAL.TagBundleDetails = Nothing
        For Each rowData In recordset
            coll.Add(BLL.TagBundle.GetTagBundleFromTagBundleDetails(rowData))
        Next
        Return coll
    End Function


    Private Shared Function GetTagBundleFromTagBundleDetails(ByVal rowData As DAL.TagBundleDetails) As TagBundle
        If rowData Is Nothing Then
            Return Nothing
        End If
        Return New TagBundle(rowData.bundle_id, rowData.root_id, rowData.Name, rowData.created_date, rowData.last_modified_date, rowData.last_modified_by)
    End Function

#End Region

#Region "Object Properties"

    Public Property bundle_id() As Int32
        Get
            Return _bundle_id
        End Get
        Set(ByVal value As Int32)
            _bundle_id = value
        End Set
    End Property

    Public Property root_id() As Int32
        Get
            Return _root_id
        End Get
        Set(ByVal value As Int32)
            _root_id = value
        End Set
    End Property

    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

#End Region

End Class

End Namespace
