<%@ Page AutoEventWireup="false" Inherits="Alravia.Admin.UI.Webpages.TagsGroups" Title="Tags and groups" %>
<%@ Register Assembly="AlraviaAdminUI" Namespace="Alravia.Admin.UI.Controls" TagPrefix="alc" %>
<asp:Content ContentPlaceHolderID="content" runat="server">
    <asp:ScriptManagerProxy ID="ScriptManagerProxy1" runat="server" />
    <h2>Tags and groups</h2>
    <alc:HtmlRetriever ID="Htmlretriever1" runat="server" html_for="tagsgroups" page_group="host" />
    <asp:UpdatePanel ID="up_tags" runat="server">
        <ContentTemplate>
            <fieldset>
                <legend>Tag bundles</legend>
                <asp:Label ID="lbl_txt_bundle" runat="server" AssociatedControlID="txt_bundle" Text="New bundle" />
                <asp:TextBox ID="txt_bundle" runat="server" />
                <asp:RequiredFieldValidator ID="rfv_txt_bundle" runat="server" ControlToValidate="txt_bundle" ValidationGroup="bundle" ErrorMessage="Enter a bundle name" Display="Dynamic" />
                <asp:LinkButton ID="lb_save_bundle" runat="server" Text="Add bundle" ValidationGroup="bundle" />
                <asp:Repeater ID="rpt_bundles" runat="server">
                    <ItemTemplate>
                        <div class="bundle">
                            <h4><asp:Literal ID="lit_name" runat="server" /></h4>
                            <alc:CommitWizard ID="dwiz_bundle" runat="server" start_text="Delete bundle" commit_text="Delete" message="The bundle will be deleted; its tags become unbundled." Causesvalidation="false" OnClick="dwiz_bundle_Click" />
                            <p class="tagcloud">
                                <asp:Repeater ID="rpt_tag" runat="server" OnItemDataBound="rpt_tag_ItemDataBound">
                                    <ItemTemplate><asp:LinkButton ID="lb" runat="server" OnClick="lb_addtomover_Click" CausesValidation="false" /> </ItemTemplate>
                                </asp:Repeater>
                            </p>
                        </div>
                    </ItemTemplate>
                </asp:Repeater>
                <asp:Panel ID="pnl_movers" runat="server" CssClass="movers">
                    <p>Tags picked:
                        <asp:Repeater ID="rpt_movers" runat="server">
                            <ItemTemplate><asp:Literal ID="lit" runat="server" /> </ItemTemplate>
                        </asp:Repeater>
                    </p>
                    <asp:DropDownList ID="ddl_movebundle" runat="server" AutoPostBack="true" />
                    <asp:LinkButton ID="lb_clearmovers" runat="server" Text="Clear" CausesValidation="false" />
                </asp:Panel>
            </fieldset>
        </ContentTemplate>
    </asp:UpdatePanel>
    <asp:UpdatePanel ID="up_groups" runat="server">
        <ContentTemplate>
            <fieldset>
                <legend>Groups</legend>
                <asp:Label ID="lbl_txt_group_name" runat="server" AssociatedControlID="txt_group_name" Text="Group name" />
                <asp:TextBox ID="txt_group_name" runat="server" />
                <asp:RequiredFieldValidator ID="rfv_txt_group_name" runat="server" ControlToValidate="txt_group_name" ValidationGroup="group" ErrorMessage="Enter a group name" Display="Dynamic" />
                <asp:Label ID="lbl_txt_group_description" runat="server" AssociatedControlID="txt_group_description" Text="Description" />
                <asp:TextBox ID="txt_group_description" runat="server" />
                <asp:LinkButton ID="lb_group_add" runat="server" Text="Add group" ValidationGroup="group" />
                <ul class="groups">
                    <asp:Repeater ID="rpt_groups" runat="server">
                        <ItemTemplate>
                            <li>
                                <asp:Label ID="lbl_txt_group_name" runat="server" />
                                <asp:TextBox ID="txt_group_name" runat="server" />
                                <asp:RequiredFieldValidator ID="rfv_txt_group_name" runat="server" ControlToValidate="txt_group_name" ErrorMessage="Enter a group name" Display="Dynamic" />
                                <asp:Label ID="lbl_txt_group_description" runat="server" />
                                <asp:TextBox ID="txt_group_description" runat="server" />
                                <asp:LinkButton ID="lb_save" runat="server" Text="Save" OnClick="lb_group_Click" />
                                <asp:HyperLink ID="hyp_cancel" runat="server" Text="Cancel" />
                                <alc:CommitWizard ID="dwiz_group" runat="server" start_text="Delete" commit_text="Delete group" message="The group will be deleted." Causesvalidation="false" OnClick="dwiz_group_Click" />
                            </li>
                        </ItemTemplate>
                    </asp:Repeater>
                </ul>
                <asp:Label ID="lbl_nogroups" runat="server" Text="There are no groups yet." />
            </fieldset>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
