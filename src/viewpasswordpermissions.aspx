<%@ Page Language="C#" AutoEventWireup="false" Inherits="passwords_Shared_viewpasswordpermissions" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Password Permissions</title>
    <asp:Literal ID="litHead" runat="server" />
</head>
<body>
<form id="form1" runat="server">
<telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
<telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
<telerik:RadCodeBlock ID="RadCodeBlock1" runat="server">
<script type="text/javascript">
function refreshGrid() { __doPostBack('<%= RadAjaxManager1.UniqueID %>', 'Rebind'); }
function displayPopupMessage(message) { alert(message); }
</script>
</telerik:RadCodeBlock>
<telerik:RadAjaxPanel ID="MainPanel" runat="server">
<legend id="AD_UI1" runat="server">Active Directory groups are kept in Active Directory.</legend>
<telerik:RadGrid ID="RadGrid1" runat="server">
<MasterTableView DataKeyNames="PasswordACLID,Permissions,SecurityGroupID,ADSecurityGroup,UserID,UserSecurityGroup,AccessExpiresAt,AccessExpiresOnPasswordChange,ResetPasswordAccessExpires,SiteID">
<Columns>
<telerik:GridTemplateColumn UniqueName="Actions" HeaderText="Actions"><ItemTemplate>
<telerik:RadMenu ID="RadMenu1" runat="server" OnItemClick="RadMenu1_ItemClick"><Items>
<telerik:RadMenuItem Text="Change Access to 'View'" />
<telerik:RadMenuItem Text="Change Access to 'Modify'" />
<telerik:RadMenuItem Text="Modify Expiry Time" />
<telerik:RadMenuItem Text="View Local Security Group Membership" Visible="False" />
<telerik:RadMenuItem Text="View Active Directory Security Group Membership" Visible="False" />
<telerik:RadMenuItem Text="Update Access Notes" />
<telerik:RadMenuItem Text="Remove Access" />
</Items></telerik:RadMenu>
</ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridBoundColumn UniqueName="UserSecurityGroup" DataField="UserSecurityGroup" HeaderText="User or Security Group" />
<telerik:GridBoundColumn UniqueName="Permissions" DataField="Permissions" HeaderText="Access (V = View, M = Modify)" />
<telerik:GridTemplateColumn UniqueName="AccessExpiresAt" HeaderText="Expires"><ItemTemplate>
<asp:Image ID="ExpiresAtImage" runat="server" AlternateText="Expires" Visible='<%# Eval("AccessExpiresAt").ToString().Length > 0 %>' />
</ItemTemplate></telerik:GridTemplateColumn>
</Columns>
<NestedViewTemplate>Access Notes: <asp:Label ID="Label1" runat="server" Text='<%# Eval("AccessNotes") %>' /></NestedViewTemplate>
</MasterTableView>
</telerik:RadGrid>
<telerik:RadComboBox ID="GridActionsComboBox" runat="server" AutoPostBack="True"><Items>
<telerik:RadComboBoxItem Text="Grid Layout Actions..." Value="Grid Layout Actions..." />
<telerik:RadComboBoxItem Text="10 rows a page" Value="10" />
<telerik:RadComboBoxItem Text="25 rows a page" Value="25" />
<telerik:RadComboBoxItem Text="All rows" Value="0" />
<telerik:RadComboBoxItem Text="Save Grid Layout" Value="Save" />
</Items></telerik:RadComboBox>
<asp:LinkButton ID="BackButton" runat="server" CssClass="stLink" Text="Back" />
<asp:LinkButton ID="GrantPermissionsButton" runat="server" CssClass="stLink" Text="Grant Permissions" />
</telerik:RadAjaxPanel>
</form>
</body>
</html>
