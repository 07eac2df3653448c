' Business-layer access to theme records. Shared read functions first check BizObject.Cache under
' a string key; on a miss they call CoreProvider.Theme() and turn the returned ThemeDetails rows
' into Theme objects through the helper functions. Write functions build a ThemeDetails record
' with minimum dates and the current user name, send it to the provider, then purge cache entries
' by key. Purged keys must match the keys the reads build, or stale objects stay in the cache. The
' instance Update and Delete methods forward the object's own fields to the shared versions.
Imports Microsoft.VisualBasic
Imports Alravia.Base
Imports System
Imports System.Collections.Generic
Imports Alravia
Imports Alravia.Core.DAL

Namespace BLL

    Public Class Theme
        Inherits ThemeBase

		''' <summary>
		''' Backing fields for the properties at the end of the class; the constructor sets them
		''' through those properties.
		''' </summary>
		Private _theme_id As Int32
		Private _root_id As Int32
		Private _name As String
		
		Public Sub New (ByVal theme_id As Int32, ByVal root_id As Int32, ByVal Name As String, ByVal created_date As DateTime, ByVal last_modified_date As DateTime, ByVal last_modified_by As String)
			Me.theme_id = theme_id
			Me.root_id = root_id
			Me.name = Name
			Me.created_date = created_date
			Me.last_modified_date = last_modified_date
			Me.last_modified_by = last_modified_by
		End sub

    #Region "SELECT Methods"
    
        ''' <summary>
        ''' A provider result of Nothing becomes a Nothing Theme, and the cache check skips null
        ''' entries, so a missing id is queried again on every call.
        ''' </summary>
        Public Shared Function GetTheme(ByVal theme_id As Int32) As Theme
        
            ' The key for id 12 is "theme_theme_12". UpdateTheme purges this same key.
            Dim key As String = "theme_theme_" + theme_id.ToString()
         
            Dim obj As Theme = Nothing
            If ProviderSettings().EnableCaching And Not BizObject.Cache(key) Is Nothing Then
                obj = CType(BizObject.Cache(key), Theme)
            Else
                obj = GetThemeFromThemeDetails(CoreProvider.Theme().GetTheme(theme_id))
                CacheData(key, obj)
            End If
                    
            Return obj
            
        End Function

		''' <summary>
		''' Caches the full unfiltered list under one key. InsertTheme and UpdateTheme purge that
		''' key.
		''' </summary>
		Public Shared Function GetThemes() As List(Of Theme)
		
		    Dim key As String = "theme_themes"
		
            Dim obj As List(Of Theme) = Nothing
            If ProviderSettings().EnableCaching And Not BizObject.Cache(key) Is Nothing Then
                obj = CType(BizObject.Cache(key), List(of Theme))
            Else
                obj = GetThemeCollectionFromThemeDetailsList(CoreProvider.Theme().GetThemes())
                CacheData(key, obj)
            End If
            
            Return obj
            
		End Function
		
		''' <summary>
		''' Each root has its own cache entry, so root 5 is cached as "theme_themes_root_5".
		''' </summary>
		Public Shared Function GetThemes(ByVal root_id As Int32) As List(Of Theme)
		
		    Dim key As String = "theme_themes_root_" + root_id.ToString()
		
            Dim obj As List(Of Theme) = Nothing
            If ProviderSettings().EnableCaching And Not BizObject.Cache(key) Is Nothing Then
                obj = CType(BizObject.Cache(key), List(of Theme))
            Else
                obj = GetThemeCollectionFromThemeDetailsList(CoreProvider.Theme().GetThemes(root_id))
                CacheData(key, obj)
            End If
            
			Return obj
            
		End Function

		''' <summary>
		''' Keys by theme name. If two themes share a name, the first one in list order wins. For
		''' example, "blue" with id 3 and then "blue" with id 7 keeps id 3. An empty list gives an
		''' empty dictionary.
		''' </summary>
		Public Shared Function GetThemesDictionary( ByVal root_id As Int32) As Dictionary(Of String, Theme)
            Dim recordset As List(Of Theme) = GetThemes(root_id)
            Dim d As New Dictionary(Of String, Theme)
            Dim t As Theme = Nothing
            for each t in recordset
                if not d.ContainsKey(t.name) then
                   d.Add(t.name, t)
                end if
            next
            return d
            
		End Function
		
		''' <summary>
		''' Reads a node-related query through the provider and caches it per root, with a key
		''' prefix separate from the plain root list.
		''' </summary>
		Public Shared Function GetCurrentNodeThemes(ByVal root_id As Int32) As List(Of Theme)
		
		    Dim key As String = "node_nodes_theme_themes_root_" + root_id.ToString()
		
            Dim obj As List(Of Theme) = Nothing
            If ProviderSettings().EnableCaching And Not BizObject.Cache(key) Is Nothing Then
                obj = CType(BizObject.Cache(key), List(of Theme))
            Else
                obj = GetThemeCollectionFromThemeDetailsList(CoreProvider.Theme().GetCurrentNodeThemes(root_id))
                CacheData(key, obj)
            End If
            
			Return obj
			
		End Function

		Public Shared Function AllNodesInRootHaveTheme(root_id as int32, theme_id as int32) As Boolean
            
        ' For root 4 and theme 9, the key is "node_nodes_theme_themes_common_root_4_theme_9".
        Dim key as string = "node_nodes_theme_themes_common_root_" + root_id.ToString() + "_theme_" & theme_id
                    
            Dim obj As Boolean = False
            ' A cached False is a boxed non-null value, so both True and False results are served
            ' from the cache.
            If ProviderSettings().EnableCaching And Not BizObject.Cache(key) Is Nothing Then
                obj = CType(BizObject.Cache(key), Boolean)
            Else
                obj = CoreProvider.Theme().AllNodesInRootHaveTheme(root_id, theme_id)
                CacheData(key, obj)
            End If
            
			Return obj
             
		End Function

    #End Region

    #Region "INSERT, UPDATE, DELETE Methods"
    
        Public Function Update() As Boolean
        
            ' Sends the object's current name and root_id, so set properties before calling this.
            Return UpdateTheme(theme_id, name, root_id)		
                    
        End Function
        
        Public Function Delete() As Boolean
        
            Dim success As Boolean = DeleteTheme(theme_id)
            ' Zeroing the id on success means a later Update or Delete on this object targets id 0
            ' rather than the removed row.
            If success Then theme_id = 0
            Return success
            
		End Function
        
        Public Shared Function InsertTheme(ByVal Name As String, optional ByVal root_id As Int32= 0) As Int32
        
            ' The id is 0 because the provider assigns it. The dates are DateTime.MinValue and the
            ' user comes from BizObject.CurrentUserName.
            Dim record As New DAL.ThemeDetails(0,  _
                root_id, BizObject.ConvertNullToEmptyString(Name), datetime.MinValue, datetime.MinValue, BizObject.CurrentUserName)
                            
            ' The returned value is the provider's new id for the inserted row.
            Dim theme_id As Int32 = CoreProvider.Theme().InsertTheme(record)
        
            ' Invalidate the Cache for this Data
            PurgeCacheItems("theme_themes")

            Return theme_id
            
        End Function

        Public Shared Function UpdateTheme(ByVal theme_id As Int32, ByVal Name As String, optional ByVal root_id as Int32=0) As Boolean
        
            ' Builds the record the same way as InsertTheme but with the existing id.
            Dim record As New DAL.ThemeDetails(theme_id,  _
                        root_id, BizObject.ConvertNullToEmptyString(Name), datetime.MinValue, datetime.MinValue, BizObject.CurrentUserName)
                
            ' The provider's Boolean is passed through as the result.
            Dim rowsAffected As Boolean = CoreProvider.Theme().UpdateTheme(record)

            ' Invalidate the Cache
            PurgeCacheItems("theme_themes")
            PurgeCacheItems("theme_theme_" + theme_id.ToString())
            
            Return rowsAffected
            
        End Function

        Public Shared Function DeleteTheme(ByVal theme_id As Int32) As Boolean
        
            ' The deleted event below is raised whatever this result is.
            Dim rowsAffected As Boolean = CoreProvider.Theme().DeleteTheme(theme_id)
            
            ' Raise Record Deleted Event 
            Dim record As New RecordDeletedEvent("Theme", theme_id, Nothing)
            record.Raise()

            ' Invalidate the Cache 
            PurgeCacheItems("theme_theme")
            
            Return rowsAffected
            
        End Function

        Public Shared Function DeleteThemeByRootID(ByVal root_id As Int32) As Boolean
        
            ' Unlike DeleteTheme, the event here is raised only when the provider reports success.
            Dim rowsAffected As Boolean = CoreProvider.Theme().DeleteThemeByRootID(root_id)
            
            If rowsAffected Then
                ' Raise Record Deleted Event 
                Dim record As New RecordDeletedEvent("Themes associated with root_id", root_id, Nothing)
                record.Raise()
            End If

            ' Invalidate the Cache 
            PurgeCacheItems("theme_theme")
            
            Return rowsAffected
            
        End Function
        
    #End Region

    #Region "Helper Methods"
    
		''' <summary>
		''' Converts each row in order through GetThemeFromThemeDetails, so a null row adds a
		''' Nothing entry to the list.
		''' </summary>
		Private Shared Function GetThemeCollectionFromThemeDetailsList(ByVal recordset As list(Of ThemeDetails)) As List(Of Theme)
		
		    Dim rec As ThemeDetails = Nothing
            Dim theme_col As New List(Of Theme)
            for each rec in recordset
                theme_col.Add(GetThemeFromThemeDetails(rec))
            next
	        
            Return theme_col
            
        End Function
        
		''' <summary>
		''' Copies every ThemeDetails field into a new Theme. A null record maps to Nothing.
		''' </summary>
		Private Shared Function GetThemeFromThemeDetails(ByVal record As ThemeDetails) As Theme
		
		    If Not record is Nothing Then
                Return New Theme(record.theme_id,  _
				        record.root_id, record.name, _
				        record.created_date, record.last_modified_date, record.last_modified_by)
		    Else
			    Return Nothing
		    End If
		    
		End Function
		
    #End Region

    #Region "Custom Code"
    Public Function BundleCSS() As Boolean
           ' Always returns False.
           Return False
        End Function
        
    Public Shared Function BundleCSS(theme_id As Integer) As Boolean
        ' Loads the theme through the cached GetTheme. An unknown id makes GetTheme return
        ' Nothing, so the call then raises a NullReferenceException.
        return Theme.GetTheme(theme_id).BundleCSS()
    End Function

    #End Region

	#Region "Properties"
	Public ReadOnly Property manifest() As ThemeCSSManifest
		Get
		    ' Looked up by the current name on each access, not stored, so renaming a theme
		    ' changes which manifest is returned.
		    Return ThemeCSSManifest.GetThemeCSSManifest(Me.name)
		End Get
	End Property
	
	Public Property theme_id() As Int32
		Get
		    Return _theme_id
		End Get
        Set(ByVal Value As Int32)
            _theme_id = Value
        End Set
	End Property
	
	Public Property root_id() As Int32
		Get
		    Return _root_id
		End Get
        Set(ByVal Value As Int32)
            _root_id = Value
        End Set
	End Property
	
    Public Property name() As String
		Get
		    Return _name
		End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
	End Property
	#End Region

	End Class
	
End Namespace
