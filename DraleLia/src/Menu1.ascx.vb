Namespace DraleLia
''' <summary>User control of the admin pages (markup in Menu1.ascx).</summary>
Public Class Menu1
    Inherits System.Web.UI.UserControl
End Class
End Namespace
