<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.DiverseAbfragen" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>
<%@ Register TagPrefix="uc" TagName="Header1" Src="~/Header1.ascx" %>
<%@ Register TagPrefix="uc" TagName="Menu1" Src="~/Menu1.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Diverse Abfragen</title></head>
<body>
<form id="form1" runat="server">
  <telerik:RadScriptManager ID="ScriptManager1" runat="server" />
  <uc:Header1 ID="Header1" runat="server" />
  <uc:Menu1 ID="Menu1" runat="server" />
  <p>Abfrage:
    <telerik:RadComboBox ID="RadComboBox1" runat="server" DataSourceID="SqlDataSource1" DataTextField="Bezeichnung"
      DataValueField="Abfrage" AutoPostBack="true" OnSelectedIndexChanged="RadComboBox1_SelectedIndexChanged" />
    <telerik:RadTextBox ID="RadTextBox1" runat="server" ReadOnly="true" />
  </p>
  <telerik:RadGrid ID="RadGrid1" runat="server" AllowPaging="true" AllowSorting="true" PageSize="10" AutoGenerateColumns="false" />
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
    SelectCommand="SELECT Bezeichnung, Abfrage FROM web_abfragen ORDER BY id" />
  <asp:SqlDataSource ID="SqlDataSource2" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
    SelectCommand="SELECT id, Bezeichnung FROM web_abfragen ORDER BY id" />
  <uc:Footer ID="Footer1" runat="server" />
</form>
</body>
</html>
