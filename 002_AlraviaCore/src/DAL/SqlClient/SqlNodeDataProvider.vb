' Implements the SQL Server side of NodeDataProvider. Each override opens its own SqlConnection
' from the inherited ConnectionString and builds a SqlCommand, which is usually a stored procedure
' and sometimes composed SQL text. It runs the command through the inherited ExecuteReader,
' ExecuteScalar or ExecuteNonQuery helpers and passes any reader to the inherited mappers, which
' build NodeDetails, NodeTypeDetails or ChildNodeSortDetails objects or an XML string. No state
' beyond the connection string is kept between calls, so the methods can be called in any order,
' and each call is its own database round trip. Single-row lookups return Nothing when the reader
' is empty, and write methods turn an affected-row count or an output parameter into their result.
' The composed queries write integer and Boolean values and the sort expression from
' GetChildNodeSortExpression straight into the SQL text, while tag names travel as parameters.
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Collections.Generic

Imports Alravia.Base.DAL

Namespace DAL.SqlClient
    ''' <summary>
    ''' Every method has the same shape. The connection is disposed when its Using block ends, and
    ''' each Return sits inside that block. The returned expression, including any reader mapping,
    ''' is therefore evaluated while the connection is still open.
    ''' </summary>
    Public Class SqlNodeDataProvider : Inherits NodeDataProvider

#Region "NodeDetails Methods"

        ''' <summary>
        ''' Maps only the first row the procedure returns and ignores any later rows. Returns
        ''' Nothing when no row comes back, so callers must check for Nothing. Which nodes count as
        ''' published is decided inside the stored procedure, not here.
        ''' </summary>
        Public Overrides Function GetPublishedNode(ByVal node_id As Integer) As NodeDetails

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetPublishedNode_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
                cn.Open()
                ' The reader is consumed by the mapper below before the Using block disposes the
                ' connection.
                Dim reader As SqlDataReader = ExecuteReader(cmd)

                If reader.Read Then
                    Return GetNodeDetailsFromReader(reader)
                Else
                    Return Nothing
                End If
            End Using

        End Function

        ''' <summary>
        ''' Uses the same single-row pattern as GetPublishedNode but a different procedure, so any
        ''' difference in which rows qualify lives in SQL. An unknown node_id gives Nothing.
        ''' </summary>
        Public Overrides Function GetNode(ByVal node_id As Integer) As NodeDetails
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNode_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
                cn.Open()
                Dim reader As SqlDataReader = ExecuteReader(cmd)

                If reader.Read Then
                    Return GetNodeDetailsFromReader(reader)
                Else
                    Return Nothing
                End If


            End Using
        End Function

        ''' <summary>
        ''' Looks up a node by the Guid held in entity_key. This is the same key that
        ''' GetNodesByTagFilter matches against alravia_taggedentity_xref and that UpdateEntityKey
        ''' writes.
        ''' </summary>
        Public Overrides Function GetNodeByEntityKey(ByVal entity_key As System.Guid) As NodeDetails

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNodeByEntityKey_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@entity_key", SqlDbType.UniqueIdentifier).Value = entity_key
                cn.Open()
                Dim reader As SqlDataReader = ExecuteReader(cmd)

                If reader.Read Then
                    Return GetNodeDetailsFromReader(reader)
                Else
                    Return Nothing
                End If
            End Using

        End Function

        ''' <summary>
        ''' Resolves a rewritten path to a node within one root. The path parameter is NVarChar with
        ''' no size given, so ADO.NET sizes it from the value. UpdateNodeVirtualPathRewritten writes
        ''' the same value, limited there to 1000 characters.
        ''' </summary>
        Public Overrides Function GetNodeByVirtualPathRewritten(ByVal root_id As Integer, ByVal virtual_path_rewritten As String) As NodeDetails

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNodeByVirtualPathRewritten_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                cmd.Parameters.Add("@virtual_path_rewritten", SqlDbType.NVarChar).Value = virtual_path_rewritten
                cn.Open()
                Dim reader As SqlDataReader = ExecuteReader(cmd)

                If reader.Read Then
                    Return GetNodeDetailsFromReader(reader)
                Else
                    Return Nothing
                End If
            End Using

        End Function

        ''' <summary>
        ''' Returns the first row of the default-node procedure for the root, or Nothing when it
        ''' returns no row.
        ''' </summary>
        Public Overrides Function GetDefaultNode(ByVal root_id As Integer) As NodeDetails

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetDefaultNode_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                cn.Open()
                Dim reader As SqlDataReader = ExecuteReader(cmd)

                If reader.Read Then
                    Return GetNodeDetailsFromReader(reader)
                Else
                    Return Nothing
                End If
            End Using

        End Function

        ''' <summary>
        ''' include_layouts is sent as a bit, and how it changes the selection is up to the
        ''' procedure. The reader goes straight into GetNodeDetailsCollectionFromReader inside the
        ''' Return, so it is read while the connection is open.
        ''' </summary>
        Public Overrides Function GetNodes(ByVal root_id As Integer, ByVal include_layouts As Boolean) As System.Collections.Generic.List(Of NodeDetails)
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNodes_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                cmd.Parameters.Add("@include_layouts", SqlDbType.Bit).Value = include_layouts
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' InsertNode and UpdateNode always send master_template_id as a plain integer, so this
        ''' lookup matches the value those methods stored.
        ''' </summary>
        Public Overrides Function GetNodesByMasterTemplate(ByVal master_template_id As Integer) As System.Collections.Generic.List(Of NodeDetails)

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNodesByMasterTemplate_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@master_template_id", SqlDbType.Int).Value = master_template_id
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using

        End Function

        ''' <summary>
        ''' All three display flags default to True, so a call that passes only root_id sends 1 for
        ''' display, display_in_menus and display_in_lists. Whether False excludes nodes or ignores
        ''' the flag is decided by the procedure.
        ''' </summary>
        Public Overrides Function GetNodesByRootID(ByVal root_id As Integer, Optional ByVal display As Boolean = True, Optional display_in_menus As Boolean = True, Optional display_in_lists As Boolean = True) As System.Collections.Generic.List(Of NodeDetails)

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNodesByRootID_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                cmd.Parameters.Add("@display", SqlDbType.Bit).Value = display
                cmd.Parameters.Add("@display_in_menus", SqlDbType.Bit).Value = display_in_menus
                cmd.Parameters.Add("@display_in_lists", SqlDbType.Bit).Value = display_in_lists
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' only_displayable is forwarded as a single bit. Unlike GetNodesByRootID, there are no
        ''' separate menu or list flags here.
        ''' </summary>
        Public Overrides Function GetNodesByGroupID(group_id As Integer, only_displayable As Boolean) As System.Collections.Generic.List(Of NodeDetails)
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNodesByGroupID_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@group_id", SqlDbType.Int).Value = group_id
                cmd.Parameters.Add("@only_displayable", SqlDbType.Bit).Value = only_displayable
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Both dates are sent as SqlDbType.DateTime, whose range starts in 1753. A Date value
        ''' earlier than that, such as an uninitialised Date, makes the command fail when it runs.
        ''' Whether the range bounds are inclusive is decided by the procedure.
        ''' </summary>
        Public Overrides Function GetNodesByPublishDateRange(ByVal root_id As Integer, ByVal start_date As Date, ByVal end_date As Date) As Generic.List(Of NodeDetails)

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNodesByPublishDateRange_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                cmd.Parameters.Add("@start_date", SqlDbType.DateTime).Value = start_date
                cmd.Parameters.Add("@end_date", SqlDbType.DateTime).Value = end_date
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Returns the rows the procedure selects for one root. UpdateNode is the method here that
        ''' writes the managed_on_publish flag.
        ''' </summary>
        Public Overrides Function GetNodesManagedByPublish(ByVal root_id As Integer) As Generic.List(Of NodeDetails)
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNodesManagedByPublish_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Keyed by publish_id rather than by a root or node id, so the set of nodes returned
        ''' depends only on that publish record.
        ''' </summary>
        Public Overrides Function GetNodesByPendingPublish(ByVal publish_id As Integer) As Generic.List(Of NodeDetails)
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNodesByPendingPublish_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@publish_id", SqlDbType.Int).Value = publish_id
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        Public Overrides Function GetMostRecentlyUpdatedNodes(ByVal root_id As Integer, ByVal return_count As Integer) As Generic.List(Of NodeDetails)

            'I use teh dbo.fn_LastModifiedForMostRecentlyUpdatedNode to sort here as it uses the date last modified by checking the date_modified property for all the page modules and aliases - this works well where modules and aliases have been created / updated from code where as teh date_modified for the parent node in the alravia_node_Tbl is not amended
            Dim sql As String

            ' Both values are integers formatted into the text, so no parameters are needed. For
            ' example, return_count 5 and root_id 2 give SELECT TOP 5 ... WHERE root_id=2, and a
            ' return_count of 0 gives an empty list. Layout and archived nodes are left out. The
            ' NOLOCK hint reads without shared locks, so rows from uncommitted transactions can
            ' appear.
            sql = String.Format("SELECT TOP {0} * FROM alravia_node_tbl T1 (NOLOCK) WHERE root_id={1} AND layout=0 AND archived=0 ORDER BY dbo.fn_LastModifiedForMostRecentlyUpdatedNode(T1.node_id) DESC", return_count.ToString, root_id.ToString)
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand(sql, cn)
                cmd.CommandType = Data.CommandType.Text
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Builds one SQL statement from a filter split on spaces. Plain words are OR-ed, so a node
        ''' needs any one of them. Words joined with + are AND-ed, so a node needs all of them. The
        ''' two sets are combined with UNION. For example, 'news b+c' returns nodes tagged news plus
        ''' nodes tagged both b and c, excluding archived nodes, newest publish_date first.
        ''' </summary>
        Public Overrides Function GetNodesByTagFilter(ByVal root_id As Integer, ByVal tag_filter As String, displayOnly As Boolean) As System.Collections.Generic.List(Of NodeDetails)
            Dim sql, subQuery, displayOnlyWhere As String
            Dim tagList As New List(Of String)
            Dim tagParams As New List(Of SqlParameter)

            'First we extract the tags that we're going to seearch on
            Dim aryExprs As String() = tag_filter.Split(" ")
            ' tagCString collects the placeholder names for the IN list, such as '@tag0,@tag1',
            ' and tagParams holds the matching SqlParameter objects. Names are numbered from
            ' tagParams.Count, so they stay unique across both loops that add parameters.
            Dim tagCString As String = ""
            For Each s As String In aryExprs
                If Not s.Contains("+") Then
                    ' VB converts a non-zero length to True, so a comma goes before every name
                    ' except the first.
                    If tagCString.Length Then
                        tagCString = tagCString & ","
                    End If
                    Dim paramName As String = "@tag" & tagParams.Count.ToString
                    tagCString = tagCString & paramName
                    ' The trimmed word travels as a parameter value and is never written into the
                    ' SQL text.
                    tagParams.Add(New SqlParameter(paramName, SqlDbType.NVarChar) With {.Value = s.Trim})
                Else
                    ' All plus-joined words from the whole filter go into one flat list. So 'b+c
                    ' d+e' ends up requiring all four tags together rather than either pair.
                    For Each tagName As String In s.Split("+")
                        tagList.Add(tagName.Trim)
                    Next
                End If
            Next

            'We start with getting the general list of nodes tagged with the tags that they asked for
            Dim subSql As String = Nothing
            If Not String.IsNullOrEmpty(tagCString) Then
                ' Only root_id is formatted into the text; the tag names arrive through the @tagN
                ' placeholders. DISTINCT keeps one row per entity even when it carries several of
                ' the requested words.
                subSql = String.Format("SELECT DISTINCT(T1.entity_key) FROM alravia_taggedentity_xref T1 (NOLOCK) JOIN alravia_tag_tbl T2 (NOLOCK) ON T1.tag_id = T2.tag_id WHERE T2.Name IN ({0}) AND T2.root_id={1}", tagCString, root_id.ToString)
            End If

            'Now we have our teacup full of big initial list, we can begin to filter it down bit-by-bit
            Dim i As Integer = 0
            ' When tagList is empty the body never runs and subQuery stays Nothing, which VB's &
            ' operator treats as an empty string further down.
            For i = 0 To tagList.Count - 1
                'We create and boolAnd filter (ie. p+g for those tagged with both p and g), the drag the tags off everything starting from the second
                If i > 0 Then
                    ' From the second tag onward, each per-tag SELECT is nested into the first
                    ' SELECT's WHERE clause as AND entity_key IN (...). The result is the
                    ' intersection of the per-tag entity sets.
                    subQuery = subQuery & " AND entity_key IN ("
                End If

                ' Numbering continues after the plain-word parameters. With 'news b+c', news is
                ' @tag0, b is @tag1 and c is @tag2.
                Dim tagParamName As String = "@tag" & tagParams.Count.ToString
                tagParams.Add(New SqlParameter(tagParamName, SqlDbType.NVarChar) With {.Value = tagList(i)})
                ' Each name is resolved to one tag_id by a scalar subquery restricted to this
                ' root, and then to the entities linked to that tag.
                subQuery = subQuery & String.Format("SELECT entity_key FROM alravia_taggedentity_xref WHERE tag_id = (SELECT tag_id FROM alravia_tag_tbl WHERE name={0} AND root_id={1})", tagParamName, root_id.ToString)

                If i > 0 Then
                    ' Closes the parenthesis opened for this tag.
                    subQuery = subQuery & ")"
                End If

            Next

            ' UNION is inserted only when both halves exist. With only plain words, or only
            ' plus-joined words, subSql ends up as just that half.
            If Not String.IsNullOrEmpty(subSql) And Not String.IsNullOrEmpty(subQuery) Then
                subSql = subSql & " UNION "
            End If

            ' If subQuery is still Nothing, the & operator leaves subSql unchanged.
            subSql = subSql & subQuery

            'We bring in the checkbox only selector if we have to (which if constant)
            displayOnlyWhere = String.Empty
            If displayOnly Then
                ' When displayOnly is False, display is not tested at all, so hidden nodes are
                ' returned too.
                displayOnlyWhere = " AND display=1 "
            End If

            'Now the main query
            sql = String.Format("SELECT * FROM alravia_node_tbl (NOLOCK) WHERE archived=0 {1} AND entity_key IN ({0}) ORDER BY publish_date DESC", subSql, displayOnlyWhere)

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand(sql, cn)
                ' The whole parameter list, covering both the OR half and the AND half, is
                ' attached in one call. CommandType is left at the SqlCommand default of Text.
                cmd.Parameters.AddRange(tagParams.ToArray)
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using

        End Function

        ''' <summary>
        ''' CommandType is set after the parameters here. The order does not matter because the
        ''' property is only read when the command executes.
        ''' </summary>
        Public Overrides Function GetNodesByChildComponentID(ByVal root_id As Integer, ByVal child_component_id As Integer) As System.Collections.Generic.List(Of NodeDetails)

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNodesByChildComponentID_sp", cn)
                cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                cmd.Parameters.Add("@child_component_id", SqlDbType.Int).Value = child_component_id
                cmd.CommandType = Data.CommandType.StoredProcedure
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' property_name and value are sized at 50 and 255 characters. Longer strings are cut to
        ''' those sizes by the parameter before reaching the procedure.
        ''' </summary>
        Public Overrides Function GetNodesByNodeControlSetting(ByVal root_id As Integer, ByVal property_name As String, ByVal value As String) As System.Collections.Generic.List(Of NodeDetails)
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNodesByNodeControlSetting_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                cmd.Parameters.Add("@property_name", SqlDbType.NVarChar, 50).Value = property_name
                cmd.Parameters.Add("@value", SqlDbType.NVarChar, 255).Value = value
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Each flag is compared with '=', so False selects only nodes whose flag is off rather
        ''' than meaning 'any'. Archived nodes, and nodes whose publish_date is later than the
        ''' server's current time, are left out.
        ''' </summary>
        Public Overrides Function GetChildNodes(ByVal node_id As Integer, ByVal child_sort_type_id As Integer, display As Boolean, display_in_menus As Boolean, display_in_lists As Boolean) As System.Collections.Generic.List(Of NodeDetails)

            Using cn As New SqlConnection(Me.ConnectionString)
                ' The sort expression is concatenated into the format string before String.Format
                ' runs. The placeholders {0} to {3} are filled afterwards from node_id and the
                ' three converted flags.
                Dim sql As String = "SELECT * FROM alravia_node_tbl (NOLOCK) WHERE archived=0 AND parent_id={0} AND display={1} AND display_in_menus={2} AND display_in_lists={3} AND publish_date <= GETDATE() ORDER BY " & GetChildNodeSortExpression(child_sort_type_id)
                ' Each flag passes through DataObject.ConvertBooleanToBit before being written
                ' into its placeholder. node_id 7 becomes parent_id=7.
                sql = String.Format(sql, node_id, DataObject.ConvertBooleanToBit(display), DataObject.ConvertBooleanToBit(display_in_menus), DataObject.ConvertBooleanToBit(display_in_lists))

                Dim cmd As New SqlCommand(sql, cn)
                cmd.CommandType = Data.CommandType.Text
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using

        End Function

        ''' <summary>
        ''' Unlike the overload above, this one applies only archived=0. Hidden, menu-less,
        ''' list-less and future-dated children are all included.
        ''' </summary>
        Public Overrides Function GetChildNodes(ByVal node_id As Integer, ByVal child_sort_type_id As Integer) As System.Collections.Generic.List(Of NodeDetails)

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim sql As String = String.Format("SELECT * FROM alravia_node_tbl (NOLOCK) WHERE archived=0 AND  parent_id={0} ORDER BY " & GetChildNodeSortExpression(child_sort_type_id), node_id)

                ' CommandType is not set, so the SqlCommand default of Text applies.
                Dim cmd As New SqlCommand(sql, cn)
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using

        End Function

        ''' <summary>
        ''' Takes root_id so the top level of a site can be listed. node_id 0 stands for 'no
        ''' parent'.
        ''' </summary>
        Public Overrides Function GetChildNodes(ByVal root_id As Integer, ByVal node_id As Integer, ByVal child_sort_type_id As Integer) As System.Collections.Generic.List(Of NodeDetails)
            Dim sql As String

            Using cn As New SqlConnection(Me.ConnectionString)
                ' For node_id 12 the clause becomes parent_id=12. For node_id 0 it becomes
                ' parent_id IS NULL AND layout=0, so with root_id 5 the WHERE reads archived=0 AND
                ' root_id=5 AND parent_id IS NULL AND layout=0. Layout nodes are therefore
                ' excluded only at the top level.
                Dim parent_id As String = "=" & node_id.ToString
                If node_id = 0 Then 'If it's zero, then this is the root node for the site
                    parent_id = " IS NULL AND layout=0"
                End If

                sql = String.Format("SELECT * FROM alravia_node_tbl (NOLOCK) WHERE archived=0 AND root_id={0} AND parent_id{1} ORDER BY " & GetChildNodeSortExpression(child_sort_type_id), root_id, parent_id)
                Dim cmd As New SqlCommand(sql, cn)
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using

        End Function

        ''' <summary>
        ''' page_index is zero-based. The window covers rows page_index*page_size+1 through
        ''' (page_index+1)*page_size, so page_index 2 with page_size 10 returns rows 21 to 30. A
        ''' page_size of 0 gives BETWEEN 1 AND 0, which is an empty list.
        ''' </summary>
        Public Overrides Function GetChildNodes(ByVal node_id As Integer, ByVal child_sort_type_id As Integer, ByVal page_index As Integer, ByVal page_size As Integer) As System.Collections.Generic.List(Of NodeDetails)


            Dim sql As String = String.Empty

            ' Both branches exclude layout and archived nodes. ROW_NUMBER and the outer ORDER BY
            ' use the same sort expression, so each page keeps the numbered order.
            If node_id = 0 Then 'If it's zero, then this is the root node for the site
                ' This branch never references {0}, so node_id only decides which branch runs.
                sql = String.Format("SELECT * FROM (SELECT *, ROW_NUMBER() OVER (ORDER BY {1}) AS RowNum FROM alravia_node_tbl WHERE parent_id IS NULL AND layout=0 AND archived=0) T1 WHERE T1.RowNum BETWEEN ({2}*{3}+1) AND (({2}+1)*{3}) ORDER BY {1}", node_id, GetChildNodeSortExpression(child_sort_type_id), page_index, page_size)
            Else
                ' Here {0} is node_id, written into the text as an integer.
                sql = String.Format("SELECT * FROM (SELECT *, ROW_NUMBER() OVER (ORDER BY {1}) AS RowNum FROM alravia_node_tbl WHERE parent_id = {0} AND layout=0 AND archived=0) T1 WHERE T1.RowNum BETWEEN ({2}*{3}+1) AND (({2}+1)*{3}) ORDER BY {1}", node_id, GetChildNodeSortExpression(child_sort_type_id), page_index, page_size)
            End If

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand(sql, cn)
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using

        End Function

        ''' <summary>
        ''' The count is the first column of the first row. ExecuteScalar's Object result is
        ''' converted to Integer implicitly on return.
        ''' </summary>
        Public Overrides Function GetChildNodesCount(ByVal node_id As Integer) As Integer
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetChildNodesCount_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
                cn.Open()
                Return ExecuteScalar(cmd)
            End Using
        End Function

        'Gets nodes for menu items for the live/home site
        Public Overrides Function GetRootNodesForMenuItems(ByVal root_id As Integer) As List(Of NodeDetails)

            ' Top-level menu selection for the root is done by the procedure.
            ' GetChildNodesForMenuItems covers the levels below with composed SQL.
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetRootNodesForMenuItems_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        'Gets nodes for menu items for the live/home site
        Public Overrides Function GetChildNodesForMenuItems(ByVal node_id As Integer, ByVal child_sort_type_id As Integer) As System.Collections.Generic.List(Of NodeDetails)

            ' Keeps only children that are displayed, flagged for menus and already published by
            ' server time. The string is concatenated first and then node_id fills {0}, so node_id
            ' 3 gives archived=0 AND parent_id=3.
            Dim sql As String = String.Format("SELECT * FROM alravia_node_tbl (NOLOCK) WHERE archived=0 AND parent_id={0} AND display=1 AND display_in_menus=1 AND publish_date <= GETDATE() ORDER BY " & GetChildNodeSortExpression(child_sort_type_id), node_id)

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand(sql, cn)
                cmd.CommandType = Data.CommandType.Text
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using

        End Function

        ''' <summary>
        ''' Count counterpart of GetChildNodesForMenuItems. Its filter lives in the procedure, not
        ''' in the SQL text of that method.
        ''' </summary>
        Public Overrides Function GetChildNodesForMenuItemsCount(ByVal node_id As Integer) As Integer
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetChildNodesForMenuItemsCount_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
                cn.Open()
                Return ExecuteScalar(cmd)
            End Using
        End Function

        ''' <summary>
        ''' archiveList chooses between current and archived children that are displayed, listed and
        ''' already published.
        ''' </summary>
        Public Overrides Function GetChildNodesPageLinks(ByVal node_id As Integer, ByVal child_sort_type_id As Integer, Optional archiveList As Boolean = False) As System.Collections.Generic.List(Of NodeDetails)

            ' String.Format writes the Boolean as the text True or False inside quotes, and SQL
            ' Server converts those strings to bit 1 or 0 when comparing them with archived. With
            ' the default False the clause reads archived='False'.
            Dim sql As String = String.Format("SELECT * FROM alravia_node_tbl (NOLOCK) WHERE archived='{1}' AND parent_id={0} AND display=1 AND display_in_lists=1 AND publish_date <= GETDATE() ORDER BY " & GetChildNodeSortExpression(child_sort_type_id), node_id, archiveList)
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand(sql, cn)
                cmd.CommandType = Data.CommandType.Text
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using

        End Function

        ''' <summary>
        ''' Count counterpart of GetChildNodesPageLinks. Its filter is defined by the procedure.
        ''' </summary>
        Public Overrides Function GetChildNodesPageLinksCount(ByVal node_id As Integer) As Integer
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetChildNodesPageLinksCount_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
                cn.Open()
                Return ExecuteScalar(cmd)
            End Using
        End Function

        ''' <summary>
        ''' Returns the nodes the layout procedure selects for the root, mapped by the same
        ''' NodeDetails collection helper as the other lists.
        ''' </summary>
        Public Overrides Function GetNodeLayouts(ByVal root_id As Integer) As List(Of NodeDetails)
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNodeLayouts_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Calls the procedure named GetTemplateCanBeDeleted. The scalar result is converted to
        ''' Boolean implicitly, so a non-zero number becomes True and zero becomes False.
        ''' </summary>
        Public Overrides Function GetLayoutCanBeDeleted(ByVal node_id As Integer) As Boolean
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetTemplateCanBeDeleted_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
                cn.Open()
                Return ExecuteScalar(cmd)
            End Using
        End Function

        ''' <summary>
        ''' Filters one root by node_type_id, the value InsertNode and UpdateNode store as a plain
        ''' integer.
        ''' </summary>
        Public Overrides Function GetNodesByNodeType(ByVal root_id As Integer, ByVal node_type_id As Integer) As System.Collections.Generic.List(Of NodeDetails)
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNodesByNodeType_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                cmd.Parameters.Add("@node_type_id", SqlDbType.Int).Value = node_type_id
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Filters one root by level_in_tree, the value UpdateNode writes. GetMaxLevelInTree gives
        ''' the deepest level available for the same root.
        ''' </summary>
        Public Overrides Function GetNodesByLevelInTree(ByVal root_id As Integer, ByVal level_in_tree As Integer) As System.Collections.Generic.List(Of NodeDetails)

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNodesByLevelInTree_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                cmd.Parameters.Add("@level_in_tree", SqlDbType.Int).Value = level_in_tree
                cn.Open()
                Return GetNodeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using

        End Function

#Region "Nodes Utility Methods"

        Public Overrides Function GetNodeCount(Optional root_id As Integer = 0) As Integer

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNodeCount_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                ' Declared output-only, so no input value is sent for it.
                cmd.Parameters.Add("@nodecount", SqlDbType.Int).Direction = ParameterDirection.Output
                cn.Open()

                ExecuteNonQuery(cmd)
                ' Output parameter values are filled in only after the command completes, which is
                ' why this read follows ExecuteNonQuery. The Object is converted to Integer
                ' implicitly.
                Return cmd.Parameters("@nodecount").Value
            End Using

        End Function

#End Region

#End Region

#Region "NodeType Methods"

        ''' <summary>
        ''' Node types are not scoped to a root; the whole list comes from one parameterless
        ''' procedure.
        ''' </summary>
        Public Overrides Function GetNodeTypes() As System.Collections.Generic.List(Of NodeTypeDetails)

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNodeTypes_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cn.Open()

                Return GetNodeTypeDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

#End Region

#Region "ChildSort Methods"

        'Gets the id of the child node sort type for the child nodes of the passed in node
        Public Overrides Function GetChildSortTypeID(ByVal node_id As Integer) As Integer
            ' Returns the sort type stored for the node. This is the kind of value the
            ' GetChildNodes overloads and the menu and page-link methods take as
            ' child_sort_type_id, which GetChildNodeSortExpression turns into an ORDER BY.
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetChildSortTypeID_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
                cn.Open()
                Return ExecuteScalar(cmd)
            End Using
        End Function

#End Region

#Region "Node Linking Methods"

        ''' <summary>
        ''' Returns the scalar count the procedure computes for node_id, converted to Integer
        ''' implicitly.
        ''' </summary>
        Public Overrides Function GetNodesUseLayoutCount(ByVal node_id As Integer) As Integer
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNodesUseLayoutCount_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
                cn.Open()
                Return ExecuteScalar(cmd)
            End Using
        End Function

#End Region

#Region "Node Utility Methods"

        ''' <summary>
        ''' The scalar result is converted to Integer implicitly and gives the upper bound for
        ''' GetNodesByLevelInTree on the same root.
        ''' </summary>
        Public Overrides Function GetMaxLevelInTree(ByVal root_id As Integer) As Integer
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetMaxLevelInTree_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                cn.Open()
                Return ExecuteScalar(cmd)
            End Using
        End Function

        ''' <summary>
        ''' Returns True only when exactly one row is affected. No change, or a change to several
        ''' rows, both give False.
        ''' </summary>
        Public Overrides Function IncrementViewcount(ByVal root_id As Integer, ByVal node_id As Integer) As Boolean
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_IncrementViewcount_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
                cn.Open()
                Return (ExecuteNonQuery(cmd) = 1)
            End Using
        End Function

        ''' <summary>
        ''' The path goes through DataObject.ConvertEmptyStringToDBNull and is limited to 1000
        ''' characters. Success means exactly one affected row.
        ''' </summary>
        Public Overrides Function UpdateNodeVirtualPathRewritten(ByVal node_id As Integer, ByVal virtual_path_rewritten As String) As Boolean
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_UpdateNodeVirtualPathRewritten_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
                cmd.Parameters.Add("@virtual_path_rewritten", SqlDbType.NVarChar, 1000).Value = DataObject.ConvertEmptyStringToDBNull(virtual_path_rewritten)
                cn.Open()
                Return (ExecuteNonQuery(cmd) = 1)
            End Using
        End Function

        ''' <summary>
        ''' The Guid is sent unchanged while last_modified_by passes through the empty-string
        ''' helper. Success means exactly one affected row.
        ''' </summary>
        Public Overrides Function UpdateEntityKey(ByVal node_id As Integer, ByVal entity_key As System.Guid, last_modified_by As String) As Boolean
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_UpdateEntityKey_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
                cmd.Parameters.Add("@entity_key", SqlDbType.UniqueIdentifier).Value = entity_key
                cmd.Parameters.Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(last_modified_by)
                cn.Open()
                Return (ExecuteNonQuery(cmd) = 1)
            End Using
        End Function

#End Region

#Region "Node CRUD Methods"

        Public Overrides Function InsertNode(ByVal node As NodeDetails) As Integer
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_InsertNode_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                With cmd.Parameters
                    ' Optional references (parent, child layout, child component, child sort type
                    ' and theme) go through ConvertZeroIntegerToDBNull. root_id, node_type_id,
                    ' component_id and master_template_id are sent as plain integers.
                    .Add("@parent_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(node.parent_id)
                    .Add("@root_id", SqlDbType.Int).Value = node.root_id
                    .Add("@node_type_id", SqlDbType.Int).Value = node.node_type_id
                    .Add("@component_id", SqlDbType.Int).Value = node.component_id
                    .Add("@child_layout_node_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(node.child_layout_node_id)
                    .Add("@child_component_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(node.child_component_id)
                    .Add("@child_sort_type_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(node.child_sort_type_id)
                    .Add("@master_template_id", SqlDbType.Int).Value = node.master_template_id
                    .Add("@theme_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(node.theme_id)
                    ' page_link_text, menu_item_text and last_modified_by are sent unchanged,
                    ' unlike the other text fields, which go through ConvertEmptyStringToDBNull.
                    .Add("@page_link_text", SqlDbType.NVarChar, 500).Value = node.page_link_text
                    .Add("@page_link_css", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(node.page_link_css)
                    .Add("@menu_item_text", SqlDbType.NVarChar, 50).Value = node.menu_item_text
                    .Add("@menu_item_css", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(node.menu_item_css)
                    .Add("@link_rel", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(node.link_rel)
                    .Add("@link_title", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(node.link_title)
                    .Add("@page_anchor", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(node.page_anchor)
                    .Add("@short_description", SqlDbType.NVarChar, 2000).Value = DataObject.ConvertEmptyStringToDBNull(node.short_description)
                    .Add("@page_title", SqlDbType.NVarChar, 255).Value = DataObject.ConvertEmptyStringToDBNull(node.page_title)
                    .Add("@meta_keywords", SqlDbType.NVarChar, 255).Value = DataObject.ConvertEmptyStringToDBNull(node.meta_keywords)
                    .Add("@meta_description", SqlDbType.NVarChar, 500).Value = DataObject.ConvertEmptyStringToDBNull(node.meta_description)
                    .Add("@meta_abstract", SqlDbType.NVarChar, 255).Value = DataObject.ConvertEmptyStringToDBNull(node.meta_abstract)
                    .Add("@meta_author", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(node.meta_author)
                    .Add("@meta_robots", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(node.meta_robots)
                    .Add("@meta_copyright", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(node.meta_copyright)
                    .Add("@thumbnail", SqlDbType.NVarChar, 255).Value = DataObject.ConvertEmptyStringToDBNull(node.thumbnail)
                    .Add("@main_photo", SqlDbType.NVarChar, 255).Value = DataObject.ConvertEmptyStringToDBNull(node.main_photo)
                    .Add("@slug", SqlDbType.NVarChar, 255).Value = DataObject.ConvertEmptyStringToDBNull(node.slug)
                    ' publish_date passes through ConvertDefaultDateTimeToDBNull before being sent
                    ' as DateTime.
                    .Add("@publish_date", SqlDbType.DateTime).Value = DataObject.ConvertDefaultDateTimeToDBNull(node.publish_date)
                    .Add("@external_url", SqlDbType.NVarChar, 255).Value = DataObject.ConvertEmptyStringToDBNull(node.external_url)
                    .Add("@external_target", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(node.external_target)
                    .Add("@display", SqlDbType.Bit).Value = node.display
                    .Add("@display_in_menus", SqlDbType.Bit).Value = node.display_in_menus
                    .Add("@display_in_lists", SqlDbType.Bit).Value = node.display_in_lists
                    .Add("@ssl", SqlDbType.Bit).Value = node.ssl
                    .Add("@layout", SqlDbType.Bit).Value = node.layout
                    ' The Decimal parameter has no precision or scale set, so ADO.NET infers them
                    ' from the value.
                    .Add("@sitemap_url_priority", SqlDbType.Decimal).Value = node.sitemap_url_priority
                    ' A one-character NChar, so only the first character of the frequency value
                    ' fits.
                    .Add("@sitemap_change_frequency", SqlDbType.NChar, 1).Value = node.sitemap_change_frequency
                    .Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = node.last_modified_by
                    ' Output-only; the procedure assigns the new id, and it is read back after
                    ' execution.
                    .Add("@node_id", SqlDbType.Int).Direction = ParameterDirection.Output
                End With

                cn.Open()
                ExecuteNonQuery(cmd)
                ' Read after ExecuteNonQuery, when output values are available, and converted to
                ' Integer implicitly.
                Return cmd.Parameters("@node_id").Value
            End Using
        End Function

        ''' <summary>
        ''' Sends the full set of fields, keyed by node_id, through one procedure; this method has
        ''' no partial-update path. Success is one or more affected rows, so counts above one are
        ''' also accepted.
        ''' </summary>
        Public Overrides Function UpdateNode(ByVal node As NodeDetails) As Boolean
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_UpdateNode_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                With cmd.Parameters
                    .Add("@node_id", SqlDbType.Int).Value = node.node_id
                    ' The same zero-to-NULL handling as InsertNode applies to the optional
                    ' references.
                    .Add("@parent_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(node.parent_id)
                    .Add("@root_id", SqlDbType.Int).Value = node.root_id
                    .Add("@node_type_id", SqlDbType.Int).Value = node.node_type_id
                    .Add("@component_id", SqlDbType.Int).Value = node.component_id
                    .Add("@child_layout_node_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(node.child_layout_node_id)
                    .Add("@child_component_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(node.child_component_id)
                    .Add("@child_sort_type_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(node.child_sort_type_id)
                    .Add("@master_template_id", SqlDbType.Int).Value = node.master_template_id
                    .Add("@theme_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(node.theme_id)
                    .Add("@page_link_text", SqlDbType.NVarChar, 500).Value = node.page_link_text
                    .Add("@page_link_css", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(node.page_link_css)
                    .Add("@menu_item_text", SqlDbType.NVarChar, 50).Value = node.menu_item_text
                    .Add("@menu_item_css", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(node.menu_item_css)
                    .Add("@link_rel", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(node.link_rel)
                    .Add("@link_title", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(node.link_title)
                    .Add("@page_anchor", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(node.page_anchor)
                    .Add("@short_description", SqlDbType.NVarChar, 2000).Value = DataObject.ConvertEmptyStringToDBNull(node.short_description)
                    .Add("@page_title", SqlDbType.NVarChar, 255).Value = DataObject.ConvertEmptyStringToDBNull(node.page_title)
                    .Add("@meta_keywords", SqlDbType.NVarChar, 255).Value = DataObject.ConvertEmptyStringToDBNull(node.meta_keywords)
                    .Add("@meta_description", SqlDbType.NVarChar, 500).Value = DataObject.ConvertEmptyStringToDBNull(node.meta_description)
                    .Add("@meta_abstract", SqlDbType.NVarChar, 255).Value = DataObject.ConvertEmptyStringToDBNull(node.meta_abstract)
                    .Add("@meta_author", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(node.meta_author)
                    .Add("@meta_robots", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(node.meta_robots)
                    .Add("@meta_copyright", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(node.meta_copyright)
                    .Add("@thumbnail", SqlDbType.NVarChar, 255).Value = DataObject.ConvertEmptyStringToDBNull(node.thumbnail)
                    .Add("@main_photo", SqlDbType.NVarChar, 255).Value = DataObject.ConvertEmptyStringToDBNull(node.main_photo)
                    .Add("@slug", SqlDbType.NVarChar, 255).Value = DataObject.ConvertEmptyStringToDBNull(node.slug)
                    .Add("@publish_date", SqlDbType.DateTime).Value = DataObject.ConvertDefaultDateTimeToDBNull(node.publish_date)
                    .Add("@external_url", SqlDbType.NVarChar, 255).Value = DataObject.ConvertEmptyStringToDBNull(node.external_url)
                    .Add("@external_target", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(node.external_target)
                    .Add("@display", SqlDbType.Bit).Value = node.display
                    .Add("@display_in_menus", SqlDbType.Bit).Value = node.display_in_menus
                    .Add("@display_in_lists", SqlDbType.Bit).Value = node.display_in_lists
                    .Add("@ssl", SqlDbType.Bit).Value = node.ssl
                    ' sort_order, archived, level_in_tree and managed_on_publish appear only in
                    ' the update; InsertNode does not send them.
                    .Add("@sort_order", SqlDbType.Int).Value = node.sort_order
                    .Add("@layout", SqlDbType.Bit).Value = node.layout
                    .Add("@archived", SqlDbType.Bit).Value = node.archived
                    .Add("@level_in_tree", SqlDbType.Int).Value = node.level_in_tree
                    .Add("@managed_on_publish", SqlDbType.Bit).Value = node.managed_on_publish
                    .Add("@sitemap_url_priority", SqlDbType.Decimal).Value = node.sitemap_url_priority
                    .Add("@sitemap_change_frequency", SqlDbType.NChar, 1).Value = node.sitemap_change_frequency
                    .Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = node.last_modified_by
                End With

                ' The affected-row count is the only success signal; no output parameters are
                ' read.
                cn.Open()
                Dim number_affected As Integer = ExecuteNonQuery(cmd)
                Return (number_affected >= 1)
            End Using
        End Function

        ''' <summary>
        ''' parent_id defaults to 0 and, like theme_id, passes through ConvertZeroIntegerToDBNull.
        ''' Any positive affected count is success, so applying one theme to many nodes still
        ''' returns True.
        ''' </summary>
        Public Overrides Function UpdateNodeThemes(ByVal root_id As Integer, ByVal theme_id As Integer, ByVal last_modified_by As String, Optional parent_id As Integer = 0) As Boolean
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_UpdateNodeThemes_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                cmd.Parameters.Add("@theme_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(theme_id)
                cmd.Parameters.Add("@parent_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(parent_id)
                cmd.Parameters.Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = last_modified_by
                cn.Open()
                Dim number_affected As Integer = ExecuteNonQuery(cmd)
                Return (number_affected > 0)
            End Using
        End Function

        ''' <summary>
        ''' True only when exactly one row is affected.
        ''' </summary>
        Public Overrides Function DeleteNode(ByVal node_id As Integer) As Boolean
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_DeleteNode_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
                cn.Open()
                Dim number_affected As Integer = ExecuteNonQuery(cmd)
                Return (number_affected = 1)
            End Using
        End Function

        ''' <summary>
        ''' Uses &gt;= 0, so a root with no nodes still reports success.
        ''' </summary>
        Public Overrides Function DeleteNodesByRootID(ByVal root_id As Integer) As Boolean
            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_DeleteNodesByRootID_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                cn.Open()
                Dim number_affected As Integer = ExecuteNonQuery(cmd)
                Return (number_affected >= 0)
            End Using
        End Function

#End Region

#Region "Child Nodes Sort Methods"

        ''' <summary>
        ''' Single-row read mapped by GetChildNodeSortDetailsFromReader. Returns Nothing when no row
        ''' comes back.
        ''' </summary>
        Public Overrides Function GetChildNodesSortOrder(ByVal node_id As Integer) As ChildNodeSortDetails

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetChildNodesSortOrder_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
                cn.Open()
                Dim reader As SqlDataReader = ExecuteReader(cmd)
                If reader.Read Then
                    Return GetChildNodeSortDetailsFromReader(reader)
                Else
                    Return Nothing
                End If

            End Using

        End Function

        ''' <summary>
        ''' Returns every sort type the procedure lists, as ChildNodeSortDetails objects.
        ''' </summary>
        Public Overrides Function GetChildNodeSortOrders() As Generic.List(Of ChildNodeSortDetails)

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetChildNodeSorts_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cn.Open()
                Return GetChildNodeSortDetailsCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Success is one or more affected rows.
        ''' </summary>
        Public Overrides Function SetToFirstInSortOrder(ByVal node_id As Integer) As Boolean

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_SetToFirstInSortOrder_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
                cn.Open()
                Dim number_affected As Integer = ExecuteNonQuery(cmd)
                Return (number_affected >= 1)
            End Using
        End Function


#End Region

#Region "Module Node Type Methods"

        ''' <summary>
        ''' Single-row read mapped by GetNodeTypeDetailsFromReader. Returns Nothing for an unknown
        ''' node_type_id.
        ''' </summary>
        Public Overrides Function GetNodeType(ByVal node_type_id As Integer) As NodeTypeDetails

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNodeType_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@node_type_id", SqlDbType.Int).Value = node_type_id
                cn.Open()
                Dim reader As SqlDataReader = ExecuteReader(cmd)

                If reader.Read Then
                    Return GetNodeTypeDetailsFromReader(reader)
                Else
                    Return Nothing
                End If
            End Using

        End Function

#End Region

#Region "XML Methods"

        Public Overrides Function GetNodesXML(ByVal root_id As Integer) As String

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNodes_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                cn.Open()

                Return GetNestedNodesXML(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Reuses the GetNode procedure, so the XML is built from the same result GetNode maps into
        ''' NodeDetails.
        ''' </summary>
        Public Overrides Function GetNodeXML(ByVal node_id As Integer) As String

            Using cn As New SqlConnection(Me.ConnectionString)
                Dim cmd As New SqlCommand("alravia_core_node_GetNode_sp", cn)
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
                cn.Open()
                Return GetNestedNodesXML(ExecuteReader(cmd))
            End Using
        End Function

#End Region

    End Class
End Namespace
