<%@ Control Language="C#" AutoEventWireup="false" Inherits="DraleLia.Header1" %>
<div class="header"><h1>Administration</h1></div>
