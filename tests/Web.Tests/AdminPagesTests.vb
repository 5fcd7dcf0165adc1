Imports System.Text.RegularExpressions

''' <summary>The admin pages, used over HTTP against the web application that test.sh starts.</summary>
Public Class AdminPagesTests

    ''' <summary>
    ''' Climbs five folders up from the test binaries' folder and then into DraleLia/src, so the
    ''' report test can place a layout file where the running web application reads it from its
    ''' Reporting folder.
    ''' </summary>
    Private Shared ReadOnly WebRoot As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "DraleLia", "src"))

    <Fact>
    Public Sub DiverseAbfragenShowsTheChosenQuerySortedAndPaged()
        ' Twelve rows, optionnr 100 through 111, push the result past the ten-row page so that
        ' paging and sorting have more than one page to work with; the Finally block removes them
        ' again by the same range.
        For i = 100 To 111
            Browser.Exec("INSERT INTO optionen (optionnr, Inhalt) VALUES (" & i & ", 'Wert " & i & "')")
        Next
        Try
            Dim b = New Browser().Get("DiverseAbfragen.aspx")
            Assert.Equal(200, b.Status)
            ' Choosing a query means posting the combo box as event target with the SQL text as
            ' its value, which is how the page learns which query to run.
            b.PostBack("__EVENTTARGET", "RadComboBox1", "RadComboBox1", "SELECT optionnr, Inhalt FROM optionen")
            Assert.Contains(">optionnr</a>", b.Html)
            Dim rows = b.GridRows()
            ' Only ten rows appear although the table holds more, so the grid pages by ten; the
            ' first row comes from the database's seeded data, not from the rows inserted above.
            Assert.Equal(10, rows.Count)
            Assert.Equal({"2", "Parcours Nord"}, rows(0))

            ' Each sort postback on the same column flips the direction, as the trailing comments
            ' note, so the next sort on optionnr below yields descending order.
            b.PostBack("__EVENTTARGET", "RadGrid1", "__EVENTARGUMENT", "Sort$optionnr")   ' ascending
            b.PostBack("__EVENTTARGET", "RadGrid1", "__EVENTARGUMENT", "Page$1")
            Assert.Equal({"108", "Wert 108"}, b.GridRows()(0))
            b.PostBack("__EVENTTARGET", "RadGrid1", "__EVENTARGUMENT", "Sort$optionnr")   ' descending, first page
            Dim top = b.GridRows()
            Assert.Equal(10, top.Count)
            ' The expected top value is read straight from the database rather than assumed to be
            ' 111, so seeded rows with a higher optionnr don't break the check.
            Assert.Equal(Browser.Scalar("SELECT max(optionnr) FROM optionen").ToString(), top(0)(0))
            Assert.True(CInt(top(0)(0)) > CInt(top(9)(0)))

            ' SQL that is not in the list is not run
            Dim other = New Browser().Get("DiverseAbfragen.aspx")
            ' A fresh Browser starts its own session and posts SQL that is not one of the combo
            ' box's entries; if the query had run, its column name would show up in the grid
            ' header.
            other.PostBack("__EVENTTARGET", "RadComboBox1", "RadComboBox1", "SELECT Sentkey FROM tblAnswer")
            Assert.DoesNotContain("Sentkey", other.Html)
        Finally
            Browser.Exec("DELETE FROM optionen WHERE optionnr >= 100")
        End Try
    End Sub

    ''' <summary>
    ''' Group 1 is empty when no textarea matches, so this returns an empty string; Singleline lets
    ''' the non-greedy match span the line breaks in saved text, and HtmlDecode undoes the escaping
    ''' of characters such as ampersands inside the textarea.
    ''' </summary>
    Private Shared Function EditorText(b As Browser) As String
        Return System.Web.HttpUtility.HtmlDecode(Regex.Match(b.Html, "<textarea name=""Editor1\$text""[^>]*>(.*?)</textarea>", RegexOptions.Singleline).Groups(1).Value)
    End Function

    <Fact>
    Public Sub TextNeuanmeldungKeepsOneTextPerChoice()
        Dim b = New Browser().Get("Text_Neuanmeldung.aspx")
        ' A save is triggered by posting Editor1 as event target with argument "save", and the
        ' radio choice posted with it decides which text slot receives the editor content.
        b.PostBack("RadioButtonList1", "1", "Editor1$text", "Grüße {eins}" & vbLf & "zweite Zeile", "__EVENTTARGET", "Editor1", "__EVENTARGUMENT", "save")
        b.PostBack("RadioButtonList1", "2", "Editor1$text", "Text zwei", "__EVENTTARGET", "Editor1", "__EVENTARGUMENT", "save")

        ' A second Browser has no session shared with the first, so whatever Laden shows must have
        ' been stored by the save postbacks.
        Dim c = New Browser().Get("Text_Neuanmeldung.aspx")
        c.PostBack("RadioButtonList1", "1", "Editor1$text", "", "Button1", "Laden")
        ' Line endings are normalised because the posted text used LF but the page may render the
        ' stored text with CRLF.
        Assert.Equal("Grüße {eins}" & vbLf & "zweite Zeile", EditorText(c).Replace(vbCrLf, vbLf))
        c.PostBack("RadioButtonList1", "2", "Editor1$text", "", "Button1", "Laden")
        Assert.Equal("Text zwei", EditorText(c))
        c.PostBack("RadioButtonList1", "3", "Editor1$text", "", "Button1", "Laden")
        ' Choice 3 was never saved here, so an empty editor is expected for it.
        Assert.Equal("", EditorText(c))
    End Sub

    <Fact>
    Public Sub ReportDesignerListsRedirectsShowsAndSaves()
        ' A random eight-character suffix keeps the layout file and its rows unique, so the
        ' cleanup that filters on Reportdatei removes only what this test created.
        Dim file As String = "test-" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".frx"
        ' Parent 1 places the report under list entry 1; SQL holds the table name optionen with an
        ' empty SQLType, unlike the 'SQL' type used for the broken report below.
        Browser.Exec("INSERT INTO web_report (Bezeichnung, Parent, Folder, SQL, SQLType, Reportdatei, Dokumentnr) VALUES ('Testbericht', 1, 0, 'optionen', '', '" & file & "', -1)")
        Dim id As String = Browser.Scalar("SELECT id FROM web_report WHERE Reportdatei = '" & file & "'").ToString()
        Dim archive As String = Browser.Scalar("SELECT id FROM web_report WHERE Bezeichnung = 'Archiv'").ToString()
        Dim saved As String = Path.Combine(WebRoot, "Reporting", file)
        ' A layout on disk before the first visit lets the test check that the designer shows the
        ' existing file and that saving overwrites it.
        IO.File.WriteAllText(saved, "<Report Name=""Alt""/>")
        Try
            Dim b = New Browser().Get("Administration/ReportDesigner.aspx")
            Assert.Contains(">Lizenzen</option>", b.Html)
            b.PostBack("__EVENTTARGET", "RadListBox1", "RadListBox1", "1")
            Assert.Contains(">Testbericht</option>", b.Html)
            Assert.Contains(">Archiv</option>", b.Html)

            ' a folder does not redirect
            Dim folder = New Browser With {.Url = b.Url, .Html = b.Html}
            folder.PostBack("__EVENTTARGET", "RadListBox2", "RadListBox1", "1", "RadListBox2", archive)
            Assert.Equal(200, folder.Status)

            ' Choosing a report answers with 302, and since Browser does not follow redirects, the
            ' target is checked in Location.
            b.PostBack("__EVENTTARGET", "RadListBox2", "RadListBox1", "1", "RadListBox2", id)
            Assert.Equal(302, b.Status)
            Assert.Contains("ReportDesigner.aspx?Reportnr=" & id, b.Location)

            b.Get("Administration/ReportDesigner.aspx?Reportnr=" & id)
            Assert.Contains("Report ~/Reporting/" & file, b.Html)
            Assert.Contains("Parcours = Parcours Nord", b.Html)
            Assert.Contains("Spruch = Wer rastet, der rostet.", b.Html)
            Assert.Contains("data-source=""Daten""", b.Html)
            Assert.Contains("<td>Parcours Nord</td>", b.Html)
            Assert.Contains("&lt;Report Name=&quot;Alt&quot;/&gt;", b.Html)

            ' The new layout goes in the WebReport1$layout field; the checks that follow confirm
            ' it was written to the file and shown again HTML-escaped.
            b.PostBack("WebReport1$layout", "<Report Name=""Test""/>", "__EVENTTARGET", "WebReport1", "__EVENTARGUMENT", "save")
            Assert.Equal(200, b.Status)
            Assert.Equal("<Report Name=""Test""/>", IO.File.ReadAllText(saved))
            Assert.Contains("&lt;Report Name=&quot;Test&quot;/&gt;", b.Html)

            ' a report whose data can't be read says why
            Browser.Exec("INSERT INTO web_report (Bezeichnung, Parent, Folder, SQL, SQLType, Reportdatei, Dokumentnr) VALUES ('Kaputt', 1, 0, 'SELECT x FROM nirgends', 'SQL', '" & file & "', -1)")
            Dim broken As String = Browser.Scalar("SELECT id FROM web_report WHERE Bezeichnung = 'Kaputt' AND Reportdatei = '" & file & "'").ToString()
            Assert.Contains("nirgends", New Browser().Get("Administration/ReportDesigner.aspx?Reportnr=" & broken).Html)
        Finally
            Browser.Exec("DELETE FROM web_report WHERE Reportdatei = '" & file & "'")
            If IO.File.Exists(saved) Then IO.File.Delete(saved)
        End Try
    End Sub

    <Fact>
    Public Sub ZugehoerigkeitAndAssistentOpenWithTheirData()
        Dim key As String = "Z-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' A unique Entrykey lets the grid check below find this row among whatever activation rows
        ' already exist.
        Browser.Exec("INSERT INTO tblWASActivation (Projectname, Entrykey, Tries) VALUES ('DemoProject', '" & key & "', 1)")
        Dim z = New Browser().Get("Zugehoerigkeit.aspx")
        Assert.Equal(200, z.Status)
        ' The key is expected in the third cell of some row of the Zugehoerigkeit grid.
        Assert.Contains(z.GridRows(), Function(r) r(2) = key)
        Dim a = New Browser().Get("Assistent.aspx")
        Assert.Equal(200, a.Status)
        Assert.Contains(">Standard</option>", a.Html)
    End Sub

End Class
