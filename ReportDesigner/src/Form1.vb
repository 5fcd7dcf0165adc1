' Loads a list of report definitions from an XML file next to the executable into a combo box, and
' opens the FastReport designer for the entry the user picks. Each definition row gives, by column
' position, a display name, a query, a query kind and a report file name. The query result is
' filled into a table named "Daten", which the report registers and enables, and two rows of the
' optionen table fill report parameters. The connection string is read at load, before any query
' runs.
Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Data.OleDb
Imports System.Xml

Public Class Form1

    Public Connectionstring

    Dim dsreport As New DataSet

    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Connectionstring = ConfigurationManager.ConnectionStrings("LPConnectionString").ConnectionString
        ToolStripComboBox1.Items.Clear()
        ' The first table's columns are used by position: 0 is the display name, 1 the query text,
        ' table or procedure name, 2 the kind, and 3 the report file name.
        dsreport.ReadXml(Application.StartupPath & "\Auswertungen.xml")
        For Each rw As DataRow In dsreport.Tables(0).Rows
            ToolStripComboBox1.Items.Add(rw(0))
        Next
    End Sub

    Private Sub ToolStripComboBox1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ToolStripComboBox1.SelectedIndexChanged

        For Each rw As DataRow In dsreport.Tables(0).Rows
            ' Each row whose name equals the selection calls Design_Report, so rows with the same
            ' name are designed one after another.
            If rw(0) = ToolStripComboBox1.SelectedItem Then
                Design_Report(rw(1), rw(2), rw(3))
            End If
        Next

    End Sub

    Public Sub Design_Report(sql As String, sqltype As String, filename As String)

        Dim ds As New DataSet

        filename = ConfigurationManager.AppSettings("Reportpfad") & "\" & filename


        ' "SP" runs a stored procedure and "SQL" runs the text as given; any other kind treats the
        ' text as a table name to select everything from.
        If sqltype = "SP" Then 'Storedprocedure
            ds = Get_Tabledata(sql, True)
        ElseIf sqltype = "SQL" Then ' SQL String
            ds = Get_Tabledata(sql, False, True)
        Else
            ds = Get_Tabledata(sql, False)  'Tablename
        End If


        Dim report1 As New FastReport.Report

        Try

            If filename <> "" Then report1.Load(filename)

            report1.RegisterData(ds)
            ' "Daten" must match the table name that Get_Tabledata fills.
            report1.GetDataSource("Daten").Enabled = True
            ' Get_Option returns an empty string on any failure, so the designer still opens
            ' without these values.
            report1.SetParameterValue("Parcours", Get_Option(2))
            report1.SetParameterValue("Spruch", Get_Option(3))
            report1.Design()


        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            report1.Dispose()
        End Try


    End Sub

    Function Get_Tabledata(Tablename As String, Optional StoredProc As Boolean = False, Optional is_SQL_String As Boolean = False) As DataSet

        Dim Sqlconnection1 As New SqlConnection
        Get_Tabledata = New DataSet
        Get_Tabledata.Tables.Clear()

        Sqlconnection1.ConnectionString = Connectionstring
        Sqlconnection1.Open()

        Dim Da As New SqlDataAdapter("", Sqlconnection1)
        Dim Cmd As New SqlCommand
        Cmd.Connection = Sqlconnection1
        If StoredProc = True Then
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = Tablename
        Else
            Cmd.CommandType = CommandType.Text
            Cmd.CommandText = "Select * from " & Tablename
        End If

        ' This replaces the text built above, and the command type stays Text because this call
        ' passes StoredProc as False.
        If is_SQL_String = True Then Cmd.CommandText = Tablename
        Da.SelectCommand = Cmd

        Try
            ' The connection is disposed even when Fill throws, and the exception then goes on to
            ' the caller.
            Da.Fill(Get_Tabledata, "Daten")
        Finally
            Sqlconnection1.Dispose()
        End Try

    End Function

    Function Get_Option(onr As Integer) As String


        Dim Sqlconnection1 As New SqlConnection
        Try
            Dim dset As New DataSet
            dset.Tables.Clear()

            Sqlconnection1.ConnectionString = Connectionstring
            Sqlconnection1.Open()

            Dim Da As New SqlDataAdapter("", Sqlconnection1)
            Dim Cmd As New SqlCommand
            Cmd.Connection = Sqlconnection1

            Cmd.CommandType = CommandType.Text
            Cmd.CommandText = "Select * from optionen where optionnr=@onr"
            Cmd.Parameters.AddWithValue("@onr", onr)

            Da.SelectCommand = Cmd

            Da.Fill(dset, "Daten")

            ' The "Inhalt" column of the first matching row is returned. If no row matches, the
            ' exception is caught and "" is returned.
            Return dset.Tables(0).Rows(0).Item("Inhalt")

        Catch ex As Exception
            Return ""
        Finally
            Sqlconnection1.Dispose()
        End Try


    End Function

    Private Sub ToolStripComboBox1_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripComboBox1.Click

    End Sub
End Class
