<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="default.aspx.vb" Inherits="passwords_discovery_default" %>
<%@ Register TagPrefix="telerik" Namespace="Telerik.Web.UI" Assembly="Telerik.Web.UI" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Discovery Jobs</title>
  <asp:Literal ID="litHead" runat="server" />
  <telerik:RadCodeBlock ID="RadCodeBlock1" runat="server">
    <script type="text/javascript">function displayPopupMessage(message) { alert(message); }</script>
  </telerik:RadCodeBlock>
</head>
<body>
<form id="form1" runat="server">
  <telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
  <asp:Timer ID="Timer1" runat="server" Interval="60000" />
  <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
  <telerik:RadAjaxPanel ID="MainPanel" runat="server">
    <asp:Image ID="Image2" runat="server" ImageUrl="~/blank.gif" />
    <telerik:RadGrid ID="RadGrid1" runat="server" AutoGenerateColumns="false" AllowPaging="true">
      <Columns>
        <asp:TemplateField HeaderText="Job Name"><ItemTemplate>
          <asp:LinkButton ID="EditLink" runat="server" CommandName="EditDiscoveryJob" Text='<%# Eval("JobName") %>' />
        </ItemTemplate></asp:TemplateField>
        <asp:BoundField DataField="JobType" HeaderText="Job Type" />
        <asp:BoundField DataField="Status" HeaderText="Status" />
        <asp:BoundField DataField="Schedule" HeaderText="Schedule" />
        <asp:BoundField DataField="SiteID" HeaderText="Site" />
        <asp:TemplateField HeaderText="Actions"><ItemTemplate>
          <telerik:RadMenu ID="RadMenu1" runat="server" OnItemClick="RadMenu1_ItemClick"><Items>
            <asp:MenuItem Text="Run Discovery Job Now" />
            <asp:MenuItem Text="Toggle Status - Enabled or Disabled" />
            <asp:MenuItem Text="View Permissions" />
            <asp:MenuItem Text="View Discovery Job History" />
            <asp:MenuItem Text="Delete" />
          </Items></telerik:RadMenu>
        </ItemTemplate></asp:TemplateField>
      </Columns>
    </telerik:RadGrid>
    <div id="GridActions" runat="server">
      <telerik:RadComboBox ID="DiscoveryJobsComboBox" runat="server" AutoPostBack="true">
        <asp:ListItem Value="" Text="Add Discovery Job..." />
        <asp:ListItem Value="Hosts" Text="Hosts" />
        <asp:ListItem Value="WindowsDependency" Text="Windows Dependencies" />
        <asp:ListItem Value="AD" Text="Active Directory Accounts" />
        <asp:ListItem Value="Windows" Text="Windows Accounts" />
        <asp:ListItem Value="Linux" Text="Linux Accounts" />
      </telerik:RadComboBox>
      <telerik:RadComboBox ID="GridActionsComboBox" runat="server" AutoPostBack="true">
        <asp:ListItem Text="Grid Layout Actions..." />
        <asp:ListItem Value="Save" Text="Save Current Layout" />
        <asp:ListItem Value="10" Text="10 Rows per Page" />
        <asp:ListItem Value="25" Text="25 Rows per Page" />
        <asp:ListItem Value="0" Text="All Rows" />
      </telerik:RadComboBox>
    </div>
  </telerik:RadAjaxPanel>
</form>
</body>
</html>
