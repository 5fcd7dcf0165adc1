Imports ReportDesigner

''' <summary>
''' Form1 of the desktop report designer under a display, against the SQL Server stand-in that test.sh
''' starts. test.sh runs these tests with the runner copied next to the program's files, as the program runs.
''' </summary>
Public Class Form1Tests

    Private Shared Function Combo(f As Form1) As ToolStripComboBox
        Return CType(f.Controls.OfType(Of ToolStrip)().First().Items("ToolStripComboBox1"), ToolStripComboBox)
    End Function

    <Fact>
    Public Sub LoadingFillsTheComboFromAuswertungen()
        Dim expected As New DataSet()
        expected.ReadXml(Path.Combine(Application.StartupPath, "Auswertungen.xml"))
        Using f As New Form1()
            f.Show()
            Dim items = Combo(f).Items.Cast(Of Object)().Select(Function(i) i.ToString()).ToList()
            Assert.Equal(expected.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()).ToList(), items)
            Assert.Contains("Optionen", items)
        End Using
    End Sub

    <Fact>
    Public Sub TabledataForTableSqlAndStoredProcedure()
        Using f As New Form1()
            f.Show()
            Dim table = f.Get_Tabledata("optionen")
            Assert.Equal("Daten", table.Tables(0).TableName)
            Assert.Contains(table.Tables(0).Rows.Cast(Of DataRow)(), Function(r) r("Inhalt").ToString() = "Parcours Nord")

            Dim sql = f.Get_Tabledata("SELECT Inhalt FROM optionen WHERE optionnr = 3", False, True)
            Assert.Single(sql.Tables(0).Rows)
            Assert.Equal("Wer rastet, der rostet.", sql.Tables(0).Rows(0)("Inhalt"))
            Assert.Single(sql.Tables(0).Columns)

            Dim sp = f.Get_Tabledata("spOptionen", True)
            Assert.Equal("Daten", sp.Tables(0).TableName)
            Assert.Equal(table.Tables(0).Rows.Count, sp.Tables(0).Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub OptionsStoredAndMissing()
        Using f As New Form1()
            f.Show()
            Assert.Equal("Parcours Nord", f.Get_Option(2))
            Assert.Equal("", f.Get_Option(424242))

            ' each call gives its connection back: a pool of one serves them all
            f.Connectionstring &= ";Max Pool Size=1;Connect Timeout=3"
            For i = 1 To 2
                Assert.Equal("Parcours Nord", f.Get_Option(2))
                Assert.Single(f.Get_Tabledata("SELECT Inhalt FROM optionen WHERE optionnr = 3", False, True).Tables(0).Rows)
            Next
        End Using
    End Sub

End Class
