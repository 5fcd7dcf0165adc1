Namespace DraleLia
''' <summary>User control of the admin pages (markup in Footer.ascx).</summary>
Public Class Footer
    Inherits System.Web.UI.UserControl
End Class
End Namespace
