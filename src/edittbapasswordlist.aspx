<%@ Page Language="C#" AutoEventWireup="false" Inherits="passwords_Shared_edittbapasswordlist" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>
<%@ Register Assembly="App" Namespace="" TagPrefix="app" %>
<html>
<head id="Head1" runat="server">
  <title>Time Based Access</title>
  <asp:Literal ID="litHead" runat="server" />
  <telerik:RadCodeBlock ID="RadCodeBlock1" runat="server">
    <script>function CloseAndRebind() { if (window.opener) window.opener.location.reload(); window.close(); }</script>
  </telerik:RadCodeBlock>
</head>
<body>
  <form id="form1" runat="server">
    <telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
    <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
    <telerik:RadAjaxPanel ID="MainPanel" runat="server">
      <asp:Image ID="Image1" runat="server" ImageUrl="~/images/blank.gif" />
      <app:HostRadioButtonList ID="TimeBasedRadioList" runat="server" AutoPostBack="true">
        <asp:ListItem Value="Expires_Never">Expires never</asp:ListItem>
        <asp:ListItem Value="Expires_In">Expires in</asp:ListItem>
        <asp:ListItem Value="Expires_At" Selected="True">Expires at</asp:ListItem>
      </app:HostRadioButtonList>
      <asp:TextBox ID="TBA_Expires_In_Days" runat="server" Text="0" Enabled="false" /> days
      <asp:TextBox ID="TBA_Expires_In_Hours" runat="server" Text="0" Enabled="false" /> hours
      <asp:TextBox ID="TBA_Expires_In_Minutes" runat="server" Text="0" Enabled="false" /> minutes<br />
      <asp:Label ID="Label8" runat="server" Text="Date" />
      <telerik:RadDatePicker ID="TBA_Expires_At_Date" runat="server" />
      <asp:Label ID="Label10" runat="server" Text="Time" />
      <telerik:RadTimePicker ID="TBA_Expires_At_Time" runat="server" /><br />
      <telerik:RadCodeBlock ID="RadCodeBlock3" runat="server" />
      <asp:Image ID="Image2" runat="server" ImageUrl="~/images/blank.gif" />
      <asp:LinkButton ID="SaveButton" runat="server" Text="Save" />
      <asp:LinkButton ID="CancelButton" runat="server" Text="Cancel" OnClientClick="window.close(); return false;" />
    </telerik:RadAjaxPanel>
  </form>
</body>
</html>
