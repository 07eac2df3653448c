' Business object for tags that belong to a root, can be grouped into a bundle, and are attached
' to entities identified by a Guid key. Read methods share one cache-aside pattern: build a key
' starting "tag_tag", return the cached value when caching is on and present, otherwise load
' provider records, convert them with GetTagFromTagDetails and pass the result to CacheData.
' Writes go through the core provider and then call PurgeCacheItems with a key start: "tag_tags"
' after InsertTag, and "tag_tag", the start of every key built here, after the other writes. The
' space-delimited string methods let a tag string be produced from, and merged into, an entity's
' tags.
Imports Alravia.Base
Imports Alravia.Core.DAL

Namespace BLL


Public Class Tag
    Inherits BLL.TagBase

    Private _tag_id As Int32
    Private _root_id As Int32
    Private _bundle_id As Int32
    Private _name As String
    Private _used_by_code As Boolean
    ''' <summary>
    ''' Occurrence count as loaded from the provider; the write methods always send 0 for it, and
    ''' Root's min and max occurrence properties read it.
    ''' </summary>
    Private _count As Int32


#Region "Constructor"

    Public Sub New(ByVal tag_id As Int32, ByVal root_id As Int32, ByVal bundle_id As Integer, ByVal name As String, ByVal used_by_code As Boolean, ByVal count As Int32, ByVal created_date As Date, ByVal last_modified_date As Date, ByVal last_modified_by As String)

        Me.tag_id = tag_id
        Me.root_id = root_id
        Me.bundle_id = bundle_id
        Me.name = name
        Me.used_by_code = used_by_code
        Me.count = count
        Me.created_date = created_date
        Me.last_modified_date = last_modified_date
        Me.last_modified_by = last_modified_by

    End Sub


#End Region

#Region "Shared Methods"

    Public Shared Function GetTag(ByVal tag_id As Int32) As Tag
        Dim cache_key As String = "tag_tag_" & tag_id.ToString()
        Dim rt As Tag = Nothing
        If (ProviderSettings.EnableCaching) And (Not (BizObject.Cache(cache_key) Is Nothing)) Then
            rt = DirectCast(BizObject.Cache(cache_key), Tag)
        Else
            rt = BLL.Tag.GetTagFromTagDetails(DAL.CoreProvider.Tag.GetTag(tag_id))
            BLL.Tag.CacheData(cache_key, rt)
        End If
        Return rt
    End Function

    ''' <summary>
    ''' The entity type is lowercased for both the cache key and the provider call, so "Node" and
    ''' "node" share one entry; the default "" gives a key such as "tag_tags_root_5-".
    ''' </summary>
    Public Shared Function GetTags(ByVal root_id As Int32, Optional ByVal entity_type As String = "") As List(Of Tag)
        Dim cache_key As String = "tag_tags_root_" & root_id.ToString() & "-" & entity_type.ToLower
        Dim rt As List(Of Tag) = Nothing
        If (ProviderSettings.EnableCaching) And (Not (BizObject.Cache(cache_key) Is Nothing)) Then
            rt = DirectCast(BizObject.Cache(cache_key), List(Of Tag))
        Else
            rt = BLL.Tag.GetTagCollectionFromTagDetailsList(DAL.CoreProvider.Tag.GetTags(root_id, entity_type.ToLower()))
            BLL.Tag.CacheData(cache_key, rt)
        End If
        Return rt
    End Function

    Public Shared Function GetTagsByNodeID(ByVal node_id As Integer) As List(Of Tag)
        Dim cache_key As String = "tag_tags_node_" & node_id.ToString()
        Dim rt As List(Of Tag) = Nothing
        If (ProviderSettings.EnableCaching) And (Not (BizObject.Cache(cache_key) Is Nothing)) Then
            rt = DirectCast(BizObject.Cache(cache_key), List(Of Tag))
        Else
            rt = BLL.Tag.GetTagCollectionFromTagDetailsList(DAL.CoreProvider.Tag.GetTagsByNodeID(node_id))
            BLL.Tag.CacheData(cache_key, rt)
        End If
        Return rt
    End Function

    Public Shared Function GetTagsByEntityKey(ByVal entity_key As Guid) As List(Of Tag)
        Dim cache_key As String = "tag_tags_" & entity_key.ToString()
        Dim rt As List(Of Tag) = Nothing
        If (ProviderSettings.EnableCaching) And (Not (BizObject.Cache(cache_key) Is Nothing)) Then
            rt = DirectCast(BizObject.Cache(cache_key), List(Of Tag))
        Else
            rt = BLL.Tag.GetTagCollectionFromTagDetailsList(DAL.CoreProvider.Tag.GetTagsByEntityKey(entity_key))
            BLL.Tag.CacheData(cache_key, rt)
        End If
        Return rt
    End Function

    ''' <summary>
    ''' Keys are tag names under the default case-sensitive comparer, and Dictionary.Add throws if
    ''' two of the entity's tags share a name. A new dictionary is built on each call from the list
    ''' GetTagsByEntityKey returns.
    ''' </summary>
    Public Shared Function GetTagsDictionaryByEntityKey(ByVal entity_key As Guid) As Dictionary(Of String, Tag)
        Dim rt As New Dictionary(Of String, Tag)
        Dim tags As List(Of Tag) = GetTagsByEntityKey(entity_key)
        Dim t As Tag = Nothing
        For Each t In tags
            rt.Add(t.name, t)
        Next t
        Return rt
    End Function

    Public Shared Function GetBundledTags(ByVal bundle_id As Int32) As List(Of Tag)
        Dim cache_key As String = "tag_tags_bundle_" & bundle_id.ToString()
        Dim rt As List(Of Tag) = Nothing
        If (ProviderSettings.EnableCaching) And (Not (BizObject.Cache(cache_key) Is Nothing)) Then
            rt = DirectCast(BizObject.Cache(cache_key), List(Of Tag))
        Else
            rt = BLL.Tag.GetTagCollectionFromTagDetailsList(DAL.CoreProvider.Tag.GetBundledTags(bundle_id))
            BLL.Tag.CacheData(cache_key, rt)
        End If
        Return rt
    End Function

    Public Shared Function GetBundableTags(ByVal root_id As Int32) As List(Of Tag)
        Dim cache_key As String = "tag_tags_bundable_" & root_id.ToString()
        Dim rt As List(Of Tag) = Nothing
        If (ProviderSettings.EnableCaching) And (Not (BizObject.Cache(cache_key) Is Nothing)) Then
            rt = DirectCast(BizObject.Cache(cache_key), List(Of Tag))
        Else
            rt = BLL.Tag.GetTagCollectionFromTagDetailsList(DAL.CoreProvider.Tag.GetBundableTags(root_id))
            BLL.Tag.CacheData(cache_key, rt)
        End If
        Return rt
    End Function

    Public Shared Function GetUnbundledTags(ByVal root_id As Int32) As List(Of Tag)
        Dim cache_key As String = "tag_tags_unbundled_" & root_id.ToString()
        Dim rt As List(Of Tag) = Nothing
        If (ProviderSettings.EnableCaching) And (Not (BizObject.Cache(cache_key) Is Nothing)) Then
            rt = DirectCast(BizObject.Cache(cache_key), List(Of Tag))
        Else
            rt = BLL.Tag.GetTagCollectionFromTagDetailsList(DAL.CoreProvider.Tag.GetUnbundledTags(root_id))
            BLL.Tag.CacheData(cache_key, rt)
        End If
        Return rt
    End Function

    ''' <summary>
    ''' Joins the names with single spaces and trims the trailing one, e.g. tags news and sport give
    ''' "news sport"; this is the format UpdateTaggedEntityByDelineatedString splits.
    ''' </summary>
    Public Shared Function GetTaggedEntityDelineatedString(ByVal entity_key As Guid) As String
        Dim sb As New Text.StringBuilder
        Dim tags As List(Of Tag) = GetTagsByEntityKey(entity_key)
        Dim t As Tag = Nothing
        For Each t In tags
            sb.Append(t.name & " ")
        Next t
        Return sb.ToString.Trim
    End Function

#End Region

#Region "Insert Methods"


    ''' <summary>
    ''' bundle_id defaults to Nothing, which is 0 for Int32. The purge string "tag_tags" starts the
    ''' list keys but not the "tag_tag_&lt;id&gt;" keys.
    ''' </summary>
    Public Shared Function InsertTag(ByVal root_id As Int32, ByVal Name As String, Optional ByVal used_by_code As Boolean = False, Optional ByVal bundle_id As Int32 = Nothing)
        Dim rd As New DAL.TagDetails(
            0, root_id, bundle_id, Name, used_by_code, 0, Nothing, Nothing, BizObject.CurrentUserName)

        Dim rt As Int32 = DAL.CoreProvider.Tag.InsertTag(rd)
        BizObject.PurgeCacheItems("tag_tags")
        Return rt
    End Function

    ''' <summary>
    ''' Adds the tags named in a space-separated string to an entity but never removes tags missing
    ''' from it. Example: with existing tag news, the input "news  sport" splits into "news", "",
    ''' "sport"; the blank piece is skipped, news is already present, so only sport is inserted and
    ''' that insert's result is returned. Returns False when nothing is inserted.
    ''' </summary>
    Public Shared Function UpdateTaggedEntityByDelineatedString(ByVal root_id As Int32, ByVal tag_string As String, ByVal entity_key As Guid, ByVal entity_type As String) As Boolean
        Dim rt As Boolean = False
        Dim tagArray() As String = tag_string.Split(" "c)
        Dim tag_name As String = Nothing
        ' Loaded once before the loop and not updated, so a name repeated in the input is inserted
        ' once per repetition; ContainsKey compares case-sensitively.
        Dim existingTags As Dictionary(Of String, Tag) = BLL.Tag.GetTagsDictionaryByEntityKey(entity_key)

        For Each tag_name In tagArray
            tag_name = tag_name.Trim
            If tag_name.Length <> 0 Then
                If existingTags.ContainsKey(tag_name) = False Then
                    rt = BLL.Tag.InsertTaggedEntity(root_id, tag_name, entity_key, entity_type)
                End If
            End If
        Next

        Return rt
    End Function

    ''' <summary>
    ''' The record has tag id 0, bundle 0 and no modifier, so the provider gets only the root, name,
    ''' entity key and entity type to work from.
    ''' </summary>
    Public Shared Function InsertTaggedEntity(ByVal root_id As Int32, ByVal Name As String, ByVal entity_key As Guid, ByVal entity_type As String) As Boolean
        Dim rd As New DAL.TagDetails(
            0, root_id, 0, Name, False, 0, Nothing, Nothing, Nothing)

        Dim rt As Boolean = DAL.CoreProvider.Tag.InsertTaggedEntity(rd, entity_key, entity_type)
        BizObject.PurgeCacheItems("tag_tag")
        Return rt
    End Function


#End Region

#Region "Update Methods"


    Public Function Update() As Boolean
        ' Saves name, usage flag and bundle through UpdateTag; the loaded count is not sent,
        ' because UpdateTag passes 0.
        Return Tag.UpdateTag(Me.tag_id, Me.root_id, Me.name, Me.used_by_code, Me.bundle_id)
    End Function

    Public Shared Function UpdateTag(ByVal tag_id As Int32, ByVal root_id As Int32, ByVal Name As String, Optional ByVal used_by_code As Boolean = False, Optional ByVal bundle_id As Integer = Nothing) As Boolean
        Dim rd As New DAL.TagDetails(
            tag_id, root_id, bundle_id, Name, used_by_code, 0, Nothing, Nothing, BizObject.CurrentUserName)

        Dim rowsAffected As Boolean = DAL.CoreProvider.Tag.UpdateTag(rd)
        If rowsAffected Then
            BizObject.PurgeCacheItems("tag_tag")
        End If
        Return rowsAffected
    End Function


#End Region

#Region "Delete Methods"

    Public Function Delete() As Boolean
        Dim rowsAffected As Boolean = Tag.DeleteTag(Me.tag_id)
        ' tag_id becomes 0 whether or not the delete succeeded.
        Me.tag_id = Nothing
        Return rowsAffected
    End Function

    Public Shared Function DeleteTag(ByVal tag_id As Int32) As Boolean
        Dim rowsAffected As Boolean = DAL.CoreProvider.Tag.DeleteTag(tag_id)
        If rowsAffected Then
            BizObject.PurgeCacheItems("tag_tag")
        End If
        Return rowsAffected
    End Function

    ''' <summary>
    ''' tag_id is 0 when only the entity key is given; the cache is purged only on success.
    ''' </summary>
    Public Shared Function DeleteEntityTag(ByVal entity_key As Guid, Optional ByVal tag_id As Integer = 0) As Boolean
        Dim rowsAffected As Boolean = DAL.CoreProvider.Tag.DeleteEntityTag(entity_key, tag_id)
        If rowsAffected Then
            BizObject.PurgeCacheItems("tag_tag")
        End If
        Return rowsAffected

    End Function

#End Region

#Region "Class Specific Helper Functions"


    ''' <summary>
    ''' One Tag per provider record, keeping order; a Nothing record gives a Nothing entry.
    ''' </summary>
    Private Shared Function GetTagCollectionFromTagDetailsList(ByVal recordset As List(Of DAL.TagDetails)) As List(Of Tag)
        Dim rowData As DAL.TagDetails = Nothing
        Dim coll As New List(Of Tag)
        For Each rowData In recordset
            coll.Add(BLL.Tag.GetTagFromTagDetails(rowData))
        Next
        Return coll
    End Function


    Private Shared Function GetTagFromTagDetails(ByVal rowData As DAL.TagDetails) As Tag
        If rowData Is Nothing Then
            Return Nothing
        End If
        Return New Tag(rowData.tag_id, rowData.root_id, rowData.bundle_id, rowData.Name, rowData.used_by_code, rowData.count, rowData.created_date, rowData.last_modified_date, rowData.last_modified_by)

    End Function

#End Region

#Region "Object Properties"

    Public Property tag_id() As Int32
        Get
            Return _tag_id

        End Get
        Set(ByVal value As Int32)
            _tag_id = value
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

    Public Property bundle_id() As Int32
        Get
            Return _bundle_id

        End Get
        Set(ByVal value As Int32)
            _bundle_id = value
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

    Public Property used_by_code() As Boolean
        Get
            Return _used_by_code

        End Get
        Set(ByVal value As Boolean)
            _used_by_code = value
        End Set
    End Property


    Public Property count() As Int32
        Get
            Return _count

        End Get
        Set(ByVal value As Int32)
            _count = value
        End Set
    End Property


#End Region

End Class

End Namespace
