Imports System.IO
Imports Ixritra.XML.Erweiterung.XMLErweiterung

Public Class LizenzUpdateTests

    Private ReadOnly Ordner As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
    Private ReadOnly Lizenz As New XMLErweiterung With {.Produkt = eProdukt.GEO8, .Büroname = "Vermessungsbüro Test"}
    Private ReadOnly Lokal As String = Path.Combine(Ordner, "Geo.gslic")
    Private ReadOnly AufDemServer As String = Path.Combine(Ordner, "dl", "geo", "lizenzen", Lizenz.getIdentifikationDerLizenz() & "_V2.gslic")

    Public Sub New()
        ' Each test instance creates the server's folder before writing into it.
        Directory.CreateDirectory(Path.GetDirectoryName(AufDemServer))
    End Sub

    Private Sub LokaleDatei(AlterInTagen As Integer)
        File.WriteAllText(Lokal, "alt")
        File.SetLastWriteTimeUtc(Lokal, DateTime.UtcNow.AddDays(-AlterInTagen)) ' Mono takes the creation time from it
    End Sub

    <Fact>
    Public Sub Lizenz_wird_heruntergeladen_sonst_bis_60_Tage_nach_der_letzten_nachgefragt()
        ' Downloadserver listens on port 443 with the run's certificate and serves files from
        ' Ordner.
        Using Server As New StandIn("Downloadserver", 443, Ordner)
            File.WriteAllText(AufDemServer, "neu")
            ' When the server has the file, it replaces the local one and the call returns True.
            Assert.True(Lizenz.LizenzDateiAktualisieren(False, Lokal))
            Assert.Equal("neu", File.ReadAllText(Lokal))

            File.Delete(AufDemServer)
            ' With no file on the server and a local copy 10 days old, two windows appear: the
            ' reminder and, after its update button, a second one answered with OK.
            LokaleDatei(10)
            Dim Info As String = ""
            Using Fenster As New Dialoge(Sub(f)
                                             Info = CType(f, frmLizenzUpdate_weich).lblInfo.Text
                                             CType(f, frmLizenzUpdate_weich).btnInternetUpdate.PerformClick()
                                         End Sub,
                                         Sub(f) CType(f, frmLizenzUpdate_weich).btnOk.PerformClick())
                Assert.True(Lizenz.LizenzDateiAktualisieren(True, Lokal))
                Assert.Equal(2, Fenster.Gesehen.Count)
            End Using
            ' For the 10-day-old file the reminder names 10 days since the last update and 49 days
            ' left.
            Assert.Contains("seit 10 Tagen", Info)
            Assert.Contains("in 49 Tagen", Info)
            Assert.Equal("alt", File.ReadAllText(Lokal))

            ' Past 60 days the call returns False without showing any window.
            LokaleDatei(61)
            Using Fenster As New Dialoge()
                Assert.False(Lizenz.LizenzDateiAktualisieren(True, Lokal))
                Assert.Empty(Fenster.Gesehen)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Lizenz_wird_nur_heruntergeladen_wenn_faellig_und_erlaubt()
        Using Server As New StandIn("Downloadserver", 443, Ordner)
            File.WriteAllText(AufDemServer, "neu")
            LokaleDatei(10)
            ' A 10-day-old file within a 30-day interval is not due, so nothing is fetched and the
            ' local text stays.
            Lizenz.InternetUpdateIntervall = 30
            Assert.True(Lizenz.LizenzDateiAktualisieren(True, Lokal))
            Assert.Equal("alt", File.ReadAllText(Lokal))
            ' With a 5-day interval the file is due, but while internet updates are disabled
            ' nothing is fetched.
            Lizenz.InternetUpdateIntervall = 5
            Lizenz.IstInternetUpdateDeaktiviert = True
            Assert.True(Lizenz.LizenzDateiAktualisieren(True, Lokal))
            Assert.Equal("alt", File.ReadAllText(Lokal))
            Lizenz.IstInternetUpdateDeaktiviert = False
            Assert.True(Lizenz.LizenzDateiAktualisieren(True, Lokal))
            Assert.Equal("neu", File.ReadAllText(Lokal))
        End Using

        ' The device id is a Zusatzsoftlock, so updating is allowed until that id also appears in
        ' ZusatzSoftlocksOhneInternetUpdate.
        Dim Softlock As New XMLErweiterung With {.Produkt = eProdukt.GEORG, .Identifikation = "Haupt", .HardlockArt = HardlockArtEnum.Softlock}
        Softlock.DeviceID_bei_Softlockerstellung = "Zusatz"
        Softlock.Zusatzsoftlocks.Add("Zusatz")
        Assert.True(Softlock.getDarfLizenzImInternetAktualisiertWerden())
        Softlock.ZusatzSoftlocksOhneInternetUpdate.Add("Zusatz")
        Assert.False(Softlock.getDarfLizenzImInternetAktualisiertWerden())
    End Sub

End Class
