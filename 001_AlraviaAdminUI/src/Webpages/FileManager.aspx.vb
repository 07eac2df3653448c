Imports System.Web
Imports Alravia.Core.UI.Groove
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Alravia.Admin.UI.Controls
Imports Alravia.Core.CoreSettings
Imports System.IO
Imports Alravia.Core.BLL.Node

Namespace Webpages

Partial Public Class FileManager
    Inherits Alravia.Core.UI.BaseAdminPage

#Region " Properties & Variables "

    ''' <summary>
    ''' Virtual root that every browsed directory must stay under. It is the fallback whenever a
    ''' requested directory is rejected, and the root's own delete control is always hidden.
    ''' </summary>
    Private root_dir As String = "/uploads/"

    Private _allowed As ArrayList = Nothing
    Public ReadOnly Property allowed_file_types() As ArrayList
        Get
            ' Built once per page instance from the comma-separated FILEMANAGER_FileTypes setting.
            ' Each entry is matched later as a case-insensitive file name suffix. Split does not
            ' trim, so spaces around entries stay in them. Example: ".jpg,.png" gives two entries.
            If _allowed Is Nothing Then
                _allowed = New ArrayList()
                Dim f As String = GetSetting("FILEMANAGER_FileTypes")
                Dim e As String() = f.Split(Char.Parse(","))
                Dim p As String = String.Empty
                For Each p In e
                    _allowed.Add(p)
                Next
            End If
            Return _allowed
        End Get
    End Property

    Public Property upload_directory() As String
        Get
            Return _upload_directory
        End Get
        Set(ByVal value As String)
            _upload_directory = value
        End Set
    End Property
    ''' <summary>
    ''' Starts at root_dir and is replaced in Page_Load only when the "dir" query value maps inside
    ''' the root.
    ''' </summary>
    Private _upload_directory As String = root_dir

    Public Property dir_files() As String()
        Get
            Return _dir_files
        End Get
        Set(ByVal value As String())
            _dir_files = value
        End Set
    End Property
    ''' <summary>
    ''' Physical file paths of the current directory. The field is not persisted, so it is Nothing
    ''' on every postback until BindPage reads the disk again.
    ''' </summary>
    Private _dir_files() As String

#End Region

#Region " Page Events "

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The trailing slash is added first so later concatenation with file names yields valid
        ' paths. Any mapping error, such as a path outside the application, also falls back to
        ' root_dir.
        Try

            If Not String.IsNullOrEmpty(Request.QueryString("dir")) Then _
            upload_directory = Request.QueryString("dir")

            If Not upload_directory.EndsWith("/") Then upload_directory &= "/"
            Dim fmPath As String = Server.MapPath("~" & upload_directory)
            If Not IsInsideRoot(fmPath) Then upload_directory = root_dir

        Catch ex As Exception
            upload_directory = root_dir
        End Try

        If Not Page.IsPostBack Then

            ' Fills the dropdown with the whole tree under the root, shown as virtual paths.
            ' Changing the selection reloads the page with ?dir=value, so navigating is a GET, not
            ' a postback.
            Dim f As String() = GetFullDirectoryTree(Me.Server.MapPath("~" & root_dir))

            Dim dir As String = String.Empty
            For Each dir In f
                ddl_directory.Items.Add(New ListItem(RewriteServerPathAsVirtualPath(dir, True)))
            Next

            ' Relies on upload_directory matching one of the rewritten tree paths exactly,
            ' trailing slash included.
            ddl_directory.SelectedValue = upload_directory
            ddl_directory.Attributes.Add("onchange", _
                                         "window.location='FileManager.aspx?dir=' + this[this.selectedIndex].value")
            lit_current_dir.Text = String.Format("<span class=""current directory"">{0}</span>", upload_directory)

            dir_files = Directory.GetFiles(Server.MapPath("~" & ddl_directory.SelectedValue))
            BindPage()

        End If
    End Sub

    ''' <summary>
    ''' Both canonical paths get a trailing separator, so the root itself counts as inside. A
    ''' sibling such as "uploads2\" does not start with "uploads\". The comparison ignores case.
    ''' </summary>
    Private Function IsInsideRoot(ByVal physical_path As String) As Boolean
        Dim root_path As String = Path.GetFullPath(Server.MapPath("~" & root_dir))
        If Not root_path.EndsWith(Path.DirectorySeparatorChar) Then root_path &= Path.DirectorySeparatorChar
        Dim full_path As String = Path.GetFullPath(physical_path)
        If Not full_path.EndsWith(Path.DirectorySeparatorChar) Then full_path &= Path.DirectorySeparatorChar
        Return full_path.StartsWith(root_path, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Invalid file name characters include directory separators, so an accepted name cannot point
    ''' into another directory.
    ''' </summary>
    Private Function IsPlainFileName(ByVal file_name As String) As Boolean
        Return Not String.IsNullOrEmpty(file_name) AndAlso _
            file_name.IndexOfAny(Path.GetInvalidFileNameChars()) < 0 AndAlso _
            file_name <> "." AndAlso file_name <> ".."
    End Function

    ''' <summary>
    ''' Uses the same suffix test as the upload handler, against the configured types.
    ''' </summary>
    Private Function IsAllowedFileType(ByVal file_name As String) As Boolean
        For Each file_type As String In allowed_file_types()
            If file_name.ToLower().EndsWith(file_type.ToLower) Then Return True
        Next
        Return False
    End Function

    Private Sub BindPage()
        If dir_files Is Nothing Then dir_files = Directory.GetFiles(Server.MapPath("~" & upload_directory))
        rpt_files.DataSource = dir_files
        rpt_files.DataBind()

        ' The file count converts to Boolean, with nonzero meaning True. The directory delete
        ' control is therefore hidden when the directory holds files or is the root.
        If dir_files.Count() Or (upload_directory = root_dir) Then dwiz_dir.Visible = False
    End Sub


    Private Sub rpt_files_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt_files.ItemDataBound
        ' DataItem is one physical path string from dir_files.
        Dim file_path As String = e.Item.DataItem

        If Not String.IsNullOrEmpty(file_path) Then
            Dim file_info As New FileInfo(file_path)

            If Not file_info Is Nothing Then
                Dim lht As LabelHiddenTextbox = e.Item.FindControl("lht_filename")
                lht.label = file_info.Name
                lht.Text = file_info.Name
                lht.CommandArgument = file_info.Name

                ' Thumbnails use this fixed list, independent of the configured upload types. The
                ' lower-cased extension includes its dot.
                Dim allowed As New ArrayList
                allowed.Add(".jpg")
                allowed.Add(".png")
                allowed.Add(".gif")

                Dim hyp As HyperLink = e.Item.FindControl("hyp")
                Dim img As New Image

                If allowed.Contains(file_info.Extension.ToLower()) Then

                    ' The URL is the current virtual directory plus the file name, so it depends
                    ' on upload_directory ending in "/".
                    img.ImageUrl = String.Format("~{0}{1}", upload_directory, file_info.Name)
                    img.AlternateText = file_info.Name
                    img.Width = New Unit(50)
                    hyp.Controls.Add(img)
                    hyp.Target = "_blank"
                    hyp.NavigateUrl = img.ImageUrl

                Else

                    hyp.Visible = False

                End If

                Dim dwiz As CommitWizard = e.Item.FindControl("dwiz")
                ' Carries the full physical path, which dwiz_Click passes directly to File.Delete.
                dwiz.CommandArgument = file_path

            End If
        End If
    End Sub

    Protected Sub lb_add_dir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lb_add_dir.Click
        If Page.IsValid Then

            ' The typed name is encoded and its hyphens removed before it is appended to the
            ' mapped current directory.
            Dim fpath As String = UrlRewriteVirtualPathEncoder(txt_dir_name.Text).Replace("-", String.Empty)
            Dim fmPath As String = Server.MapPath("~" & upload_directory) & fpath

            Try

                Directory.CreateDirectory(fmPath)

                If Not fmPath.EndsWith("/") Then fmPath &= "/"
                ' Redirecting ends the response with a ThreadAbortException, which is raised again
                ' after the Catch. RefreshPage is reached only when creation fails in another way.
                Response.Redirect(String.Format("FileManager.aspx?dir={0}{1}", upload_directory, fpath))

            Catch ex As Exception

            End Try

            RefreshPage()
        End If
    End Sub

    Protected Sub lb_upload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lb_upload.Click
        ' Saves only when the name ends with a configured type. Otherwise the page just refreshes.
        If Page.IsValid And up_file.HasFile Then
            Dim allowed As Boolean = False
            Dim file_type As String = String.Empty
            For Each file_type In allowed_file_types()
                If up_file.FileName.ToLower().EndsWith(file_type.ToLower) Then
                    allowed = True
                    Exit For
                End If
            Next

            If allowed Then up_file.SaveAs(Server.MapPath(upload_directory & up_file.FileName))
            RefreshPage()
        End If
    End Sub

    Protected Sub dwiz_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim dwiz As CommitWizard = sender
        Dim file_path As String = dwiz.CommandArgument
        File.Delete(file_path)

        ' dir_files is empty on this postback, so BindPage reads the directory after the deletion.
        BindPage()

    End Sub

    Protected Sub dwiz_dir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dwiz_dir.Click
        If Page.IsValid Then
            Dim fm_path As String = Server.MapPath("~" & upload_directory)
            ' Deletes the current directory only when it has no subdirectories and no files.
            ' Either way the page returns to the root listing.
            If Directory.GetDirectories(fm_path).Count() = 0 And Directory.GetFiles(fm_path).Count = 0 Then
                Directory.Delete(fm_path)
            End If
            Response.Redirect("FileManager.aspx")
        End If
    End Sub

    Protected Sub lht_Click(ByVal sender As Object, ByVal e As EventArgs)

        If Page.IsValid Then

            Dim lht As LabelHiddenTextbox = sender
            Dim file_info As FileInfo = Nothing

            Try
                ' The old file is taken from the dropdown's selected directory plus the original
                ' name stored at bind time. The move target uses upload_directory instead.
                file_info = New FileInfo(Server.MapPath("~" & ddl_directory.SelectedValue) & lht.CommandArgument)
            Catch ex As Exception
                file_info = Nothing
            End Try

            Dim new_name As String = lht.Text
            ' A plain new name passes if it has a configured type or keeps the original extension,
            ' ignoring case. Example: "a.txt" renamed to "b.TXT" passes on the extension match
            ' even when .txt is not configured.
            If file_info.Exists AndAlso IsPlainFileName(new_name) AndAlso _
                (IsAllowedFileType(new_name) OrElse _
                 String.Equals(Path.GetExtension(new_name), file_info.Extension, StringComparison.OrdinalIgnoreCase)) Then
                File.Move(file_info.FullName, Server.MapPath("~" & upload_directory & new_name))
            End If

        End If

        ' Runs whether or not validation passed, reloading the listing from disk.
        BindPage()

    End Sub

#End Region

End Class

End Namespace
