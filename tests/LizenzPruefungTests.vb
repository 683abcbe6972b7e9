Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports Ixritra.XML.Erweiterung.Klassen.Verschlüsselung
Imports Ixritra.XML.Erweiterung.XMLErweiterung

''' <summary>
''' Licences can't be made here: each check refuses what a key of the run's own signs.
''' </summary>
Public Class LizenzPruefungTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own empty folder.
    ''' </summary>
    Private ReadOnly Ordner As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
    ''' <summary>
    ''' A key made for this run, so whatever it signs must be refused by the checks below.
    ''' </summary>
    Private ReadOnly FremderSchlüssel As New RSACryptoServiceProvider(1024)

    <Fact>
    Public Sub Selbst_signierte_und_V1_Lizenzen_werden_abgewiesen()
        Dim Lizenz As New XMLErweiterung With {.Büroname = "Büro", .HardlockArt = HardlockArtEnum.Ohne}
        Lizenz.Produkt_GEO.GeoINT.Anzahl = 5
        Dim Daten As Byte() = Lizenz.getBytes()
        ' The gslic layout: a Lizenz line and a Signatur line, each in Base64, with the signature
        ' over the raw licence bytes.
        Dim Gslic As Byte() = Encoding.UTF8.GetBytes("Lizenz=" & Convert.ToBase64String(Daten) & vbCrLf & "Signatur=" & Convert.ToBase64String(FremderSchlüssel.SignData(Daten, "SHA1")) & vbCrLf)
        ' Laden gives Nothing when the signature does not verify with the key it checks against.
        Assert.Null(XMLErweiterung.Laden(Gslic))
        File.WriteAllBytes(Path.Combine(Ordner, "Geo.gslic"), Gslic)
        ' Read from the folder, the same file makes the wrapper stop with a NullReferenceException
        ' instead of yielding a licence.
        Assert.Throws(Of NullReferenceException)(Function() New Geo8Lizenzwrapper(Ordner, Ordner, Ordner))

        File.WriteAllBytes(Path.Combine(Ordner, "Geo.gslic"), Daten) ' V1: the maker's certificate is a blank placeholder
        Assert.ThrowsAny(Of ArgumentException)(Function() New Geo8Lizenzwrapper(Ordner, Ordner, Ordner))
    End Sub

    <Fact>
    Public Sub Lizenz_mdb_endet_an_der_Pruefung_des_Startcodes()
        ' An empty Lizenz.mdb is enough for the wrapper to choose the MDB licence type.
        File.WriteAllText(Path.Combine(Ordner, "Lizenz.mdb"), "")
        Dim Wrapper As New Geo8Lizenzwrapper(Ordner, Ordner, Path.Combine(Ordner, "GEO8"))
        Assert.Equal(Geo8Lizenzwrapper.eLizenztyp.MDB, Wrapper.Lizenztyp)
        Assert.NotEqual(89000, Wrapper.StartTimo)
        ' The start code check fails for this file, so no hardlock login follows.
        Assert.False(Wrapper.Hardlock_Login())

        ' A late-bound COM object; with a missing database it returns False after exactly one
        ' message box.
        Dim Geo7 As Object = CreateObject("Geo7Interop_NET.Geo7Interop")
        Using Fenster As New Dialoge()
            Assert.False(Geo7.InitGeo7(Path.Combine(Ordner, "fehlt.mdb")))
            Assert.StartsWith("erforderliche Datei nicht vorhanden:", Fenster.Gesehen.Single())
        End Using
    End Sub

    <Fact>
    Public Sub Fremd_signierte_Werte_und_Blacklists_gelten_nicht()
        Dim Signiert As Byte() = Signaturen.getAlsGSSignatur(FremderSchlüssel.ToXmlString(True), {1, 2, 3})
        ' Neither a value signed with the run's key nor an unsigned Wert line yields a value.
        Assert.Null(Signaturen.getWertMitSignaturÜberprüfung(Signiert))
        Assert.Null(Signaturen.getWertMitSignaturÜberprüfung(Encoding.UTF8.GetBytes("Wert=AQID" & vbCrLf)))

        Dim Lizenz As New XMLErweiterung With {.Büroname = "Büro", .Produkt = eProdukt.GEO8}
        Dim Blacklist As String = Path.Combine(Application.StartupPath, "Ixritra.XML.Erweiterung.sgn")
        ' The licence counts as blacklisted both without the list file and with a list signed by
        ' the run's key that names another office.
        Assert.True(Lizenz.istLizenzBlackListed())
        Try
            File.WriteAllBytes(Blacklist, Signaturen.getAlsGSSignatur(FremderSchlüssel.ToXmlString(True), Encoding.UTF8.GetBytes("Anderes Büro;;6;;;")))
            Assert.True(Lizenz.istLizenzBlackListed())
        Finally
            ' The file sits in the startup folder, shared by all tests, so it is deleted even
            ' after a failure.
            File.Delete(Blacklist)
        End Try
    End Sub

    <Fact>
    Public Sub Aladdin_Hardlock_zeigt_seine_Meldung()
        Dim Text As String = ""
        ' The answer reads the label and then presses Beenden, which ends ShowDialog so the test
        ' can go on.
        Using Fenster As New Dialoge(Sub(f)
                                         Text = CType(f, frmAladinHardlockMeldung).Label1.Text
                                         CType(f, frmAladinHardlockMeldung).btnBeenden.PerformClick()
                                     End Sub), Meldung As New frmAladinHardlockMeldung("Büro")
            Meldung.ShowDialog()
        End Using
        Assert.StartsWith("Ihr verwendeter Aladdin-Hardlock wird nicht mehr unterstützt.", Text)
    End Sub

End Class
