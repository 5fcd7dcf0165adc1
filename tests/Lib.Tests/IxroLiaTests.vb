''' <summary>
''' Two rows are written into the typed table, with special characters in one and Nothing for NameZ2
''' in the other, then saved with WriteXml to a string and loaded with ReadXml into a fresh
''' instance. The checks confirm that the row count and the field values come back unchanged, and
''' that the Nothing field comes back as null rather than as an empty string.
''' </summary>
Public Class IxroLiaTests

    <Fact>
    Public Sub RowsSurviveWriteXmlAndReadXml()
        Dim ds As New ixroLia()
        ds.Aktive_Firmen_Dokument_1.AddAktive_Firmen_Dokument_1Row("1", "2", "Müller & Söhne", "GmbH", "Hauptstr. 1", "12345", "Ort", "Sehr geehrte Damen", "Firma")
        ds.Aktive_Firmen_Dokument_1.AddAktive_Firmen_Dokument_1Row("3", "4", "Zweite", Nothing, "Weg 2", "54321", "Stadt", "Hallo", "Herr")
        Dim sw As New StringWriter()
        ds.WriteXml(sw)

        Dim back As New ixroLia()
        back.ReadXml(New StringReader(sw.ToString()))
        Assert.Equal(2, back.Aktive_Firmen_Dokument_1.Count)
        Dim first = back.Aktive_Firmen_Dokument_1(0)
        Assert.Equal("Müller & Söhne", first.NameZ1)
        Assert.Equal("12345", first.PLZ)
        Assert.Equal("Sehr geehrte Damen", first.Briefanrede)
        Assert.True(back.Aktive_Firmen_Dokument_1(1).IsNameZ2Null())
        Assert.Equal("Herr", back.Aktive_Firmen_Dokument_1(1).Anrede)
    End Sub

End Class
