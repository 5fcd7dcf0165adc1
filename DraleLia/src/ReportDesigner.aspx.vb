' Hosts a FastReport WebReport designer for one row of the web_report table, picked by the
' Reportnr query value. OnInit sizes the control from the clientWidth and clientHeight query
' values. On the first request, Page_Load loads the row and passes its query, query type, report
' file and document number to show_report, which fills a DataSet and registers it with the report.
' Picking a report in RadListBox2 stores both list selections in Session and redirects back here
' with Reportnr, and Page_Load then restores those selections. Saving from the designer writes
' back to the file named in the same row.
#Region "imports"
Imports FastReport
Imports System.Data
Imports System.Data.OleDb
Imports Telerik.Web.UI
Imports FastReport.Web
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Math
Imports System.Drawing.Color

#End Region

Namespace DraleLia
Public Class ReportDesigner
    Inherits System.Web.UI.Page

#Region "private und public properties "

    Private _clientWidth As Integer = 0
    Private _clientHeight As Integer = 0

    ''' <summary>
    ''' Stays True when either size value is missing from the query string; the sizing in Page_Load
    ''' is then skipped.
    ''' </summary>
    Private _isFirstTime As Boolean = False

    Public Property ClientWidth() As Integer
        Get
            Return Me._clientWidth
        End Get
        Set(ByVal value As Integer)
            Me._clientWidth = value
        End Set
    End Property


    Public Property ClientHeight() As Integer
        Get
            Return Me._clientHeight
        End Get
        Set(ByVal value As Integer)
            Me._clientHeight = value
        End Set
    End Property

    Public Property IsFirstTime() As Boolean
        Get
            Return Me._isFirstTime
        End Get
        Set(ByVal value As Boolean)
            Me._isFirstTime = value
        End Set
    End Property
#End Region

    Protected Overloads Overrides Sub OnInit(ByVal e As EventArgs)
        MyBase.OnInit(e)
        ' Both size values must be present; if either is absent, the control keeps its markup
        ' size.
        If String.IsNullOrEmpty(Request.QueryString("clientHeight")) Or String.IsNullOrEmpty(Request.QueryString("clientWidth")) Then
            Me._isFirstTime = True
            Return
        End If
        Dim height As String = Request.QueryString("clientHeight").ToString()
        ' A property passed ByRef to TryParse gets the parsed value copied back. A non-numeric
        ' value sets it to 0.
        Integer.TryParse(height, Me.ClientHeight)
        Dim width As String = Request.QueryString("clientWidth").ToString()
        Integer.TryParse(width, Me.ClientWidth)
        Me._isFirstTime = False
        ' Example: clientWidth=1600 gives a width of 1000. On the first load, Page_Load later
        ' resets the height to ClientHeight - 200 instead of - 400.
        Me.WebReport1.Width = Me.ClientWidth - 600
        Me.WebReport1.Height = Me.ClientHeight - 400
    End Sub
    Private Sub Webreport_InitComplete(sender As Object, e As EventArgs) Handles Me.InitComplete


    End Sub
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            Try
                ' Without a Reportnr value the designer is hidden; the list selections are restored
                ' either way.
                If Request.QueryString("Reportnr") <> "" Then
                    Dim h As New clsDatahandling
                    Dim d As New DataSet
                    Dim reportId As Integer
                    ' QueryString lookups ignore case, so "ReportNr" reads the same value as
                    ' "Reportnr".
                    Integer.TryParse(Request.QueryString("ReportNr"), reportId)
                    d = h.Get_Tabledata("Select * from web_report where id=" & reportId.ToString(), False, True)
                    ' If the id matches no row, Rows(0) throws and the empty Catch runs. That also
                    ' skips the list-selection restore below.
                    Show_Report(d.Tables(0).Rows(0).Item("SQL"), d.Tables(0).Rows(0).Item("SQLType"), d.Tables(0).Rows(0).Item("Reportdatei"), d.Tables(0).Rows(0).Item("Dokumentnr").ToString)
                    Show_Report(d.Tables(0).Rows(0).Item("SQL"), d.Tables(0).Rows(0).Item("SQLType"), d.Tables(0).Rows(0).Item("Reportdatei"), d.Tables(0).Rows(0).Item("Dokumentnr").ToString)
                    Me.WebReport1.Visible = True
                    Me.WebReport1.Zoom = 1
                Else
                    Me.WebReport1.Visible = False
                End If
                ' Restores the selections that RadListBox2_SelectedIndexChanged stored before
                ' redirecting here.
                Me.RadListBox1.SelectedValue = Session("RadList1Value")
                Me.RadListBox2.SelectedValue = Session("RadList2Value")
            Catch
                ' Do Nothing
            End Try

            If Not Me._isFirstTime Then
                Me.WebReport1.Width = Me.ClientWidth - 600
                Me.WebReport1.Height = Me.ClientHeight - 200
                Me.WebReport1.PreviewMode = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes an inline script into the response that opens default.aspx in a new window.
    ''' </summary>
    Public Sub Open_Report(ByVal reportnr As Integer)
        Dim Url As String = ResolveUrl("~/default.aspx")
        Response.Write("<SCRIPT LANGUAGE='JavaScript'>window.open('" & Url & "', '_blank');</SCRIPT>")
    End Sub
    Public Sub show_report(ByVal sql As String, ByVal sqltype As String, ByVal filename As String, ByVal dokumentnr As String)
        Try
            ' The %DOKNR% token is replaced unless the number is empty or "-1". Example: "42"
            ' turns "where nr=%DOKNR%" into "where nr=42".
            If dokumentnr <> "" Then
                If dokumentnr <> "-1" Then
                    sql = sql.Replace("%DOKNR%", dokumentnr)
                End If

            End If

            Dim DataSet As New DataSet

            Dim nH As New clsDatahandling
            ' The type picks the flag pair for Get_Tabledata: "SP" uses (True, False), "SQL" uses
            ' (False, True), and anything else uses (False, False).
            If sqltype = "SP" Then
                DataSet = nH.Get_Tabledata(sql, True, False)

            Else
                If sqltype = "SQL" Then
                    DataSet = nH.Get_Tabledata(sql, False, True)
                Else
                    DataSet = nH.Get_Tabledata(sql, False, False)
                End If
            End If
            WebReport1.DesignReport = True
            WebReport1.DesignScriptCode = True
            WebReport1.Prepare()



            ' The report file is resolved under ~/Reporting/, the same folder that
            ' WebReport1_SaveDesignedReport writes to.
            WebReport1.ReportFile = "~/Reporting/" & filename
            WebReport1.DataBind()


            ' Registering the DataSet makes its tables available as data sources inside the
            ' designer.
            WebReport1.Report.RegisterData(DataSet)
            WebReport1.DesignReport = True
        Catch ex As Exception
            ' Any failure is shown as a browser alert. The message is JavaScript-encoded and
            ' quoted so that it cannot break the script.
            ClientScript.RegisterStartupScript(Me.GetType(), "error", "alert(" & HttpUtility.JavaScriptStringEncode(ex.Message, True) & ");", True)
        End Try
    End Sub
    Private Sub WebReport1_StartReport(ByVal sender As Object, ByVal e As EventArgs) Handles WebReport1.StartReport
        Dim d As New clsDatahandling
        ' Options 2 and 3 from clsDatahandling, plus a fixed logo path, are given to the report as
        ' the parameters Parcours, Spruch and URL.
        WebReport1.Report.SetParameterValue("Parcours", d.Get_Option(2))
        WebReport1.Report.SetParameterValue("Spruch", d.Get_Option(3))
        WebReport1.Report.SetParameterValue("URL", "..\bilder\reportlogo.jpg")

    End Sub

    Private Sub RadListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadListBox1.SelectedIndexChanged
        ' Rebinding reloads the second list's items after the first list's selection changes.
        Me.RadListBox2.DataBind()

    End Sub

    Protected Sub RadListBox2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadListBox2.SelectedIndexChanged
        ' The selections are saved before any redirect so that Page_Load can restore them on the
        ' new request.
        Session("RadList1Value") = Me.RadListBox1.SelectedValue
        Session("RadList2Value") = Me.RadListBox2.SelectedValue
        Dim h As New clsDatahandling
        Dim d As New DataSet
        Dim reportId As Integer
        Integer.TryParse(Me.RadListBox2.SelectedValue, reportId)
        d = h.Get_Tabledata("Select * from web_report where id=" & reportId.ToString(), False, True)
        ' Rows whose Folder value is True only change the selection. Other rows reload this page
        ' with their id as Reportnr.
        If d.Tables(0).Rows(0).Item("Folder") = False Then
            Session("Reportnr") = Me.RadListBox2.SelectedValue
            Response.Redirect("~/Administration/ReportDesigner.aspx?Reportnr=" & Me.RadListBox2.SelectedValue.ToString)
        End If
    End Sub

    Protected Sub WebReport1_SaveDesignedReport(sender As Object, e As SaveDesignedReportEventArgs) Handles WebReport1.SaveDesignedReport
        Dim filename As String
        ' Without Reportnr there is no target file, so the control is hidden and nothing is
        ' written.
        If Request.QueryString("Reportnr") <> "" Then

            Dim h As New clsDatahandling
            Dim d As New DataSet
            Dim reportId As Integer
            Integer.TryParse(Request.QueryString("ReportNr"), reportId)
            d = h.Get_Tabledata("Select * from web_report where id=" & reportId.ToString(), False, True)
            filename = "~/Reporting/" + d.Tables(0).Rows(0).Item("Reportdatei")
        Else
            Me.WebReport1.Visible = False
            Return
        End If


        ' MapPath turns the ~/Reporting/ path into a physical file, which is overwritten with the
        ' designed report.
        WebReport1.Report.Save(Server.MapPath(filename))

    End Sub



End Class
End Namespace
