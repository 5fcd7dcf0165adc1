' Web Forms page whose Load handler, run on each request, does no work.
Namespace DraleLia
Public Class Assistent
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
End Namespace
