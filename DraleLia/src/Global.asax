<%@ Application Language="C#" Inherits="DraleLia.GlobalClass" %>
