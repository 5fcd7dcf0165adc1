<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Zugehoerigkeit" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>
<%@ Register TagPrefix="uc" TagName="Header1" Src="~/Header1.ascx" %>
<%@ Register TagPrefix="uc" TagName="Menu1" Src="~/Menu1.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Zugehörigkeit</title></head>
<body>
<form id="form1" runat="server">
  <telerik:RadScriptManager ID="ScriptManager1" runat="server" />
  <uc:Header1 ID="Header1" runat="server" />
  <uc:Menu1 ID="Menu1" runat="server" />
  <telerik:RadGrid ID="RadGrid1" runat="server" DataSourceID="SqlDataSource1" AllowPaging="true" PageSize="20" AllowSorting="true" />
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
    SelectCommand="SELECT Projectname, ModuleID, Entrykey, Keytype, Tries, MaxTries, IsLocked FROM tblWASActivation ORDER BY Projectname, Entrykey" />
  <uc:Footer ID="Footer1" runat="server" />
</form>
</body>
</html>
