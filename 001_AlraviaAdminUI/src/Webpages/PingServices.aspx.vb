' Admin page that lists ping services in a repeater and lets the user add, rename and delete them.
' Rows are bound on first load and rebound after each successful change, so the list shows the
' stored data afterwards. Each row's edit and delete controls carry the service id in
' CommandArgument, and the click handlers use it to reload the record before changing it.
Imports Alravia.Core
Imports Alravia.Admin.UI.Controls
Namespace Webpages
Partial Class PingServices
    Inherits Alravia.Core.UI.BaseAdminPage

    ''' <summary>
    ''' Binding only on the first request leaves the posted-back row controls in place for their
    ''' click events.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            BindPage()
        End If
    End Sub
    Private Sub BindPage()
        rpt.DataSource = BLL.PingService.GetPingServices
        rpt.DataBind()

        If rpt.Items.Count = 0 Then
            lbl_message.Text = ""
        End If
    End Sub
    Protected Sub rpt_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt.ItemDataBound
        Dim ping_service As BLL.PingService = e.Item.DataItem
        ' Header and footer items have no DataItem, so this check limits setup to data rows.
        If Not ping_service Is Nothing Then
            Dim lht As LabelHiddenTextbox = e.Item.FindControl("lht")
            lht.label = ping_service.uri
            lht.Text = ping_service.uri
            lht.CommandArgument = ping_service.ping_service_id
            ' Each row gets its own group, for example id 7 gives "updatePingService7", so saving
            ' one row validates only that row's input.
            lht.ValidationGroup = "updatePingService" & ping_service.ping_service_id.ToString

            Dim dwiz As CommitWizard = e.Item.FindControl("dwiz")
            dwiz.CommandArgument = ping_service.ping_service_id

        End If
    End Sub
    Protected Sub lb_add_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lb_add.Click
        If Page.IsValid Then
            BLL.PingService.InsertPingService(txt_name.Text)
            txt_name.Text = String.Empty
            BindPage()
        End If

    End Sub
    Protected Sub lht_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lht As LabelHiddenTextbox = sender
        If Page.IsValid And Not lht Is Nothing Then
            ' The record is fetched again by id; if it no longer exists, nothing is updated and
            ' the list is not rebound.
            Dim ping_service As BLL.PingService = BLL.PingService.GetPingService(lht.CommandArgument)
            If Not ping_service Is Nothing Then
                ping_service.uri = lht.Text
                ping_service.Update()
                BindPage()
            End If
        End If
    End Sub
    Protected Sub dwiz_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dwiz As CommitWizard = sender
        If Not dwiz Is Nothing Then
            Dim ping_service As BLL.PingService = BLL.PingService.GetPingService(dwiz.CommandArgument)
            If Not ping_service Is Nothing Then
                ' The deletion is followed by a rebind so the removed row disappears from the
                ' list.
                ping_service.Delete()
                BindPage()
            End If
        End If
    End Sub
End Class
End Namespace
