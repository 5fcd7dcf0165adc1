' Code-behind for a page that has no server-side logic; its Page_Load is empty.
Imports FastReport.Export.RichText
Namespace DraleLia
Public Class Zugehoerigkeit
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
End Namespace
