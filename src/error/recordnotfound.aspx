<%@ Page Language="C#" AutoEventWireup="false" Inherits="error_recordnotfound" %>
<html>
<body>
    <h3>The record was not found.</h3>
    <asp:Literal ID="FunctionCall" runat="server" Mode="Encode" />
</body>
</html>
