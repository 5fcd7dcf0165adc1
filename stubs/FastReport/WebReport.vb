' Stand-in for FastReport's web report (not served): shows the report file, its parameters and the
' registered data; in design mode it offers the layout for editing and a save that raises
' SaveDesignedReport.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace FastReport.Web

    Public Class SaveDesignedReportEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub SaveDesignedReportEventHandler(sender As Object, e As SaveDesignedReportEventArgs)

    Public Class WebReport
        Inherits WebControl
        Implements IPostBackEventHandler, IPostBackDataHandler

        Private _report As New Report
        Private _started As Boolean
        Private _posted As Boolean

        Public Event StartReport As EventHandler
        Public Event SaveDesignedReport As SaveDesignedReportEventHandler

        Public Property Zoom As Single = 1
        Public Property PreviewMode As Boolean
        Public Property DesignScriptCode As Boolean

        Public Property DesignReport As Boolean
            Get
                Return If(ViewState("Design"), False)
            End Get
            Set(value As Boolean)
                ViewState("Design") = value
            End Set
        End Property

        Public Property ReportFile As String
            Get
                Return If(CStr(ViewState("File")), "")
            End Get
            Set(value As String)
                ViewState("File") = value
            End Set
        End Property

        Public ReadOnly Property Report As Report
            Get
                Return _report
            End Get
        End Property

        ''' <summary>
        ''' Prepare does nothing in this stub, whereas FastReport's WebReport prepares the report
        ''' here.
        ''' </summary>
        Public Sub Prepare()
        End Sub

        ''' <summary>Loads the report file (where there is one) into Report.</summary>
        Public Overrides Sub DataBind()
            MyBase.DataBind()
            Dim path As String = If(ReportFile = "", "", Context.Server.MapPath(ReportFile))
            If path <> "" AndAlso File.Exists(path) Then _report.Load(path)
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            If Page.IsPostBack AndAlso Not _posted AndAlso _report.FileName = "" AndAlso ReportFile <> "" Then DataBind()
            If DesignReport Then Page.RegisterRequiresPostBack(Me)
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim layout As String = postCollection(UniqueID & "$layout")
            If layout IsNot Nothing Then
                _report.ReportResourceString = layout
                _posted = True
            End If
            Return False
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            If eventArgument = "save" Then RaiseEvent SaveDesignedReport(Me, New SaveDesignedReportEventArgs)
        End Sub

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            If Visible AndAlso Not _started Then
                _started = True
                RaiseEvent StartReport(Me, EventArgs.Empty)
            End If
        End Sub

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        ''' <summary>
        ''' FastReport renders the prepared report pages with a toolbar. This stub instead writes a
        ''' heading, the parameters, every registered data source as a full table and, in design
        ''' mode, a text area of the layout with a save button. Zoom, PreviewMode and
        ''' DesignScriptCode are never read here.
        ''' </summary>
        Protected Overrides Sub RenderContents(w As HtmlTextWriter)
            w.RenderBeginTag(HtmlTextWriterTag.H3)
            w.WriteEncodedText("Report " & ReportFile)
            w.RenderEndTag()
            w.AddAttribute(HtmlTextWriterAttribute.Class, "parameters")
            w.RenderBeginTag(HtmlTextWriterTag.Ul)
            For Each p In _report.Parameters
                w.RenderBeginTag(HtmlTextWriterTag.Li)
                w.WriteEncodedText(p.Key & " = " & Convert.ToString(p.Value))
                w.RenderEndTag()
            Next
            w.RenderEndTag()
            For Each s In _report.DataSources
                w.AddAttribute(HtmlTextWriterAttribute.Class, "data")
                w.AddAttribute("data-source", s.Name)
                w.RenderBeginTag(HtmlTextWriterTag.Table)
                w.RenderBeginTag(HtmlTextWriterTag.Tr)
                For Each c As DataColumn In s.Table.Columns
                    w.RenderBeginTag(HtmlTextWriterTag.Th)
                    w.WriteEncodedText(c.ColumnName)
                    w.RenderEndTag()
                Next
                w.RenderEndTag()
                For Each r As DataRow In s.Table.Rows
                    w.RenderBeginTag(HtmlTextWriterTag.Tr)
                    For Each v In r.ItemArray
                        w.RenderBeginTag(HtmlTextWriterTag.Td)
                        w.WriteEncodedText(Convert.ToString(v))
                        w.RenderEndTag()
                    Next
                    w.RenderEndTag()
                Next
                w.RenderEndTag()
            Next
            If DesignReport Then
                w.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID & "$layout")
                w.AddAttribute(HtmlTextWriterAttribute.Rows, "12")
                w.AddAttribute(HtmlTextWriterAttribute.Cols, "100")
                w.RenderBeginTag(HtmlTextWriterTag.Textarea)
                w.WriteEncodedText(_report.ReportResourceString)
                w.RenderEndTag()
                w.AddAttribute(HtmlTextWriterAttribute.Type, "button")
                w.AddAttribute(HtmlTextWriterAttribute.Value, "Save")
                w.AddAttribute(HtmlTextWriterAttribute.Onclick, Page.ClientScript.GetPostBackEventReference(Me, "save"))
                w.RenderBeginTag(HtmlTextWriterTag.Input)
                w.RenderEndTag()
            End If
        End Sub
    End Class

End Namespace
