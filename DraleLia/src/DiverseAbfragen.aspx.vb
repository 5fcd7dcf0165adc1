' Runs a SQL statement chosen in RadComboBox1 and shows its result in RadGrid1, with one bound
' column per result column. A new combo selection and the grid's paging, sorting, page-size and
' data requests all call LoadData with the combo's current value. LoadData first checks that this
' text is one of the values the combo offers, then fills a DataTable from the LPConnectionString
' database and rebuilds the grid's columns.
Imports Telerik.Web.UI
Imports System.Configuration
Imports System.Data.SqlClient

Namespace DraleLia
Public Class DiverseAbfragen
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then

        End If
    End Sub

    ''' <summary>
    ''' Text that is not listed is ignored. Any exception, including a database error, is shown as a
    ''' browser alert instead of failing the page. rebind is False only when the grid itself asks
    ''' for data.
    ''' </summary>
    Private Sub LoadData(ByVal sql As String, Optional ByVal rebind As Boolean = True)

        Try
            If Not IsListedQuery(sql) Then
                Return
            End If

            Dim dt As New DataTable()
            ' Load the data from the SQL
            dt = GetDataTable(sql)
            RadGrid1.DataSource = dt
            ' Columns are cleared and rebuilt on each load, so switching to a query with other
            ' columns keeps none of the old ones.
            RadGrid1.MasterTableView.Columns.Clear()

            ' Dynamic colum generate on grid 
            For Each dc As DataColumn In dt.Columns

                Dim bc As New Telerik.Web.UI.GridBoundColumn
                RadGrid1.MasterTableView.Columns.Add(bc)
                bc.DataField = dc.ColumnName
                bc.HeaderText = dc.ColumnName
                bc.ItemStyle.Wrap = False

            Next

            ' The grid's own request for data only takes the data source; it binds it itself.
            If rebind Then RadGrid1.Rebind()

        Catch ex As Exception
            ' With the quote flag set, the message becomes a quoted script literal, so quotes or
            ' line breaks in it cannot break the alert call.
            ClientScript.RegisterStartupScript(Me.GetType(), "error", "alert(" & HttpUtility.JavaScriptStringEncode(ex.Message, True) & ");", True)
        End Try

    End Sub


    ''' <summary>
    ''' Matching is ordinal, so text differing only in case or spacing is rejected. If the combo has
    ''' a SqlDataSource and a DataValueField, that source is queried again. Otherwise, or if Select
    ''' returns no DataView, only the combo's current items are searched.
    ''' </summary>
    Private Function IsListedQuery(ByVal sql As String) As Boolean

        If String.IsNullOrEmpty(sql) Then
            Return False
        End If

        Dim source As Global.System.Web.UI.WebControls.SqlDataSource = Nothing
        If Not String.IsNullOrEmpty(RadComboBox1.DataSourceID) Then
            source = TryCast(FindControl(RadComboBox1.DataSourceID), Global.System.Web.UI.WebControls.SqlDataSource)
        End If

        If source Is Nothing OrElse String.IsNullOrEmpty(RadComboBox1.DataValueField) Then
            Return RadComboBox1.FindItemByValue(sql) IsNot Nothing
        End If

        Dim view As DataView = TryCast(source.Select(Global.System.Web.UI.DataSourceSelectArguments.Empty), DataView)
        If view Is Nothing Then
            Return RadComboBox1.FindItemByValue(sql) IsNot Nothing
        End If

        For Each row As DataRowView In view
            If String.Equals(Convert.ToString(row(RadComboBox1.DataValueField)), sql, StringComparison.Ordinal) Then
                Return True
            End If
        Next

        Return False

    End Function


    Private Sub RadGrid1_NeedDataSource(sender As Object, e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource

        ' The grid binds the data source it is given, so Rebind here would ask for data again.
        LoadData(RadComboBox1.SelectedValue, False)

    End Sub


    Private Sub RadGrid1_PageIndexChanged(source As Object, ByVal e As Telerik.Web.UI.GridPageChangedEventArgs) Handles RadGrid1.PageIndexChanged

        LoadData(RadComboBox1.SelectedValue)

    End Sub

    ' Change Page size 
    Protected Sub RadGrid1_PageSizeChanged(ByVal source As Object, ByVal e As Telerik.Web.UI.GridPageSizeChangedEventArgs) Handles RadGrid1.PageSizeChanged

        LoadData(RadComboBox1.SelectedValue)

    End Sub

    Private Sub RadGrid1_PreRender(sender As Object, e As EventArgs) Handles RadGrid1.PreRender

    End Sub

    Private Sub RadGrid1_SortCommand(source As Object, e As Telerik.Web.UI.GridSortCommandEventArgs) Handles RadGrid1.SortCommand

        LoadData(RadComboBox1.SelectedValue)

    End Sub

    Public Function GetDataTable(ByVal query As String) As DataTable

        ' Each call opens its own connection, and Finally closes it even if Fill throws.
        Dim con As String = ConfigurationManager.ConnectionStrings("LPConnectionString").ConnectionString
        Dim conn As SqlConnection = New SqlConnection(con)

        Dim dataAdapt As SqlDataAdapter = New SqlDataAdapter()
        dataAdapt.SelectCommand = New SqlCommand(query, conn)

        Dim dt As DataTable = New DataTable()
        conn.Open()

        Try
            dataAdapt.Fill(dt)
        Finally
            conn.Close()
        End Try

        Return dt

    End Function

    Protected Sub RadComboBox1_SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs)

        ' Nothing loads when the selection is cleared.
        If Me.RadComboBox1.SelectedItem IsNot Nothing Then

            LoadData(RadComboBox1.SelectedValue)

        End If

    End Sub


End Class
End Namespace
