' Holds all values for one node. These cover its tree position (parent_id, root_id, level_in_tree)
' and ids for its type, component, child settings, master template and theme. They also cover
' link, menu, page and meta text, images, publish and external-link data, visibility flags, view
' counters, the slug and rewritten path, and sitemap hints. The constructor assigns each of its
' fifty arguments to the matching property, with the three audit values going into members
' inherited from DetailsBase. Only sitemap_url_priority runs logic, clamping its value through its
' setter.
Imports Alravia.Base
Imports Alravia.Base.DAL

Namespace DAL

    Public Class NodeDetails
        Inherits DetailsBase

        ''' <summary>
        ''' There are fifty positional parameters, and many share a type. Swapping two Integer or
        ''' String arguments compiles without error and stores values in the wrong properties,
        ''' whereas named arguments (name:=value) at call sites bind each value to its parameter by
        ''' name.
        ''' </summary>
        Public Sub New(ByVal node_id As Integer, _
                       ByVal parent_id As Integer, _
                       ByVal root_id As Integer, _
                       ByVal node_type_id As Integer, _
                       ByVal component_id As Integer, _
                       ByVal child_layout_node_id As Integer, _
                       ByVal child_component_id As Integer, _
                       ByVal child_sort_type_id As Integer, _
                       ByVal master_template_id As Integer, _
                       ByVal theme_id As Integer, _
                       ByVal page_link_text As String, _
                       ByVal page_link_css As String, _
                       ByVal menu_item_text As String, _
                       ByVal menu_item_css As String, _
                       ByVal link_rel As String, _
                       ByVal link_title As String, _
                       ByVal page_anchor As String, _
                       ByVal short_description As String, _
                       ByVal page_title As String, _
                       ByVal meta_keywords As String, _
                       ByVal meta_description As String, _
                       ByVal meta_abstract As String, _
                       ByVal meta_author As String, _
                       ByVal meta_robots As String, _
                       ByVal meta_copyright As String, _
                       ByVal thumbnail As String, _
                       ByVal main_photo As String, _
                       ByVal publish_date As DateTime, _
                       ByVal external_url As String, _
                       ByVal external_target As String, _
                       ByVal display As Boolean, _
                       ByVal display_in_menus As Boolean, _
                       ByVal display_in_lists As Boolean, _
                       ByVal ssl As Boolean, _
                       ByVal sort_order As Integer, _
                       ByVal viewcount_historical As Integer, _
                       ByVal viewcount_today As Integer, _
                       ByVal viewcount_dailymax As Integer, _
                       ByVal level_in_tree As Integer, _
                       ByVal layout As Boolean, _
                       ByVal archived As Boolean, _
                       ByVal entity_key As Guid, _
                       ByVal managed_on_publish As Boolean, _
                       ByVal slug As String, _
                       ByVal virtual_path_rewritten As String, _
                       ByVal sitemap_url_priority As Double, _
                       ByVal sitemap_change_frequency As String, _
                       ByVal created_date As DateTime, _
                       ByVal last_modified_date As DateTime, _
                       ByVal last_modified_by As String)

            Me.node_id = node_id
            Me.parent_id = parent_id
            Me.root_id = root_id
            Me.node_type_id = node_type_id
            Me.component_id = component_id
            Me.child_layout_node_id = child_layout_node_id
            Me.child_component_id = child_component_id
            Me.child_sort_type_id = child_sort_type_id
            Me.master_template_id = master_template_id
            Me.theme_id = theme_id
            Me.page_link_text = page_link_text
            Me.page_link_css = page_link_css
            Me.menu_item_text = menu_item_text
            Me.menu_item_css = menu_item_css
            Me.link_rel = link_rel
            Me.link_title = link_title
            Me.page_anchor = page_anchor
            Me.short_description = short_description
            Me.page_title = page_title
            Me.meta_keywords = meta_keywords
            Me.meta_description = meta_description
            Me.meta_abstract = meta_abstract
            Me.meta_author = meta_author
            Me.meta_robots = meta_robots
            Me.meta_copyright = meta_copyright
            Me.thumbnail = thumbnail
            Me.main_photo = main_photo
            Me.publish_date = publish_date
            Me.external_url = external_url
            Me.external_target = external_target
            Me.display = display
            Me.display_in_menus = display_in_menus
            Me.display_in_lists = display_in_lists
            Me.ssl = ssl
            Me.sort_order = sort_order
            Me.viewcount_historical = viewcount_historical
            Me.viewcount_today = viewcount_today
            Me.viewcount_dailymax = viewcount_dailymax
            Me.level_in_tree = level_in_tree
            Me.layout = layout
            Me.archived = archived
            Me.entity_key = entity_key
            Me.managed_on_publish = managed_on_publish
            Me.slug = slug
            Me.virtual_path_rewritten = virtual_path_rewritten
            ' This runs the clamping setter, so a constructed object holds a priority within 0.0
            ' to 1.0 unless NaN was passed; for example, a passed 1.5 is stored as 1.0.
            Me.sitemap_url_priority = sitemap_url_priority
            Me.sitemap_change_frequency = sitemap_change_frequency
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

        Public Property node_id As Integer

        ''' <summary>
        ''' Plain Integer; nothing here checks it against node_id or root_id.
        ''' </summary>
        Public Property parent_id As Integer

        Public Property root_id As Integer

        Public Property node_type_id As Integer

        Public Property component_id As Integer

        ''' <summary>
        ''' child_layout_node_id, child_component_id and child_sort_type_id are stored ids only;
        ''' nothing here resolves or validates them.
        ''' </summary>
        Public Property child_layout_node_id As Integer

        Public Property child_component_id As Integer

        Public Property child_sort_type_id As Integer

        Public Property master_template_id As Integer

        Public Property theme_id As Integer

        Public Property page_link_text As String

        Public Property page_link_css As String

        Public Property menu_item_text As String

        Public Property menu_item_css As String

        Public Property link_rel As String

        Public Property link_title As String

        Public Property page_anchor As String

        Public Property short_description As String

        Public Property page_title As String

        Public Property meta_keywords As String

        Public Property meta_description As String

        Public Property meta_abstract As String

        Public Property meta_author As String

        Public Property meta_robots As String

        Public Property meta_copyright As String

        Public Property thumbnail As String

        Public Property main_photo As String

        ''' <summary>
        ''' Passing Nothing for this DateTime stores DateTime.MinValue, since a value type cannot
        ''' hold Nothing.
        ''' </summary>
        Public Property publish_date As DateTime

        Public Property external_url As String

        Public Property external_target As String

        ''' <summary>
        ''' display, display_in_menus and display_in_lists are separate flags; nothing here makes
        ''' the last two depend on display.
        ''' </summary>
        Public Property display As Boolean

        Public Property display_in_menus As Boolean

        Public Property display_in_lists As Boolean

        Public Property ssl As Boolean

        Public Property sort_order As Integer

        ''' <summary>
        ''' The three view counters are independent Integers; nothing here relates viewcount_today
        ''' to viewcount_dailymax or adds it to viewcount_historical.
        ''' </summary>
        Public Property viewcount_historical As Integer

        Public Property viewcount_today As Integer

        Public Property viewcount_dailymax As Integer

        ''' <summary>
        ''' Stored as given, not computed from parent_id.
        ''' </summary>
        Public Property level_in_tree As Integer

        Public Property layout As Boolean

        ''' <summary>
        ''' Setting archived changes no other field here, including display.
        ''' </summary>
        Public Property archived As Boolean

        Public Property entity_key As System.Guid

        Public Property managed_on_publish As Boolean

        ''' <summary>
        ''' slug and virtual_path_rewritten are independent strings; setting one does not update the
        ''' other.
        ''' </summary>
        Public Property slug As String

        Public Property virtual_path_rewritten As String

		''' <summary>
		''' The explicit backing field lets the setter clamp. Any code inside this class that writes
		''' _sitemap_url_priority directly bypasses the clamp.
		''' </summary>
		Private _sitemap_url_priority As Double
		Public Property sitemap_url_priority As Double
			Get
				Return _sitemap_url_priority
			End Get
			Set(value As Double)
				' Out-of-range values are pinned to the nearest bound rather than rejected: -0.3
				' becomes 0.0, 1.5 becomes 1.0, and 0.5 passes through. NaN fails both comparisons
				' and is stored unchanged.
				If value < 0.0 Then
					value = 0.0
				ElseIf value > 1.0 Then
					value = 1.0
				End If
				' The setter parameter is ByVal, so the clamping above changes only this local
				' copy and never the caller's variable.
				_sitemap_url_priority = value
			End Set
		End Property

        ''' <summary>
        ''' Free text, not checked against any fixed list of frequencies.
        ''' </summary>
        Public Property sitemap_change_frequency As String

    End Class

End Namespace
