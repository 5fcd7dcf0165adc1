<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Text_Neuanmeldung" ValidateRequest="false" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>
<%@ Register TagPrefix="uc" TagName="Header1" Src="~/Header1.ascx" %>
<%@ Register TagPrefix="uc" TagName="Menu1" Src="~/Menu1.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<%@ Register Assembly="RTE" Namespace="RTE" TagPrefix="rte" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Text Neuanmeldung</title></head>
<body>
<form id="form1" runat="server">
  <telerik:RadScriptManager ID="ScriptManager1" runat="server" />
  <uc:Header1 ID="Header1" runat="server" />
  <uc:Menu1 ID="Menu1" runat="server" />
  <asp:RadioButtonList ID="RadioButtonList1" runat="server">
    <asp:ListItem Value="1" Selected="True">Neuanmeldung</asp:ListItem>
    <asp:ListItem Value="2">Verlängerung</asp:ListItem>
    <asp:ListItem Value="3">Abmeldung</asp:ListItem>
  </asp:RadioButtonList>
  <asp:Button ID="Button1" runat="server" Text="Laden" />
  <rte:Editor ID="Editor1" runat="server" />
  <uc:Footer ID="Footer1" runat="server" />
</form>
</body>
</html>
