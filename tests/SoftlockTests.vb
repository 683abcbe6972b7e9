Imports System.IO
Imports System.Text.RegularExpressions
Imports Ixritra.XML.Erweiterung.XMLErweiterung

Public Class SoftlockTests

    ''' <summary>
    ''' Fills in identification and sender address and presses send; it serves as a Dialoge answer.
    ''' </summary>
    Private Shared Sub Senden(Fenster As Form)
        Dim Dialog As frmSoftlockVersenden = CType(Fenster, frmSoftlockVersenden)
        Dialog.txtIdentifikation.Text = "PC-Test"
        Dialog.txtEMail.Text = "kunde@buero.example"
        Dialog.cmdSoftlock.PerformClick()
    End Sub

    <Fact>
    Public Sub Neuer_Softlock_Key_wird_erzeugt_gespeichert_und_per_Mail_angefordert()
        Dim Lizenz As New XMLErweiterung With {.Produkt = eProdukt.GEO8}
        ' An empty device id means a new key is made when the dialog sends.
        Lizenz.DeviceID_bei_Softlockerstellung = ""
        ' Softlock.gid and the Post folder are resolved against the current directory, so both
        ' land in a fresh temp folder.
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
        Dim Post As String = Directory.CreateDirectory("Post").FullName
        Using Mailserver As New StandIn("Mailserver", 587, Post)
            ' A blank identification is refused with a message and no mail, and Senden then
            ' completes the dialog.
            Using Fenster As New Dialoge(Sub(f)
                                             CType(f, frmSoftlockVersenden).txtIdentifikation.Text = " "
                                             CType(f, frmSoftlockVersenden).cmdSoftlock.PerformClick()
                                             Assert.Empty(Directory.GetFiles(Post))
                                             Senden(f)
                                         End Sub), Dialog As New frmSoftlockVersenden("Büro", True)
                ' True gives the headings for making a new key, and False (below) gives those for
                ' a required one.
                Assert.Equal(("Neuen Softlock-Key erstellen", "Abbrechen"), (Dialog.lbÜberschrift.Text, Dialog.cmdIgnorieren.Text))
                Assert.Equal(DialogResult.OK, Dialog.ShowDialog())
                ' Gesehen(0) is the dialog itself, and Gesehen(1) is the message box it opened.
                Assert.StartsWith("Bitte geben Sie eine Identifikationsmöglichkeit an", Fenster.Gesehen(1))
            End Using
            Dim Id As String = Lizenz.DeviceID_bei_Softlockerstellung
            ' Sending stores the new id on the licence and writes it to Softlock.gid with the
            ' upper-case computer name.
            Assert.Equal({Id, My.Computer.Name.ToUpper()}, File.ReadAllLines("Softlock.gid"))
            Dim Mail As String = File.ReadAllText(Directory.GetFiles(Post).Single())
            Assert.Contains("From: kunde@buero.example", Mail)
            Assert.Contains("filename=Softlock.gid", Mail)
            ' Picks each Base64 block that lies between a blank line and the next MIME boundary;
            ' the last one is the attachment.
            Dim Teile As List(Of Byte()) = (From Teil As Match In Regex.Matches(Mail, "\r\n\r\n([A-Za-z0-9+/=\r\n]+?)\r\n\r\n--") Select Convert.FromBase64String(Teil.Groups(1).Value)).ToList()
            Assert.Contains("Identifikation: PC-Test", Mail & Text.Encoding.UTF8.GetString(Teile.First())) ' the body is sent as text or in Base64
            Assert.Equal(File.ReadAllBytes("Softlock.gid"), Teile.Last())

            Using Fenster As New Dialoge(AddressOf Senden), Dialog As New frmSoftlockVersenden("Büro", False)
                Assert.Equal(("Neuer Softlock-Key erforderlich!", "Ignorieren"), (Dialog.lbÜberschrift.Text, Dialog.cmdIgnorieren.Text))
                Assert.Equal(DialogResult.OK, Dialog.ShowDialog())
            End Using
            ' A second request keeps the id already on file.
            Assert.Equal(Id, File.ReadAllLines("Softlock.gid")(0))
        End Using

        ' The mail server has stopped by now, so sending fails with an error message.
        Dim BliebOffen As Boolean
        Using Fenster As New Dialoge(Sub(f)
                                         Senden(f)
                                         BliebOffen = f.Visible
                                         CType(f, frmSoftlockVersenden).cmdIgnorieren.PerformClick()
                                     End Sub), Dialog As New frmSoftlockVersenden("Büro", False)
            Assert.Equal(DialogResult.Cancel, Dialog.ShowDialog())
            Assert.StartsWith("Fehler beim Versenden der EMail!", Fenster.Gesehen(1))
        End Using
        ' The dialog stayed visible after the failed send, and Ignorieren then ended it with
        ' Cancel.
        Assert.True(BliebOffen)
    End Sub

    <Fact>
    Public Sub Softlock_gilt_fuer_die_gespeicherte_Id_oder_einen_Zusatzsoftlock_Ohne_Hardlock_immer()
        Dim Lizenz As New XMLErweiterung With {.Produkt = eProdukt.GEORG, .Identifikation = "Id-1", .HardlockArt = HardlockArtEnum.Softlock}
        Lizenz.DeviceID_bei_Softlockerstellung = "Id-1"
        ' A softlock is valid when the stored device id equals Identifikation or is listed in
        ' Zusatzsoftlocks.
        Assert.True(Lizenz.IstGültigeLizenz(True))
        Lizenz.DeviceID_bei_Softlockerstellung = "Id-2"
        Assert.False(Lizenz.IstGültigeLizenz(True))
        Lizenz.Zusatzsoftlocks.Add("Id-2")
        Assert.True(Lizenz.IstGültigeLizenz(True))
        Dim Ohne As New XMLErweiterung With {.Identifikation = "Id-3", .HardlockArt = HardlockArtEnum.Ohne}
        ' With HardlockArt Ohne the licence is valid with no device id set.
        Assert.True(Ohne.IstGültigeLizenz(True))
    End Sub

End Class
