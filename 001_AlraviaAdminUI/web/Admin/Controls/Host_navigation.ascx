<%@ Control AutoEventWireup="false" Inherits="Alravia.Admin.UI.UserControls.Host_navigation" %>
<%@ Register Assembly="AlraviaAdminUI" Namespace="Alravia.Admin.UI.Controls" TagPrefix="alc" %>
<div class="hostnavigation">
    <p class="website">
        <asp:HyperLink ID="hyp_dash" runat="server" Text="Dashboard" />
        <strong><asp:Literal ID="lit_rootname" runat="server" /></strong>
        <asp:HyperLink ID="hyp_preview" runat="server" Text="Preview" Target="_blank" />
        <a id="opener" runat="server" target="_blank">File manager</a>
        <asp:LinkButton ID="lb_setdefault" runat="server" Text="Make this the default website" CausesValidation="false" />
    </p>
    <ul id="switch_list" runat="server" class="switchwebsite">
        <asp:Repeater ID="rpt" runat="server">
            <ItemTemplate>
                <li><asp:LinkButton ID="lb_root" runat="server" OnClick="lb_root_Click" CausesValidation="false" /></li>
            </ItemTemplate>
        </asp:Repeater>
    </ul>
    <ul class="hostmenu">
        <li><asp:HyperLink ID="hyp_websiteinfo" runat="server" Text="Website information" /></li>
        <li><asp:HyperLink ID="hyp_layouts" runat="server" Text="Layouts" /></li>
        <li><asp:HyperLink ID="hyp_masterpages" runat="server" Text="Master pages" /></li>
        <li id="li_masterpageeditor" runat="server"><asp:HyperLink ID="hyp_masterpageeditor" runat="server" Text="Master page editor" /></li>
        <li><asp:HyperLink ID="hyp_themes" runat="server" Text="Themes" /></li>
        <li id="li_stylesheeteditor" runat="server"><asp:HyperLink ID="hyp_stylesheeteditor" runat="server" Text="Style sheet editor" /></li>
        <li><asp:HyperLink ID="hyp_managecontrols" runat="server" Text="User controls" /></li>
        <li><asp:HyperLink ID="hyp_usercontroleditor" runat="server" Text="User control editor" /></li>
        <li><asp:HyperLink ID="hyp_embeddedcontrols" runat="server" Text="Embedded controls" /></li>
        <li><asp:HyperLink ID="hyp_tagsgroups" runat="server" Text="Tags and groups" /></li>
        <li><asp:HyperLink ID="hyp_pingservices" runat="server" Text="Ping services" /></li>
    </ul>
    <asp:UpdatePanel ID="up" runat="server">
        <ContentTemplate>
            <alc:CommitWizard ID="addwiz" runat="server" start_text="Add a new website" commit_text="Add website" message="A new website will be added." Causesvalidation="false" />
        </ContentTemplate>
    </asp:UpdatePanel>
</div>
