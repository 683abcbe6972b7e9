Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class LizenzModellTests

    <Fact>
    Public Sub IstGültig_volle_Lizenz_abgelaufene_Demo_ohne_Lizenz()
        Dim Lizenz As New XMLErweiterung
        ' With two places, index 1 passes and index 2 fails, so the first argument must stay below
        ' Anzahl.
        Lizenz.Produkt_GEO.GeoINT.Anzahl = 2
        Assert.True(Lizenz.Produkt_GEO.GeoINT.IstGültig(1, True))
        Assert.False(Lizenz.Produkt_GEO.GeoINT.IstGültig(2, True))

        ' Anzahl 255 with an end date marks a demo, which stays valid only until GültigBis.
        Lizenz.Produkt_GEO.PLOT.Anzahl = 255
        Lizenz.Produkt_GEO.PLOT.GültigBis = Now.AddDays(1)
        Assert.True(Lizenz.Produkt_GEO.PLOT.istDemo() AndAlso Lizenz.Produkt_GEO.PLOT.IstGültig(0, True))
        Lizenz.Produkt_GEO.PLOT.GültigBis = Now.AddDays(-1)
        Assert.False(Lizenz.Produkt_GEO.PLOT.IstGültig(0, True))

        ' A module that was never given a count is not valid.
        Assert.False(Lizenz.Produkt_GEO.EDBS.IstGültig(0, True))
    End Sub

    <Fact>
    Public Sub Ergebnis_wird_mit_der_Meldung_gemerkt_und_der_Freilizenztag_gibt_frei_was_nicht_ausgeschlossen_ist()
        Dim Lizenz As New XMLErweiterung
        ' Called without arguments, the check shows its message; Dialoge closes it and records its
        ' text, and exactly one window must appear.
        Using Fenster As New Dialoge()
            Assert.False(Lizenz.Stechuhr.IstGültig())
            Assert.StartsWith("Sie benötigen für dieses Modul die Lizenz ""Stechuhr""!", Fenster.Gesehen.Single())
        End Using
        Lizenz.Stechuhr.Anzahl = 1
        ' The failed result from before is remembered, so raising Anzahl alone is not enough;
        ' ResetNachrichtenText clears it and the next call recomputes.
        Assert.False(Lizenz.Stechuhr.IstGültig(0, True))
        Lizenz.Stechuhr.ResetNachrichtenText()
        Assert.True(Lizenz.Stechuhr.IstGültig(0, True))

        Try
            ' Setting the free day to today's weekday makes TIM valid without any count, while
            ' GewinnUndVerlust and GT stay excluded.
            XMLErweiterung.LizenzModul.setFreilizenztag(CShort(Now.DayOfWeek))
            Assert.True(Lizenz.TIM.IstGültig(0, True))
            Assert.False(Lizenz.GewinnUndVerlust.IstGültig(0, True))
            Assert.False(Lizenz.GT.IstGültig(0, True)) ' with or without GT-Outlook
        Finally
            ' The free day is shared state, so it is reset here; otherwise later tests would see
            ' every module unlocked.
            XMLErweiterung.LizenzModul.setFreilizenztag(-1)
        End Try
    End Sub

    <Fact>
    Public Sub Demo_wird_fuer_alle_Module_ohne_Ausschluss_und_Ablauf_ausgestellt_und_ausgegeben()
        Dim Lizenz As New XMLErweiterung
        Lizenz.TIM.Anzahl = 3
        Lizenz.TIM.GültigBis = Today.AddDays(30)
        Dim Bis As Date = Today.AddDays(5)
        ' Each module without its own licence gets 255 places until Bis, GT is left at 0 with no
        ' end date, and TIM keeps its own 30-day date.
        Lizenz.DemoAusstellen(Bis)
        Assert.Equal((255, Bis), (Lizenz.GN.Anzahl, Lizenz.GN.GültigBis))
        Assert.Equal((0, Date.MaxValue), (Lizenz.GT.Anzahl, Lizenz.GT.GültigBis))
        Assert.Equal(Today.AddDays(30), Lizenz.TIM.GültigBis)

        ' The printout lists the demo modules with their end date; TIM has a real licence and is
        ' left out.
        Dim Ausgabe As String = Lizenz.DemoausgabeGEORG()
        Assert.Contains("- Grenzniederschrift in ", Ausgabe)
        Assert.Contains("(bis zum " & Bis.ToShortDateString() & ")", Ausgabe)
        Assert.DoesNotContain("- TIM ", Ausgabe)
    End Sub

    <Fact>
    Public Sub Identifikation_Lizenz_ini_Log_und_Bytes()
        Assert.Equal("diese Lizenz gibt es nicht", New XMLErweiterung().getIdentifikationDerLizenz())
        Dim Lizenz As New XMLErweiterung With {.Büroname = "Büro Nord"}
        Dim Ini As String = Path.GetTempFileName()
        ' The first three lines are fixed, and the fourth holds the write time, so only its prefix
        ' is checked.
        Lizenz.SchreibeInfoConfig(Ini)
        Dim Zeilen As String() = File.ReadAllLines(Ini)
        Assert.Equal({"[Lizenz]", "Identifikation=" & Lizenz.getIdentifikationDerLizenz(), "Name=Büro Nord"}, Zeilen.Take(3))
        Assert.StartsWith("Update-Datum=", Zeilen(3))

        ' Heading and text go on consecutive lines of GsLizenzLog.txt in the temp folder, and
        ' LogLöschen removes the whole file.
        XMLErweiterung.Log("Überschrift", "Information")
        Dim Log As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "GsLizenzLog.txt")
        Assert.Contains("Überschrift" & vbNewLine & "Information", File.ReadAllText(Log))
        XMLErweiterung.LogLöschen()
        Assert.False(File.Exists(Log))

        Lizenz.Produkt_GEO.GeoINT.Anzahl = 3
        ' getBytes gives a BinaryFormatter stream, so a copy read back keeps the office name, the
        ' counts and the module names.
        Dim Kopie As XMLErweiterung = CType(New BinaryFormatter().Deserialize(New MemoryStream(Lizenz.getBytes())), XMLErweiterung)
        Assert.Equal(("Büro Nord", 3, "GeoINT"), (Kopie.Büroname, Kopie.Produkt_GEO.GeoINT.Anzahl, Kopie.Produkt_GEO.GeoINT.Name))
    End Sub

End Class
