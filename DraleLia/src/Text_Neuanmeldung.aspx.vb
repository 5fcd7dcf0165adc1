' Edits a rich-text document chosen by RadioButtonList1. Saving writes the editor's RTF to a temp
' file named after the selection, then passes that path and the plain text to Save_Richtext.
' Button1 asks Get_Richtext for the same temp path and loads that file into the editor.
Imports FastReport.Export.RichText
Imports System.Drawing.Printing


Namespace DraleLia
Public Class Text_Neuanmeldung
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


    End Sub

    Private Sub Editor1_SaveButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Editor1.SaveButtonClick
        ' Example: selection "3" gives ~/temp/UploadFile3.rtf.
        Dim defSaveLocation As String = "UploadFile" + Me.RadioButtonList1.SelectedValue.ToString + ".rtf"
        Dim temppath As String = Server.MapPath("~/temp/")
        defSaveLocation = temppath + defSaveLocation

        Dim h As New clsDatahandling
        Editor1.SaveRTF(defSaveLocation)
        h.Save_Richtext(Me.RadioButtonList1.SelectedValue, defSaveLocation, Editor1.Text)


    End Sub

    Protected Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim h As New clsDatahandling

        h.Get_Option(7)
        Dim defSaveLocation As String = "UploadFile" + Me.RadioButtonList1.SelectedValue.ToString + ".rtf"
        Dim temppath As String = Server.MapPath("~/temp/")
        defSaveLocation = temppath + defSaveLocation


        h.Get_Richtext(Me.RadioButtonList1.SelectedValue.ToString, defSaveLocation)
        Try
            ' A failed load is swallowed, so the editor keeps its current content.
            Editor1.LoadRTF(defSaveLocation)
        Catch
        End Try


    End Sub
End Class
End Namespace
