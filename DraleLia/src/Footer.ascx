<%@ Control Language="C#" AutoEventWireup="false" Inherits="DraleLia.Footer" %>
<div class="footer">DraleLia Administration</div>
