Imports System.IO
Imports Ixritra.XML.Erweiterung.XMLErweiterung

Public Class HardlockWaechterTests

    ''' <summary>
    ''' Wurzel and Konfiguration come from Umgebung, so the service is taken from the net48 build
    ''' output of the same configuration as this test assembly.
    ''' </summary>
    Private Shared ReadOnly Dienst As String = Path.Combine(Wurzel, "003_IxritraUSBHardlockServerDienst", "src", "bin", Konfiguration, "net48", "Ixritra USB Hardlock Server Dienst.exe")

    <Fact>
    Public Sub Dienst_unter_mono_service_meldet_Adresse_zaehlt_Plaetze_und_schliesst_Port()
        Dim Lizenz As New XMLErweiterung With {.Produkt = eProdukt.GEO8, .Identifikation = "Server-Softlock", .HardlockArt = HardlockArtEnum.GSServerSideSoftlock}
        Lizenz.DeviceID_bei_Softlockerstellung = "Server-Softlock"
        ' A fresh temp path for mono-service's lock file, where the daemon's process id is
        ' written; the Finally block hands its contents to kill.
        Dim Sperrdatei As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Dim Dienstprozess As Process = Process.Start("mono", "/usr/lib/mono/4.5/mono-service.exe -l:" & Sperrdatei & " -d:" & Path.GetTempPath() & " """ & Dienst & """")
        Try
            ' The service starts in the background, so nothing talks to it until port 6045 accepts
            ' connections, waiting at most 60 seconds.
            Assert.True(Warten(Function() PortOffen(6045), 60))
            ' the address the service broadcasts, and the one a client's INI file names
            Assert.Equal(My.Computer.Name & ":6045", New USBHardlockWaechter With {.INIPfad = "-"}.getHardlockServerAdresse())
            ' A throwaway INI whose GsUsbHlw entry points the licence check at the loopback
            ' address of the running service.
            Dim Ini As String = Path.GetTempFileName()
            File.WriteAllText(Ini, "[GsUsbHlw]" & vbCrLf & "GsUsbHlw=127.0.0.1:6045")
            Assert.True(Lizenz.IstGültigeLizenz(False, False, Ini))

            ' A TCP remoting proxy, so each call below runs in the service process and the places
            ' counted are the service's own.
            Dim Wächter = CType(Activator.GetObject(GetType(USBHardlockWaechter), "tcp://127.0.0.1:6045/USBHardlockWaechter.rem"), USBHardlockWaechter)
            Dim A As Guid = Guid.NewGuid(), B As Guid = Guid.NewGuid()
            ' With one GEO place, A takes it and B is refused; A's repeated login only extends the
            ' place it already holds.
            Assert.Equal(USBHardlockWaechter.eLogin.Eingeloggt, Wächter.Hardlock_Login(A, "PC-A|Büro", eSoftware.GEO, 1))
            Assert.Equal(USBHardlockWaechter.eLogin.KeineFreieLizenz, Wächter.Hardlock_Login(B, "PC-B|Büro", eSoftware.GEO, 1))
            Assert.Equal(USBHardlockWaechter.eLogin.LoginVerlängert, Wächter.Hardlock_Login(A, "PC-A|Büro", eSoftware.GEO, 1))
            ' Only the part before the pipe is kept as the computer name.
            Assert.Equal("PC-A", Wächter.getHardlockLogins(eSoftware.GEO).Single().Computername)
            Using Fenster As New frmZeigeAktiveLizenzen(Wächter)
                Fenster.Show()
                ' Warten pumps messages with DoEvents, which lets the form fill its label while
                ' the test thread waits.
                Assert.True(Warten(Function() Fenster.lblAktiv.Text.Contains("PC-A"), 10))
            End Using
            Assert.True(Wächter.Hardlock_Logout(A))
            Assert.Equal(USBHardlockWaechter.eLogin.Eingeloggt, Wächter.Hardlock_Login(B, "PC-B|Büro", eSoftware.GEO, 1))
        Finally
            ' This runs even after a failed assertion, so the service does not stay behind holding
            ' port 6045.
            Process.Start("kill", File.ReadAllText(Sperrdatei).Trim()).WaitForExit()
            Dienstprozess.WaitForExit(20000)
        End Try
        Assert.False(PortOffen(6045))
    End Sub

    <Fact>
    Public Sub Anmeldungen_verfallen_nach_einer_Minute_und_zaehlen_je_Buero()
        ' The shared list of active logins is emptied so that entries from other tests take no
        ' place; the assembly disables parallel test runs.
        Konstanten.AktiveLizenzen.Clear()
        Dim Wächter As New USBHardlockWaechter
        Dim A As Guid = Guid.NewGuid(), B As Guid = Guid.NewGuid()
        Assert.Equal(USBHardlockWaechter.eLogin.Eingeloggt, Wächter.Hardlock_Login(A, "PC-A|Büro", eSoftware.GEO, 1))
        ' The same computer under another office gets a place of its own, so places are counted
        ' per office.
        Assert.Equal(USBHardlockWaechter.eLogin.Eingeloggt, Wächter.Hardlock_Login(Guid.NewGuid(), "PC-A|Anderes Büro", eSoftware.GEO, 1))
        Assert.Equal(USBHardlockWaechter.eLogin.KeineFreieLizenz, Wächter.Hardlock_Login(B, "PC-B|Büro", eSoftware.GEO, 1))
        ' Backdating A's login by one minute makes it lapse, which frees the single place for B.
        Konstanten.AktiveLizenzen.First(Function(x) x.ID = A).Datum = Now.AddMinutes(-1)
        Assert.Equal(USBHardlockWaechter.eLogin.Eingeloggt, Wächter.Hardlock_Login(B, "PC-B|Büro", eSoftware.GEO, 1))
    End Sub

End Class
