<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Assistent" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>
<%@ Register TagPrefix="uc" TagName="Header1" Src="~/Header1.ascx" %>
<%@ Register TagPrefix="uc" TagName="Menu1" Src="~/Menu1.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Assistent</title></head>
<body>
<form id="form1" runat="server">
  <telerik:RadScriptManager ID="ScriptManager1" runat="server" />
  <uc:Header1 ID="Header1" runat="server" />
  <uc:Menu1 ID="Menu1" runat="server" />
  <asp:Label ID="Label1" runat="server" Text="Assistent" />
  <p><telerik:RadTextBox ID="RadTextBox1" runat="server" /> <asp:Button ID="Button1" runat="server" Text="Weiter" /></p>
  <p><telerik:RadComboBox ID="RadComboBox1" runat="server">
       <asp:ListItem Value="1">Neuanmeldung</asp:ListItem>
       <asp:ListItem Value="2">Verlängerung</asp:ListItem>
     </telerik:RadComboBox> <asp:Button ID="Button2" runat="server" Text="Weiter" /></p>
  <p><telerik:RadComboBox ID="RadComboBox2" runat="server">
       <asp:ListItem Value="1">Standard</asp:ListItem>
       <asp:ListItem Value="2">Demo</asp:ListItem>
     </telerik:RadComboBox> <asp:Button ID="Button3" runat="server" Text="Fertig" /></p>
  <uc:Footer ID="Footer1" runat="server" />
</form>
</body>
</html>
