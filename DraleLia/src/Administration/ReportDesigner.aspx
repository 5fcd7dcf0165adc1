<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.ReportDesigner" ValidateRequest="false" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>
<%@ Register Assembly="FastReport" Namespace="FastReport.Web" TagPrefix="fr" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Report Designer</title></head>
<body>
<form id="form1" runat="server">
  <telerik:RadScriptManager ID="ScriptManager1" runat="server" />
  <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
  <asp:Panel ID="Panel1" runat="server">
    <telerik:RadListBox ID="RadListBox1" runat="server" DataSourceID="SqlDataSource1" DataTextField="Bezeichnung" DataValueField="id" AutoPostBack="true" Rows="8" />
    <telerik:RadListBox ID="RadListBox2" runat="server" DataSourceID="SqlDataSource2" DataTextField="Bezeichnung" DataValueField="id" AutoPostBack="true" Rows="8" />
  </asp:Panel>
  <fr:WebReport ID="WebReport1" runat="server" />
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
    SelectCommand="SELECT id, Bezeichnung FROM web_report WHERE Folder = 1 AND Parent IS NULL ORDER BY Bezeichnung" />
  <asp:SqlDataSource ID="SqlDataSource2" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
    SelectCommand="SELECT id, Bezeichnung FROM web_report WHERE Parent = @Parent ORDER BY Folder DESC, Bezeichnung">
    <SelectParameters><asp:ControlParameter Name="Parent" ControlID="RadListBox1" PropertyName="SelectedValue" Type="Int32" DefaultValue="0" /></SelectParameters>
  </asp:SqlDataSource>
  <asp:SqlDataSource ID="SqlDataSource3" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
    SelectCommand="SELECT optionnr, Inhalt FROM optionen ORDER BY optionnr" />
</form>
</body>
</html>
