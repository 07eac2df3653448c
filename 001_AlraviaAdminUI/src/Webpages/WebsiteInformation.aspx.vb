' Serves the admin page for the current website root. It edits the root's name and description
' inline, lists the root's domains, adds domains, marks one as primary, deletes non-primary
' domains, toggles primary-domain enforcement and deletes the whole website. Page_Load binds from
' Groove.admin_root only on the first request. Each postback handler saves through Root or Domain
' and then either calls BindPage again or calls Groove.RefreshPage when the change touches more
' than this page shows.
#Region " Imports "

Imports System.Web.UI.WebControls
Imports Alravia.Core.BLL
Imports Alravia.Core.DAL
Imports Alravia.Core.UI

#End Region

Namespace Webpages
Public Class WebsiteInformation
    Inherits Alravia.Core.UI.BaseAdminPage

#Region " Methods "

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' With no admin root the page has nothing to bind, so the request goes to the installer if
        ' its page exists on disk and fails with an exception otherwise.
        If Groove.admin_root Is Nothing Then
            If System.IO.File.Exists(Server.MapPath("~/Install/Installer.aspx")) Then
                Response.Redirect("~/Install/Installer.aspx")
            Else
                Throw New Exception("The '/Install' directory not present and Alravia could not retrieve a default 'Root'")
            End If
        Else
            ' Postbacks skip binding here because every handler calls BindPage or
            ' Groove.RefreshPage itself after saving.
            If Not Page.IsPostBack Then
                BindPage()
            End If
        End If
    End Sub

    Private Sub BindPage()
        Dim currentRoot As Root = Groove.admin_root
        ' VB's Or does not short-circuit, so GetRoots runs every time. The delete fieldset is
        ' hidden for the initial root or when only one root exists.
        If currentRoot.admin_initial_root Or Root.GetRoots.Count = 1 Then
            fs_delete.Visible = False
        Else
            lgd_delete.InnerHtml = String.Format("Delete Website: {0}", Server.HtmlEncode(currentRoot.name))
        End If
        lht_name.Text = currentRoot.name
        lht_name.label = currentRoot.name
        ' The CommandArgument tells lht_Click which field of the root the edited text belongs to.
        lht_name.CommandArgument = "name"
        ' An empty description leaves the label as the control already has it.
        If Not String.IsNullOrEmpty(currentRoot.description) Then
            lht_description.label = currentRoot.description
        End If
        lht_description.Text = currentRoot.description
        lht_description.CommandArgument = "description"

        currentRoot = Nothing

        ' The domains are read again from Groove.admin_root because the local reference was
        ' cleared above.
        rpt.DataSource = Groove.admin_root.domains
        rpt.DataBind()
        chk_enforce_primary_domain.Checked = Groove.admin_root.enforce_primary_domain
    End Sub

    ''' <summary>
    ''' Shared by both inline editors. Update runs whenever validation passes. A name counts as
    ''' dirty only when it differs, so saving "Shop" over "Shop" just rebinds, while any description
    ''' save forces a refresh.
    ''' </summary>
    Protected Sub lht_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lht_description.Click, lht_name.Click
        Dim bIsWebsiteDirty As Boolean = False
        Dim lht As Controls.LabelHiddenTextbox = DirectCast(sender, Controls.LabelHiddenTextbox)
        If Page.IsValid Then
            Dim currentRoot As Root = Groove.admin_root

            If lht.CommandArgument = "name" Then
                If Not currentRoot.name = lht.Text Then
                    bIsWebsiteDirty = True
                End If
                currentRoot.name = lht.Text
            ElseIf lht.CommandArgument = "description" Then
                currentRoot.description = lht.Text
                bIsWebsiteDirty = True
            End If
            currentRoot.Update()
        End If
        If bIsWebsiteDirty Then
            Groove.RefreshPage()
        Else
            BindPage()
        End If
    End Sub

    ''' <summary>
    ''' Roots are fetched after the deletion, so the deleted root cannot become the new initial
    ''' root. If none remain, no initial root is set.
    ''' </summary>
    Protected Sub dwiz_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dwiz.Click
        Root.DeleteRoot(Groove.admin_root.root_id)
        Root.ClearAdminSiteRoot()
        Dim roots As List(Of Root) = Root.GetRoots
        If roots.Count > 0 Then
            Root.SetAdminInitialRoot(roots(0).root_id)
        End If
        Groove.RefreshPage()
    End Sub

    Protected Sub dwiz_Domain_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wiz As Controls.CommitWizard = DirectCast(sender, Controls.CommitWizard)
        ' The id comes from the wizard's CommandArgument set in rpt_ItemDataBound, and CType
        ' throws if it is not numeric.
        Dim domain_id As Integer = CType(wiz.CommandArgument, Integer)
        Domain.DeleteDomain(domain_id)
        BindPage()
    End Sub

    ''' <summary>
    ''' The primary domain gets a "(primary)" suffix and loses its set-primary link and delete
    ''' wizard. Every other row carries its domain id in both controls.
    ''' </summary>
    Protected Sub rpt_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt.ItemDataBound
        Dim dom As Domain = DirectCast(e.Item.DataItem, Domain)
        If dom IsNot Nothing Then
            ' The name is encoded before the span is appended, so the span is the only markup that
            ' reaches the label.
            Dim text As String = Server.HtmlEncode(dom.domain_name)
            If dom.primary_domain Then
                text = text & " <span>(primary)</span>"
            End If
            DirectCast(e.Item.FindControl("lbl_domain_name"), Label).Text = text

            Dim lb As LinkButton = DirectCast(e.Item.FindControl("lb_primary"), LinkButton)
            If dom.primary_domain Then
                lb.Visible = False
            Else
                lb.CommandArgument = CStr(dom.domain_id)
            End If

            Dim wiz As Controls.CommitWizard = DirectCast(e.Item.FindControl("dwiz"), Controls.CommitWizard)
            wiz.CommandArgument = CStr(dom.domain_id)
            If dom.primary_domain Then
                wiz.Visible = False
            End If

        End If
    End Sub

    Protected Sub lb_add_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lb_add.Click
        Dim domain_name As String = txt_domainname.Text
        If domain_name.ToLower.StartsWith("http://") Then
            domain_name = domain_name.Substring("http://".Length)
        End If
        Domain.InsertDomain(Groove.admin_root.root_id, domain_name, False)
        txt_domainname.Text = String.Empty
        ' A count of 1 means this was the root's first domain, which triggers a full refresh
        ' instead of a rebind.
        If Groove.admin_root.domains.Count = 1 Then
            Groove.RefreshPage()
        Else
            BindPage()
        End If
    End Sub

    Protected Sub lb_primary_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dlb As LinkButton = DirectCast(sender, LinkButton)
        Dim domain_id As Integer = CInt(dlb.CommandArgument)
        Dim dom As Domain = Domain.GetDomain(domain_id)
        ' If the id no longer matches a domain, nothing is saved and the list is just rebound.
        If dom IsNot Nothing Then
            dom.primary_domain = True
            dom.Update()
        End If
        BindPage()
    End Sub

    ''' <summary>
    ''' The setting is saved as soon as the checkbox posts back, and the saved message is shown for
    ''' that response.
    ''' </summary>
    Protected Sub chk_enforce_primary_domain_CheckChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_enforce_primary_domain.CheckedChanged
        Dim currentRoot As Root = Groove.admin_root
        currentRoot.enforce_primary_domain = chk_enforce_primary_domain.Checked
        currentRoot.Update()
        saved_message.Visible = True
        BindPage()
    End Sub

#End Region

End Class
End Namespace
