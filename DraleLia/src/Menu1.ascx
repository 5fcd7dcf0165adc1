<%@ Control Language="C#" AutoEventWireup="false" Inherits="DraleLia.Menu1" %>
<div class="menu">
  <a href="<%= ResolveUrl("~/DiverseAbfragen.aspx") %>">Diverse Abfragen</a> |
  <a href="<%= ResolveUrl("~/Text_Neuanmeldung.aspx") %>">Text Neuanmeldung</a> |
  <a href="<%= ResolveUrl("~/Administration/ReportDesigner.aspx") %>">Report Designer</a> |
  <a href="<%= ResolveUrl("~/Zugehoerigkeit.aspx") %>">Zugehörigkeit</a> |
  <a href="<%= ResolveUrl("~/Assistent.aspx") %>">Assistent</a>
</div>
