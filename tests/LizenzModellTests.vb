
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class LizenzModellTests

    <Fact>
    Public Sub IstGültig_volle_Lizenz_abgelaufene_Demo_ohne_Lizenz()
        Dim Lizenz As New XMLErweiterung
        Lizenz.Produkt_GEO.GeoINT.Anzahl = 2
        Assert.True(Lizenz.Produkt_GEO.GeoINT.IstGültig(1, True))

        Lizenz.Produkt_GEO.PLOT.Anzahl = 255
        Lizenz.Produkt_GEO.PLOT.GültigBis = Now.AddDays(-1)
        Assert.False(Lizenz.Produkt_GEO.PLOT.IstGültig(0, True))

        Assert.False(Lizenz.Produkt_GEO.EDBS.IstGültig(0, True))
    End Sub

End Class
