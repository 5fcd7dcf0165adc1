Namespace DraleLia
''' <summary>User control of the admin pages (markup in Header1.ascx).</summary>
Public Class Header1
    Inherits System.Web.UI.UserControl
End Class
End Namespace
