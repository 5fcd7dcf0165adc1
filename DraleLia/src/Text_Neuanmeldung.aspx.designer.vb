Option Strict On
Option Explicit On


Namespace DraleLia
Partial Public Class Text_Neuanmeldung
    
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
    '''Header1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern Deklaration von der 'Designer.vb'-Datei in die 'Code-Behind'-Datei verschieben.
    '''</remarks>
    Protected WithEvents Header1 As Global.DraleLia.Header1
    
    '''<summary>
    '''Menu1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern Deklaration von der 'Designer.vb'-Datei in die 'Code-Behind'-Datei verschieben.
    '''</remarks>
    Protected WithEvents Menu1 As Global.DraleLia.Menu1
    
    '''<summary>
    '''RadioButtonList1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern Deklaration von der 'Designer.vb'-Datei in die 'Code-Behind'-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadioButtonList1 As Global.System.Web.UI.WebControls.RadioButtonList
    
    '''<summary>
    '''Button1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern Deklaration von der 'Designer.vb'-Datei in die 'Code-Behind'-Datei verschieben.
    '''</remarks>
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''Editor1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern Deklaration von der 'Designer.vb'-Datei in die 'Code-Behind'-Datei verschieben.
    '''</remarks>
    Protected WithEvents Editor1 As Global.RTE.Editor
    
    '''<summary>
    '''Footer1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern Deklaration von der 'Designer.vb'-Datei in die 'Code-Behind'-Datei verschieben.
    '''</remarks>
    Protected WithEvents Footer1 As Global.DraleLia.Footer
End Class
End Namespace
