' Lets an admin list, edit, create and delete the .ascx user controls kept in one configured
' directory. Page_Load binds only on the first request. Each handler first sets file_path and then
' either calls BindPage, which reads file_path to load the file text and preselect the dropdown,
' or refreshes the page. Paths chosen in the dropdown pass through MapAscxPath before they are
' written or deleted.
Imports System.IO
Imports System.Web.UI.WebControls
Imports Alravia
Imports Alravia.Core
Imports Alravia.Core.UI
Imports Alravia.Core.UI.Groove
Imports Alravia.Core.BLL

Namespace Webpages
Partial Public Class UserControlEditor
    Inherits Alravia.Core.UI.BaseAdminPage


#Region " DECLARATIONS "
    ''' <summary>
    ''' Physical folder mapped from the ADMIN_UserControlEditorPath setting when the page object is
    ''' built; it is the base folder for listing, naming new files and checking paths.
    ''' </summary>
    Private _ascx_directory As String = _
        Me.Server.MapPath(CoreSettings.GetSetting("ADMIN_UserControlEditorPath"))
    Private _file_path As String = String.Empty
#End Region

#Region " PROPERTIES "
    Protected ReadOnly Property ascx_directory() As String
        Get
            Return _ascx_directory
        End Get
    End Property

    Protected ReadOnly Property code_template_directory() As String
        Get
            Return Me.Server.MapPath(path_code_templates)
        End Get
    End Property

    Public Property file_path() As String
        Get
            Return _file_path
        End Get
        Set(ByVal Value As String)
            _file_path = Value
        End Set
    End Property
#End Region


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.hyp_cancel.NavigateUrl = Me.Request.Url.PathAndQuery
        If Not Me.Page.IsPostBack Then
            Me.lbl_fileexists.Visible = False
            BindPage()
        End If
    End Sub
    Private Sub BindPage()
        ' Each item shows the bare file name, and its value is the rewritten virtual path that the
        ' handlers later hand to MapAscxPath.
        Dim files() As String = GetDirectoryFiles(Me.ascx_directory, "*.ascx")
        Dim file As String = String.Empty
        Me.ddl_ascx.Items.Clear()
        For Each file In files
            Me.ddl_ascx.Items.Add(New ListItem(Path.GetFileName(file), _
                RewriteServerPathAsVirtualPath(file, False)))
        Next
        ' The value "0" at index 0 is a marker for create mode, which BindPage and the selection
        ' handler both test for.
        Me.ddl_ascx.Items.Insert(0, New System.Web.UI.WebControls.ListItem( _
                        "Create a new user control", "0"))
        If Not String.IsNullOrEmpty(Me.file_path) Then
            ' The application path prefix is stripped before matching, so in an app at "/admin"
            ' the value "/admin/controls/a.ascx" is matched as "/controls/a.ascx".
            Me.ddl_ascx.SelectedValue = Me.RemoveVirtualDirectoryFromFilePath( _
                RewriteServerPathAsVirtualPath(Me.file_path, False))
        End If
        If Me.ddl_ascx.SelectedValue = "0" Then
            Me.ulCodeTemplates.Visible = True
            Me.dwiz.Visible = False
            Me.designer_info.Visible = False
        Else
            ' Gathers the physical paths of every registered control's source and editor file, so
            ' the delete button can be hidden for files that are in use.
            Dim ProtectedPages As New ArrayList
            If Me.ddl_ascx.Items.Count > 0 Then
                Dim reg_control As RegisteredControl = Nothing
                For Each reg_control In admin_root.registered_controls
                    ProtectedPages.Add(Me.Server.MapPath(reg_control.ascx_source))
                    If Not String.IsNullOrEmpty(reg_control.ascx_source_editor) Then
                        ProtectedPages.Add(Me.Server.MapPath(reg_control.ascx_source_editor))
                    End If
                Next
            End If
            Me.ulCodeTemplates.Visible = False
            If Me.lbl_txt_ascx_name.Visible Then Me.lbl_txt_ascx_name.Visible = False
            Me.txt_ascx.Text = GetTextFileContents(Me.file_path)
            Me.dwiz.Visible = Not ProtectedPages.Contains(Me.Server.MapPath("~" & Me.ddl_ascx.SelectedValue))
            Me.designer_info.Visible = True

            ' Derives the tag name from the last path segment, for example "/controls/MyBox.ascx"
            ' gives "mybox".
            Dim tagname As String = _
              Me.ddl_ascx.SelectedValue.Substring(Me.ddl_ascx.SelectedValue.LastIndexOf("/") + 1) _
              .ToLower.Replace(".ascx", String.Empty).ToLower
            Dim register_directive As String = Me.Server.HtmlEncode(String.Format( _
                "<%@ register tagprefix=""mfb"" tagname=""{0}"" src=""{1}"" %>", tagname, Me.ddl_ascx.SelectedValue))
            Me.lbl_register.Text = register_directive

            Dim control_directive As String = Me.Server.HtmlEncode(String.Format( _
                "<mfb:{0} runat=""server"" />", tagname))
            Me.lbl_callout.Text = control_directive
        End If
    End Sub
    Protected Sub lb_save_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles lb_save.Click
        If Page.IsValid Then
            ' The new-name field being visible marks create mode, because BindPage hides it when
            ' an existing file is chosen.
            If Me.lbl_txt_ascx_name.Visible Then
                Me.file_path = Node.UrlRewriteVirtualPathEncoder(Me.txt_ascx_name.Text).Replace("-", String.Empty)
                Me.file_path = _
                    String.Format("{0}{1}.ascx", Me.ascx_directory, Me.file_path)
                ' An existing file is never overwritten here: the warning is shown and file_path
                ' is cleared before returning.
                If File.Exists(Me.file_path) Then
                    Me.lbl_fileexists.Visible = True
                    Me.file_path = String.Empty
                    Exit Sub
                End If
            Else
                ' Edit mode saves back to the selected file, after MapAscxPath confirms it lies
                ' inside the control folder.
                Me.file_path = _
                    MapAscxPath(Me.ddl_ascx.SelectedValue)
            End If

            WriteTextFileContents(Me.file_path, Me.txt_ascx.Text)
            BindPage()
        End If
    End Sub
    Private Sub dwiz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles dwiz.Click
        ' The path is checked before deletion, so a value outside the folder raises
        ' ArgumentException and no file is removed.
        Me.file_path = MapAscxPath(Me.ddl_ascx.SelectedValue)
        IO.File.Delete(Me.file_path)
        RefreshPage()
    End Sub
    Private Sub ddl_ascx_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ddl_ascx.SelectedIndexChanged
        ' Choosing "Create a new user control" reloads the page into its blank state rather than
        ' binding a file.
        If Me.ddl_ascx.SelectedValue = "0" Then
            RefreshPage()
        Else
            Me.file_path = MapAscxPath(Me.ddl_ascx.SelectedValue)
            BindPage()
        End If
    End Sub


    Private Function MapAscxPath(ByVal virtualPath As String) As String
        ' GetFullPath collapses "..\" segments before the prefix test, so a value that climbs out
        ' of the folder fails the test.
        Dim mapped As String = Path.GetFullPath(Me.Server.MapPath("~" & virtualPath))
        Dim baseDir As String = Path.GetFullPath(Me.ascx_directory)
        ' The trailing separator stops a sibling folder from passing: "C:\site\controls2\x.ascx"
        ' does not start with "C:\site\controls\".
        If Not baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            baseDir &= Path.DirectorySeparatorChar
        End If
        If Not mapped.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException("The selected file is not in the user control directory.")
        End If
        Return mapped
    End Function

    Private Function RemoveVirtualDirectoryFromFilePath(ByVal fpath As String) As String
        If Not String.Equals(Me.Request.ApplicationPath, "/") Then
            If fpath.StartsWith(Me.Request.ApplicationPath) Then
                fpath = fpath.Remove(0, Me.Request.ApplicationPath.Length)
            End If
        End If
        Return fpath
    End Function
End Class
End Namespace
