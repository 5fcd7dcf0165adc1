' Stand-in for Telerik's RadGrid (not served): an HTML table of its data source with paging and
' sorting by postback, and the events the admin pages handle.
Imports System.Collections
Imports System.ComponentModel
Imports System.Web

Namespace Telerik.Web.UI

    Public Class GridBoundColumn
        Inherits BoundField
    End Class

    Public Class GridTableView
        Private ReadOnly _columns As New List(Of GridBoundColumn)
        Public ReadOnly Property Columns As List(Of GridBoundColumn)
            Get
                Return _columns
            End Get
        End Property
    End Class

    Public Class GridNeedDataSourceEventArgs
        Inherits EventArgs
    End Class

    Public Class GridPageChangedEventArgs
        Inherits EventArgs
        Public Property NewPageIndex As Integer
    End Class

    Public Class GridPageSizeChangedEventArgs
        Inherits EventArgs
        Public Property NewPageSize As Integer
    End Class

    Public Class GridSortCommandEventArgs
        Inherits EventArgs
        Public Property SortExpression As String
        Public Property Ascending As Boolean
    End Class

    Public Delegate Sub GridNeedDataSourceEventHandler(sender As Object, e As GridNeedDataSourceEventArgs)
    Public Delegate Sub GridPageChangedEventHandler(sender As Object, e As GridPageChangedEventArgs)
    Public Delegate Sub GridPageSizeChangedEventHandler(sender As Object, e As GridPageSizeChangedEventArgs)
    Public Delegate Sub GridSortCommandEventHandler(sender As Object, e As GridSortCommandEventArgs)

    <ParseChildren(True), PersistChildren(False)>
    Public Class RadGrid
        Inherits WebControl
        Implements IPostBackEventHandler

        Private ReadOnly _master As New GridTableView
        Private _inNeedDataSource As Boolean
        Private _bound As Boolean
        Private _rows As DataView

        Public Event NeedDataSource As GridNeedDataSourceEventHandler
        Public Event PageIndexChanged As GridPageChangedEventHandler
        ''' <summary>
        ''' This stub never raises PageSizeChanged, because its pager offers no page-size choice,
        ''' while RadGrid raises it when the user changes the page size.
        ''' </summary>
        Public Event PageSizeChanged As GridPageSizeChangedEventHandler
        Public Event SortCommand As GridSortCommandEventHandler

        Public Property DataSource As Object
        Public Property DataSourceID As String
        Public Property AllowPaging As Boolean
        Public Property AllowSorting As Boolean
        Public Property AutoGenerateColumns As Boolean = True

        Public ReadOnly Property MasterTableView As GridTableView
            Get
                Return _master
            End Get
        End Property

        Public Property PageSize As Integer
            Get
                Return If(ViewState("PageSize"), 10)
            End Get
            Set(value As Integer)
                ViewState("PageSize") = value
            End Set
        End Property

        Public Property CurrentPageIndex As Integer
            Get
                Return If(ViewState("Page"), 0)
            End Get
            Set(value As Integer)
                ViewState("Page") = value
            End Set
        End Property

        Public Property SortExpression As String
            Get
                Return If(CStr(ViewState("Sort")), "")
            End Get
            Set(value As String)
                ViewState("Sort") = value
            End Set
        End Property

        Public Property SortAscending As Boolean
            Get
                Return If(ViewState("Asc"), True)
            End Get
            Set(value As Boolean)
                ViewState("Asc") = value
            End Set
        End Property

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        ''' <summary>Asks for the data again; a call from a NeedDataSource handler only binds.</summary>
        Public Sub Rebind()
            If Not _inNeedDataSource Then RaiseNeedDataSource()
            DataBind()
        End Sub

        Private Sub RaiseNeedDataSource()
            _inNeedDataSource = True
            Try
                RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs)
            Finally
                _inNeedDataSource = False
            End Try
        End Sub

        Public Overrides Sub DataBind()
            OnDataBinding(EventArgs.Empty)
            _rows = Nothing
            Dim data As Object = DataSource
            If Not String.IsNullOrEmpty(DataSourceID) Then
                Dim source = TryCast(NamingContainer.FindControl(DataSourceID), IDataSource)
                If source IsNot Nothing Then source.GetView("").Select(DataSourceSelectArguments.Empty, Sub(result) data = result)
            End If
            If TypeOf data Is DataTable Then
                _rows = CType(data, DataTable).DefaultView
            ElseIf TypeOf data Is DataView Then
                _rows = CType(data, DataView)
            ElseIf TypeOf data Is DataSet AndAlso CType(data, DataSet).Tables.Count > 0 Then
                _rows = CType(data, DataSet).Tables(0).DefaultView
            End If
            If _rows IsNot Nothing AndAlso SortExpression <> "" AndAlso _rows.Table.Columns.Contains(SortExpression) Then
                _rows.Sort = "[" & SortExpression & "]" & If(SortAscending, " ASC", " DESC")
            End If
            _bound = True
        End Sub

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Dim parts = eventArgument.Split("$"c)
            If parts(0) = "Page" Then
                CurrentPageIndex = CInt(parts(1))
                RaiseEvent PageIndexChanged(Me, New GridPageChangedEventArgs With {.NewPageIndex = CurrentPageIndex})
            ElseIf parts(0) = "Sort" Then
                ' A repeated click on the sorted column flips its direction, and a new column
                ' starts ascending. For example, clicking Name gives ascending, a second click
                ' gives descending and a third gives ascending again. RadGrid by default also
                ' passes through an unsorted state.
                SortAscending = Not (SortExpression = parts(1) AndAlso SortAscending)
                SortExpression = parts(1)
                CurrentPageIndex = 0
                RaiseEvent SortCommand(Me, New GridSortCommandEventArgs With {.SortExpression = parts(1), .Ascending = SortAscending})
            End If
        End Sub

        Protected Overrides Sub OnPreRender(e As EventArgs)
            ' as the grid does: it asks for its data where nobody bound it in this request
            If Not _bound Then Rebind()
            MyBase.OnPreRender(e)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            ' Without data this stub writes nothing, and with zero rows it writes only the header
            ' row, whereas RadGrid shows its no-records message in both cases.
            If _rows Is Nothing Then Return
            Dim fields As New List(Of String)
            Dim headers As New List(Of String)
            Dim nowrap As New List(Of Boolean)
            For Each c In _master.Columns
                fields.Add(c.DataField) : headers.Add(c.HeaderText) : nowrap.Add(Not c.ItemStyle.Wrap)
            Next
            If fields.Count = 0 AndAlso AutoGenerateColumns Then
                For Each dc As DataColumn In _rows.Table.Columns
                    fields.Add(dc.ColumnName) : headers.Add(dc.ColumnName) : nowrap.Add(False)
                Next
            End If
            Dim size As Integer = If(AllowPaging AndAlso PageSize > 0, PageSize, Math.Max(_rows.Count, 1))
            Dim pages As Integer = Math.Max(1, CInt(Math.Ceiling(_rows.Count / size)))
            Dim current As Integer = Math.Min(CurrentPageIndex, pages - 1)

            writer.AddAttribute(HtmlTextWriterAttribute.Class, "rgMasterTable")
            writer.RenderBeginTag(HtmlTextWriterTag.Table)
            writer.RenderBeginTag(HtmlTextWriterTag.Tr)
            For i = 0 To fields.Count - 1
                writer.RenderBeginTag(HtmlTextWriterTag.Th)
                If AllowSorting Then
                    writer.AddAttribute(HtmlTextWriterAttribute.Href, Me.Page.ClientScript.GetPostBackClientHyperlink(Me, "Sort$" & fields(i)))
                    writer.RenderBeginTag(HtmlTextWriterTag.A)
                    writer.WriteEncodedText(headers(i))
                    writer.RenderEndTag()
                Else
                    writer.WriteEncodedText(headers(i))
                End If
                writer.RenderEndTag()
            Next
            writer.RenderEndTag()
            For r = current * size To Math.Min(_rows.Count, (current + 1) * size) - 1
                writer.RenderBeginTag(HtmlTextWriterTag.Tr)
                For i = 0 To fields.Count - 1
                    If nowrap(i) Then writer.AddStyleAttribute(HtmlTextWriterStyle.WhiteSpace, "nowrap")
                    writer.RenderBeginTag(HtmlTextWriterTag.Td)
                    ' Cells go through Convert.ToString, so a column's DataFormatString has no
                    ' effect here, unlike in RadGrid. Of a column's settings, only DataField,
                    ' HeaderText and ItemStyle.Wrap are used.
                    writer.WriteEncodedText(Convert.ToString(_rows(r)(fields(i))))
                    writer.RenderEndTag()
                Next
                writer.RenderEndTag()
            Next
            writer.RenderEndTag()
            If AllowPaging AndAlso pages > 1 Then
                writer.AddAttribute(HtmlTextWriterAttribute.Class, "rgPager")
                writer.RenderBeginTag(HtmlTextWriterTag.Div)
                For p = 0 To pages - 1
                    If p = current Then
                        writer.RenderBeginTag(HtmlTextWriterTag.Span)
                    Else
                        ' This pager holds only numbered page links, whereas RadGrid's default
                        ' pager also has previous and next buttons.
                        writer.AddAttribute(HtmlTextWriterAttribute.Href, Me.Page.ClientScript.GetPostBackClientHyperlink(Me, "Page$" & p))
                        writer.RenderBeginTag(HtmlTextWriterTag.A)
                    End If
                    writer.Write(p + 1)
                    writer.RenderEndTag()
                    writer.Write(" ")
                Next
                writer.RenderEndTag()
            End If
        End Sub
    End Class

End Namespace
