Option Strict On
Option Explicit On

Namespace DraleLia
Partial Public Class ReportDesigner

    '''<summary>
    '''Head1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern Deklaration von der 'Designer.vb'-Datei in die 'Code-Behind'-Datei verschieben.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''form1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern Deklaration von der 'Designer.vb'-Datei in die 'Code-Behind'-Datei verschieben.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ScriptManager1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern Deklaration von der 'Designer.vb'-Datei in die 'Code-Behind'-Datei verschieben.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.Telerik.Web.UI.RadScriptManager

    '''<summary>
    '''RadAjaxManager1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern Deklaration von der 'Designer.vb'-Datei in die 'Code-Behind'-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager

    '''<summary>
    '''Panel1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern Deklaration von der 'Designer.vb'-Datei in die 'Code-Behind'-Datei verschieben.
    '''</remarks>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''RadListBox1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern Deklaration von der 'Designer.vb'-Datei in die 'Code-Behind'-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadListBox1 As Global.Telerik.Web.UI.RadListBox

    '''<summary>
    '''RadListBox2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern Deklaration von der 'Designer.vb'-Datei in die 'Code-Behind'-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadListBox2 As Global.Telerik.Web.UI.RadListBox

    '''<summary>
    '''WebReport1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern Deklaration von der 'Designer.vb'-Datei in die 'Code-Behind'-Datei verschieben.
    '''</remarks>
    Protected WithEvents WebReport1 As Global.FastReport.Web.WebReport

    '''<summary>
    '''SqlDataSource1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern Deklaration von der 'Designer.vb'-Datei in die 'Code-Behind'-Datei verschieben.
    '''</remarks>
    Protected WithEvents SqlDataSource1 As Global.System.Web.UI.WebControls.SqlDataSource

    '''<summary>
    '''SqlDataSource2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern Deklaration von der 'Designer.vb'-Datei in die 'Code-Behind'-Datei verschieben.
    '''</remarks>
    Protected WithEvents SqlDataSource2 As Global.System.Web.UI.WebControls.SqlDataSource

    '''<summary>
    '''SqlDataSource3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern Deklaration von der 'Designer.vb'-Datei in die 'Code-Behind'-Datei verschieben.
    '''</remarks>
    Protected WithEvents SqlDataSource3 As Global.System.Web.UI.WebControls.SqlDataSource
End Class
End Namespace
