<%@ Page AutoEventWireup="false" Inherits="Alravia.Admin.UI.Webpages.FileManager" Title="File manager" %>
<%@ Register Assembly="AlraviaAdminUI" Namespace="Alravia.Admin.UI.Controls" TagPrefix="alc" %>
<asp:Content ContentPlaceHolderID="content" runat="server">
    <h2>File manager <asp:Literal ID="lit_current_dir" runat="server" /></h2>
    <asp:UpdatePanel ID="up_dir" runat="server">
        <ContentTemplate>
            <fieldset>
                <legend>Folders</legend>
                <asp:Label ID="lbl_ddl_directory" runat="server" AssociatedControlID="ddl_directory" Text="Folder" />
                <asp:DropDownList ID="ddl_directory" runat="server" />
                <asp:Label ID="lbl_txt_dir_name" runat="server" AssociatedControlID="txt_dir_name" Text="New sub-folder" />
                <asp:TextBox ID="txt_dir_name" runat="server" />
                <asp:RequiredFieldValidator ID="rfv_txt_dir_name" runat="server" ControlToValidate="txt_dir_name" ValidationGroup="dir" ErrorMessage="Enter a folder name" Display="Dynamic" />
                <asp:LinkButton ID="lb_add_dir" runat="server" Text="Create folder" ValidationGroup="dir" />
                <alc:CommitWizard ID="dwiz_dir" runat="server" start_text="Delete this folder" commit_text="Delete folder" message="The empty folder will be deleted." ValidationGroup="deletedir" />
            </fieldset>
        </ContentTemplate>
    </asp:UpdatePanel>
    <fieldset>
        <legend>Upload</legend>
        <asp:Label ID="lbl_up_file" runat="server" AssociatedControlID="up_file" Text="File" />
        <asp:FileUpload ID="up_file" runat="server" />
        <asp:RequiredFieldValidator ID="rfv_up_file" runat="server" ControlToValidate="up_file" ValidationGroup="upload" ErrorMessage="Choose a file" Display="Dynamic" />
        <asp:LinkButton ID="lb_upload" runat="server" Text="Upload" ValidationGroup="upload" />
    </fieldset>
    <asp:UpdatePanel ID="up" runat="server">
        <ContentTemplate>
            <ul class="files">
                <asp:Repeater ID="rpt_files" runat="server">
                    <ItemTemplate>
                        <li>
                            <asp:HyperLink ID="hyp" runat="server" />
                            <alc:LabelHiddenTextbox ID="lht_filename" runat="server" OnClick="lht_Click" />
                            <alc:CommitWizard ID="dwiz" runat="server" start_text="Delete" commit_text="Delete file" message="The file will be deleted." Causesvalidation="false" OnClick="dwiz_Click" />
                        </li>
                    </ItemTemplate>
                </asp:Repeater>
            </ul>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
