Imports Ixritra.XML.Erweiterung.XMLErweiterung
Imports System.IO
Imports System.Net
Imports System.Management
Imports System.Timers
Imports System.Windows.Forms

''' <summary>
''' Wraps two license sources behind one interface: an XML license loaded from Geo.gslic in the GEO8
''' license folder, or, when that file is absent, a Lizenz.mdb license read through
''' Geo7XD2clsLizenzMan from the Geo7 parameter folder. The constructor picks the source, and each
''' property and query then branches on which of MDBLizenz or IxritraLizenz is set, checking MDB
''' first. The intended order is to construct, optionally refresh the gslic file with
''' LizenzDateiAktualisieren, call Hardlock_Login, and finally call Hardlock_Logout. For network
''' hardlocks, a successful login starts a one-minute timer that renews the client seat until logout
''' clears LOGIN. Progress is appended to a log file in the temp folder, and each new instance
''' recreates that file.
''' </summary>
Public Class Geo8Lizenzwrapper

    ''' <summary>
    ''' Trace file in the user's temp folder. The constructor deletes it, so it only holds the log
    ''' of the latest instance.
    ''' </summary>
    Private ReadOnly LogDatei As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "GEO8_USB_Hardlock_Login.txt")
    ''' <summary>
    ''' The default value is replaced in the constructor by a fresh random GUID. That GUID
    ''' identifies this running client to the hardlock watcher at login, at each renewal and at
    ''' logout.
    ''' </summary>
    Private ReadOnly ClientSN As Guid = New Guid()
    ''' <summary>
    ''' Set only when no Geo.gslic exists and Lizenz.mdb does. While it is non-Nothing it takes
    ''' precedence over IxritraLizenz in every branching member.
    ''' </summary>
    Dim MDBLizenz As Geo7XD2clsLizenzMan = Nothing
    ''' <summary>
    ''' Parsed gslic license. LizenzDateiAktualisieren replaces it with the newly downloaded license
    ''' after a successful update.
    ''' </summary>
    Dim IxritraLizenz As XMLErweiterung = Nothing
    ''' <summary>
    ''' Path of the license file that was last checked. When neither file exists it is left pointing
    ''' at the absent Lizenz.mdb path. ProxyErmitteln and Hardlock_Login derive the folders of
    ''' Proxy.ini and GsUsbHlw.ini from it.
    ''' </summary>
    Dim Lizenzdatei As String = String.Empty
    ''' <summary>
    ''' Created only by Hardlock_Login in the MDB case. Hardlock_Logout relies on that earlier call
    ''' to have set it.
    ''' </summary>
    Private _Geo7Hardlock As Geo7Interop = Nothing

    ''' <summary>
    ''' Keep-alive timer for network hardlock logins. It is created only after a successful watcher
    ''' login, and the Elapsed handler restarts it after each tick.
    ''' </summary>
    Private WithEvents tmrUSBAlive As System.Timers.Timer
    ''' <summary>
    ''' True while a hardlock login is considered active. The Elapsed handler only restarts the
    ''' timer while this is True, so setting it to False ends the renewals.
    ''' </summary>
    Private LOGIN As Boolean = False

    Public ReadOnly Property Ixritra_LIC As XMLErweiterung
        Get
            Return IxritraLizenz
        End Get
    End Property

    ''' <summary>
    ''' Stays -1 when no license file is found. Otherwise the constructor fills it, either with a
    ''' fixed value for gslic or with the result of MDBLizenz.Start for MDB.
    ''' </summary>
    Private _StartTimo As Integer = -1
    Public ReadOnly Property StartTimo As Integer
        Get
            Return Me._StartTimo
        End Get
    End Property

    Public Sub New(Geo7ParameterOrdner As String, Geo7ProgrammOrdner As String, Geo8LizenzOrdner As String)
        ' Starting each instance with an empty log keeps the parameter and login lines below from
        ' mixing with earlier runs.
        If File.Exists(LogDatei) Then File.Delete(LogDatei)

        Log("Geo7ParameterOrdner:" + Geo7ParameterOrdner + vbNewLine)
        Log("Geo7ProgrammOrdner:" + Geo7ProgrammOrdner + vbNewLine)
        Log("Geo8LizenzOrdner:" + Geo8LizenzOrdner + vbNewLine)

        ' A new GUID per instance, so two program instances on the same computer log in to the
        ' watcher as separate clients.
        ClientSN = System.Guid.NewGuid
        Log("ClientSN:" + ClientSN.ToString + vbNewLine)

        ' The folder must exist before the gslic lookup, and later before Lizenz.ini, GsUsbHlw.ini
        ' and downloaded licenses can be written next to the license file.
        If Directory.Exists(Geo8LizenzOrdner) = False Then Directory.CreateDirectory(Geo8LizenzOrdner)

        'schau im Geo8Lizenzverzeichnis im Benutzerprofil nach gsLisc
        Lizenzdatei = System.IO.Path.Combine(Geo8LizenzOrdner, "Geo.gslic")
        ' The gslic license is preferred; the Geo7 MDB license is only consulted when Geo.gslic is
        ' missing.
        If File.Exists(Lizenzdatei) Then
            Log("Lizenzdatei:" + Lizenzdatei + vbNewLine)
            ' Laden, taken from the imported XMLErweiterung module, turns the raw file bytes into
            ' the license object that the rest of the class queries.
            Me.IxritraLizenz = Laden(File.ReadAllBytes(Lizenzdatei))
            Dim ProjektLizenzDatei As String = Path.GetDirectoryName(Lizenzdatei)
            ProjektLizenzDatei = Path.Combine(ProjektLizenzDatei, "Lizenz.ini")
            ' Writes license information into Lizenz.ini beside the gslic file, so that file is
            ' refreshed on every construction with a gslic license.
            IxritraLizenz.SchreibeInfoConfig(ProjektLizenzDatei)
            ' A fixed start value for the gslic case, in place of the Start("Timo") result used
            ' for MDB.
            _StartTimo = 89000
        Else
            'schau im Geo7 nach
            Lizenzdatei = Path.Combine(Geo7ParameterOrdner, "Lizenz.mdb")
            If File.Exists(Lizenzdatei) Then
                Log("Lizenzdatei:" + Lizenzdatei + vbNewLine)
                Try
                    ' An exception from the constructor is swallowed here. MDBLizenz then stays
                    ' Nothing when the next line runs.
                    Me.MDBLizenz = New Geo7XD2clsLizenzMan
                Catch ex As Exception
                End Try
                Me.MDBLizenz.dnLizenz = Lizenzdatei
                ' The MDB license manager reports its start value through Start("Timo"), which is
                ' exposed through StartTimo.
                _StartTimo = Me.MDBLizenz.Start("Timo")
            Else
                ' Neither file exists, so both license fields stay Nothing. Lizenztyp then reports
                ' unbekannt, and most members return their empty defaults or False.
                Log("Lizenzdatei: -keine-" + vbNewLine)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the MDB license supplies an update limit, from entry "UL". For gslic or no license the
    ''' result is DateTime.MinValue.
    ''' </summary>
    Public ReadOnly Property UpdateLimit As Date
        Get
            If Me.MDBLizenz IsNot Nothing Then
                Dim Wert As String = MDBLizenz.Eintrag("UL")
                ' IsDate guards CDate, so an empty or malformed entry gives MinValue instead of an
                ' exception.
                If IsDate(Wert) Then
                    Return CDate(Wert)
                Else
                    Return DateTime.MinValue
                End If
            Else
                Return DateTime.MinValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' The office name comes from MDB entry "B2" or from the gslic Büroname, and is Nothing when
    ''' there is no license.
    ''' </summary>
    Public ReadOnly Property Bueroname As String
        Get
            If Me.MDBLizenz IsNot Nothing Then
                Return MDBLizenz.Eintrag("B2")
            ElseIf Me.IxritraLizenz IsNot Nothing Then
                Return IxritraLizenz.Büroname
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' With no license of either kind, a fixed default text is returned instead of Nothing.
    ''' </summary>
    Public ReadOnly Property Adresse As String
        Get
            If Me.MDBLizenz IsNot Nothing Then
                Return MDBLizenz.getZPar("Adresse")
            ElseIf Me.IxritraLizenz IsNot Nothing Then
                Return IxritraLizenz.Kundenadresse()
            Else
                Return "www.lizenz-vertrieb.example"
            End If
        End Get
    End Property

    ''' <summary>
    ''' For MDB the demo limit is entry "DL". For gslic it is the Grundmodul expiry date. MinValue
    ''' means that no usable limit applies.
    ''' </summary>
    Public ReadOnly Property Demolimit As Date
        Get
            If Me.MDBLizenz IsNot Nothing Then
                Dim Wert As String = MDBLizenz.Eintrag("DL")
                If IsDate(Wert) Then
                    Return CDate(Wert)
                Else
                    Return DateTime.MinValue
                End If
            ElseIf Me.IxritraLizenz IsNot Nothing Then
                ' Only an expiry strictly between MinValue and MaxValue counts as a limit. For
                ' example, a Grundmodul with GültigBis = DateTime.MaxValue is reported as
                ' MinValue, the same as no limit at all.
                If IxritraLizenz.Produkt_GEO.Grundmodul.GültigBis > DateTime.MinValue And IxritraLizenz.Produkt_GEO.Grundmodul.GültigBis < DateTime.MaxValue Then
                    Return IxritraLizenz.Produkt_GEO.Grundmodul.GültigBis
                Else
                    Return DateTime.MinValue
                End If
            Else
                Return DateTime.MinValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' For MDB the lookup is delegated to Modul_DemoLimit. For gslic each eModul value maps to the
    ''' GültigBis of the matching Produkt_GEO module, sometimes under a different name
    ''' (Abbildungstrafo to Meridian_Trafo, Homogenisierung_Systra to Homogenisierung).
    ''' </summary>
    Public Function ModulDemolimit(Modul As eModul) As Date
        If Me.MDBLizenz IsNot Nothing Then
            Return MDBLizenz.Modul_DemoLimit(Modul)
        ElseIf Me.IxritraLizenz IsNot Nothing Then
            Select Case Modul
                Case eModul.GEOINT
                    Return IxritraLizenz.Produkt_GEO.GeoINT.GültigBis
                Case eModul.Plot
                    Return IxritraLizenz.Produkt_GEO.PLOT.GültigBis
                Case eModul.EDBS
                    Return IxritraLizenz.Produkt_GEO.EDBS.GültigBis
                Case eModul.Leica
                    Return IxritraLizenz.Produkt_GEO.Leica.GültigBis
                Case eModul.Zeiss
                    Return IxritraLizenz.Produkt_GEO.Zeiss.GültigBis
                Case eModul.Geodimeter
                    Return IxritraLizenz.Produkt_GEO.Geodimeter.GültigBis
                Case eModul.Topcon
                    Return IxritraLizenz.Produkt_GEO.Topcon.GültigBis
                Case eModul.Sokkia
                    Return IxritraLizenz.Produkt_GEO.Sokkia.GültigBis
                Case eModul.Geograf
                    Return IxritraLizenz.Produkt_GEO.GeoGraf.GültigBis
                Case eModul.DXF
                    Return IxritraLizenz.Produkt_GEO.DXF.GültigBis
                Case eModul.AutoGraf
                    Return IxritraLizenz.Produkt_GEO.Autograf.GültigBis
                Case eModul.Kafka
                    Return IxritraLizenz.Produkt_GEO.Kafka.GültigBis
                Case eModul.SystraSchnittstelle
                    Return IxritraLizenz.Produkt_GEO.Systra.GültigBis
                Case eModul.GIAP
                    Return IxritraLizenz.Produkt_GEO.GIAP.GültigBis
                Case eModul.David
                    Return IxritraLizenz.Produkt_GEO.David.GültigBis
                Case eModul.REB
                    Return IxritraLizenz.Produkt_GEO.REB.GültigBis
                Case eModul.HBV
                    Return IxritraLizenz.Produkt_GEO.HBV.GültigBis
                Case eModul.Nikon
                    Return IxritraLizenz.Produkt_GEO.Nikon.GültigBis
                Case eModul.AutoRISS
                    Return IxritraLizenz.Produkt_GEO.AutoRiss.GültigBis
                Case eModul.Outdoor
                    Return IxritraLizenz.Produkt_GEO.Outdoor.GültigBis
                Case eModul.Leica_LQP
                    Return IxritraLizenz.Produkt_GEO.Leica_LQP.GültigBis
                Case eModul.Kanal
                    Return IxritraLizenz.Produkt_GEO.Kanal.GültigBis
                Case eModul.Abbildungstrafo
                    Return IxritraLizenz.Produkt_GEO.Meridian_Trafo.GültigBis
                Case eModul.GEO_CE
                    Return IxritraLizenz.Produkt_GEO.GEO_CE.GültigBis
                Case eModul.Griffel
                    Return IxritraLizenz.Produkt_GEO.Griffel.GültigBis
                Case eModul.Nivellement
                    Return IxritraLizenz.Produkt_GEO.Nivellement.GültigBis
                Case eModul.Alkis_Punkte
                    Return IxritraLizenz.Produkt_GEO.Alkis_Punkte.GültigBis
                Case eModul.Alkis_Objekt
                    Return IxritraLizenz.Produkt_GEO.AlkisObjekte.GültigBis
                Case eModul.GPS_Protokoll
                    Return IxritraLizenz.Produkt_GEO.GPS_Protokoll.GültigBis
                Case eModul.Xdesy
                    Return IxritraLizenz.Produkt_GEO.Xdesy.GültigBis
                Case eModul.GeoINT_Mobile
                    Return IxritraLizenz.Produkt_GEO.GeoIntMobile.GültigBis
                Case eModul.GrafikPro
                    Return IxritraLizenz.Produkt_GEO.Grafikpro.GültigBis
                Case eModul.Outdoor_GPS
                    Return IxritraLizenz.Produkt_GEO.Outdoor_GPS.GültigBis
                Case eModul.Geomapper
                    Return IxritraLizenz.Produkt_GEO.GeoMapper.GültigBis
                Case eModul.XPAD
                    Return IxritraLizenz.Produkt_GEO.XPAD.GültigBis
                Case eModul.TAROT
                    Return IxritraLizenz.Produkt_GEO.TAROT.GültigBis
                Case eModul.GEOID
                    Return IxritraLizenz.Produkt_GEO.GEOID.GültigBis
                Case eModul.JXL
                    Return IxritraLizenz.Produkt_GEO.JXL.GültigBis
                Case eModul.Homogenisierung_Systra
                    Return IxritraLizenz.Produkt_GEO.Homogenisierung.GültigBis
                Case eModul.FROX
                    Return IxritraLizenz.Produkt_GEO.FROX.GültigBis
                Case eModul.DigiView
                    Return IxritraLizenz.Produkt_GEO.DigiView.GültigBis
                Case eModul.Homogenisierung_Plus
                    Return IxritraLizenz.Produkt_GEO.HomogenisierungPlus.GültigBis
                ' AusgleichungPlus, SystraVoll, SystraSingle and SystraLizAnzahl have no case
                ' above and land here. That breaks into an attached debugger and returns MinValue.
                Case Else
                    Debugger.Break()
                    Return DateTime.MinValue
            End Select
        Else
            Return DateTime.MinValue
        End If
    End Function

    ''' <summary>
    ''' For MDB the check is delegated. For gslic each module's IstGültig(0, True) decides, with the
    ''' exceptions in the cases below. Anything not returned inside the Select falls through to the
    ''' final Return False.
    ''' </summary>
    Public Function ModulLizenziert(Modul As eModul) As Boolean
        If Me.MDBLizenz IsNot Nothing Then
            Return MDBLizenz.ModulLizenziert(Modul)
        ElseIf Me.IxritraLizenz IsNot Nothing Then
            Select Case Modul
                Case eModul.GEOINT
                    Return IxritraLizenz.Produkt_GEO.GeoINT.IstGültig(0, True)
                Case eModul.Plot
                    Return IxritraLizenz.Produkt_GEO.PLOT.IstGültig(0, True)
                Case eModul.EDBS
                    Return IxritraLizenz.Produkt_GEO.EDBS.IstGültig(0, True)
                Case eModul.Leica
                    Return IxritraLizenz.Produkt_GEO.Leica.IstGültig(0, True)
                Case eModul.Zeiss
                    Return IxritraLizenz.Produkt_GEO.Zeiss.IstGültig(0, True)
                Case eModul.Geodimeter
                    Return IxritraLizenz.Produkt_GEO.Geodimeter.IstGültig(0, True)
                Case eModul.Topcon
                    Return IxritraLizenz.Produkt_GEO.Topcon.IstGültig(0, True)
                Case eModul.Sokkia
                    Return IxritraLizenz.Produkt_GEO.Sokkia.IstGültig(0, True)
                Case eModul.Geograf
                    Return IxritraLizenz.Produkt_GEO.GeoGraf.IstGültig(0, True)
                Case eModul.DXF
                    Return IxritraLizenz.Produkt_GEO.DXF.IstGültig(0, True)
                Case eModul.AutoGraf
                    Return IxritraLizenz.Produkt_GEO.Autograf.IstGültig(0, True)
                ' Kafka counts as licensed when either the Kafka module or the AusgleichungPlus
                ' module is valid. If neither is, there is no Return here, and execution leaves
                ' the Select and reaches the final Return False.
                Case eModul.Kafka
                    If IxritraLizenz.Produkt_GEO.Kafka.IstGültig(0, True) Then Return True
                    If IxritraLizenz.Produkt_GEO.AusgleichungPlus.IstGültig(0, True) Then Return True
                Case eModul.SystraSchnittstelle
                    Return IxritraLizenz.Produkt_GEO.Systra.IstGültig(0, True)
                Case eModul.GIAP
                    Return IxritraLizenz.Produkt_GEO.GIAP.IstGültig(0, True)
                Case eModul.David
                    Return IxritraLizenz.Produkt_GEO.David.IstGültig(0, True)
                Case eModul.REB
                    Return IxritraLizenz.Produkt_GEO.REB.IstGültig(0, True)
                Case eModul.HBV
                    Return IxritraLizenz.Produkt_GEO.HBV.IstGültig(0, True)
                Case eModul.Nikon
                    Return IxritraLizenz.Produkt_GEO.Nikon.IstGültig(0, True)
                Case eModul.AutoRISS
                    Return IxritraLizenz.Produkt_GEO.AutoRiss.IstGültig(0, True)
                Case eModul.Outdoor
                    Return IxritraLizenz.Produkt_GEO.Outdoor.IstGültig(0, True)
                Case eModul.Leica_LQP
                    Return IxritraLizenz.Produkt_GEO.Leica_LQP.IstGültig(0, True)
                Case eModul.Kanal
                    Return IxritraLizenz.Produkt_GEO.Kanal.IstGültig(0, True)
                Case eModul.Abbildungstrafo
                    Return IxritraLizenz.Produkt_GEO.Meridian_Trafo.IstGültig(0, True)
                Case eModul.GEO_CE
                    Return IxritraLizenz.Produkt_GEO.GEO_CE.IstGültig(0, True)
                Case eModul.Griffel
                    Return IxritraLizenz.Produkt_GEO.Griffel.IstGültig(0, True)
                Case eModul.Nivellement
                    Return IxritraLizenz.Produkt_GEO.Nivellement.IstGültig(0, True)
                Case eModul.Alkis_Punkte
                    Return IxritraLizenz.Produkt_GEO.Alkis_Punkte.IstGültig(0, True)
                Case eModul.Alkis_Objekt
                    Return IxritraLizenz.Produkt_GEO.AlkisObjekte.IstGültig(0, True)
                Case eModul.GPS_Protokoll
                    Return IxritraLizenz.Produkt_GEO.GPS_Protokoll.IstGültig(0, True)
                Case eModul.Xdesy
                    Return IxritraLizenz.Produkt_GEO.Xdesy.IstGültig(0, True)
                Case eModul.GeoINT_Mobile
                    Return IxritraLizenz.Produkt_GEO.GeoIntMobile.IstGültig(0, True)
                ' GrafikPro is reported as licensed for every gslic license without consulting its
                ' module.
                Case eModul.GrafikPro
                    Return True
                Case eModul.Outdoor_GPS
                    Return IxritraLizenz.Produkt_GEO.Outdoor_GPS.IstGültig(0, True)
                Case eModul.Geomapper
                    Return IxritraLizenz.Produkt_GEO.GeoMapper.IstGültig(0, True)
                Case eModul.AusgleichungPlus
                    Return IxritraLizenz.Produkt_GEO.AusgleichungPlus.IstGültig(0, True)
                ' SystraVoll is answered by the SystraBasis module.
                Case eModul.SystraVoll
                    Return IxritraLizenz.Produkt_GEO.SystraBasis.IstGültig(0, True)
                Case eModul.SystraSingle
                    Return IxritraLizenz.Produkt_GEO.SystraSingle.IstGültig(0, True)
                Case eModul.XPAD
                    Return IxritraLizenz.Produkt_GEO.XPAD.IstGültig(0, True)
                Case eModul.TAROT
                    Return IxritraLizenz.Produkt_GEO.TAROT.IstGültig(0, True)
                Case eModul.GEOID
                    Return IxritraLizenz.Produkt_GEO.GEOID.IstGültig(0, True)
                Case eModul.JXL
                    Return IxritraLizenz.Produkt_GEO.JXL.IstGültig(0, True)
                Case eModul.Homogenisierung_Systra
                    Return IxritraLizenz.Produkt_GEO.Homogenisierung.IstGültig(0, True)
                Case eModul.FROX
                    Return IxritraLizenz.Produkt_GEO.FROX.IstGültig(0, True)
                Case eModul.DigiView
                    Return IxritraLizenz.Produkt_GEO.DigiView.IstGültig(0, True)
                Case eModul.Homogenisierung_Plus
                    Return IxritraLizenz.Produkt_GEO.HomogenisierungPlus.IstGültig(0, True)
                ' SystraLizAnzahl has no case above and ends here, returning False after
                ' Debugger.Break.
                Case Else
                    Debugger.Break()
                    Return False
            End Select
        End If
        Return False
    End Function

    ''' <summary>
    ''' Refreshes the gslic license from the server. It returns False only when a download fails and
    ''' the file is already at least InternetUpdateErrorIntervall days old; every other path returns
    ''' True. MDB and unknown licenses skip the update and return True.
    ''' </summary>
    Public Function LizenzDateiAktualisieren(UpdateIntervallBeachten As Boolean, mitMeldung As Boolean) As Boolean
        If Me.Lizenztyp = eLizenztyp.GSLIC Then
            ' With UpdateIntervallBeachten the file's creation time acts as the time of the last
            ' update. For example, with an interval of 7 days, a file created 3 days ago returns
            ' True without contacting the server. A 10-day-old file is downloaded only if the
            ' license permits internet updates.
            If UpdateIntervallBeachten AndAlso IO.File.Exists(Lizenzdatei) Then
                Dim LizenzletztesErstellungsdatum As Date = File.GetCreationTimeUtc(Lizenzdatei)
                If Now.Subtract(LizenzletztesErstellungsdatum).TotalDays < IxritraLizenz.InternetUpdateIntervall Then
                    Return True
                Else
                    If IxritraLizenz.getDarfLizenzImInternetAktualisiertWerden = False Then Return True
                End If
            End If

            '** Lizenz aktualisieren ***************************************************************************************
            ' 1. Update am Ixritra-Server probieren
            ' 2. Wenn nicht möglich, UpdateLimit checken und ggf. defaultlizenz anlegen.
            IxritraLizenz.Produkt = eProdukt.GEO8
            ' Each pass of the loop makes one download attempt. The loop only repeats when the
            ' user confirms the soft-update dialog.
            Dim LizenzdateiNeu() As Byte
            Do
                ' The proxy from Proxy.ini, or Nothing when there is no such file, is handed to
                ' the download.
                LizenzdateiNeu = IxritraLizenz.LizenzDateiDownloaden(ProxyErmitteln)

                ' A null or zero-length result counts as a failed download, and the existing file
                ' is left untouched.
                If LizenzdateiNeu IsNot Nothing AndAlso LizenzdateiNeu.Length > 0 Then
                    File.WriteAllBytes(Lizenzdatei, LizenzdateiNeu)
                    ' Datei-Erstellungsdatum aktualisieren
                    File.SetCreationTimeUtc(Lizenzdatei, DateTime.UtcNow)
                    Dim NeueLizenz As XMLErweiterung = Laden(LizenzdateiNeu)

                    ' The message compares the new license with the still-current IxritraLizenz.
                    ' For that reason the field is only replaced after the message has been built.
                    If mitMeldung Then
                        Dim Meldung As String
                        Meldung = "Hardlock Art: "
                        ' Hardlock types not listed here, such as GSServerSideSoftlock, leave the
                        ' text after "Hardlock Art: " empty.
                        Select Case NeueLizenz.HardlockArt
                            Case XMLErweiterung.HardlockArtEnum.GsUsbHardlock
                                Meldung += "Ixritra USB HL"
                            Case XMLErweiterung.HardlockArtEnum.Hardlock
                                Meldung += "Aladdin HL"
                            Case XMLErweiterung.HardlockArtEnum.Softlock
                                Meldung += "Ixritra SL"
                            Case XMLErweiterung.HardlockArtEnum.Ohne
                                Meldung += "kein Hardlock"
                        End Select

                        Meldung += vbNewLine
                        Meldung += "Hardlock ID" + vbTab + ": " + NeueLizenz.Identifikation + vbNewLine
                        Meldung += "Büroname" + vbTab + ": " + NeueLizenz.Büroname + vbNewLine
                        Meldung += "---------" + vbNewLine

                        ' Each getModulInfo call adds a line only for a module whose count
                        ' changed, so an update that changes no counts lists no modules.
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Grundmodul, IxritraLizenz.Produkt_GEO.Grundmodul, "GEO8 Grundmodul")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Alkis_Punkte, IxritraLizenz.Produkt_GEO.Alkis_Punkte, "GEO8 ALKIS Punkte")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.AlkisObjekte, IxritraLizenz.Produkt_GEO.AlkisObjekte, "GEO8 ALKIS Objekte")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Autograf, IxritraLizenz.Produkt_GEO.Autograf, "GEO8 Autograf")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.AutoRiss, IxritraLizenz.Produkt_GEO.AutoRiss, "GEO8 Autoriss")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.David, IxritraLizenz.Produkt_GEO.David, "GEO8 David")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.DXF, IxritraLizenz.Produkt_GEO.DXF, "GEO8 ALKIS DXF")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.EDBS, IxritraLizenz.Produkt_GEO.EDBS, "GEO8 EDBS")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.GEO_CE, IxritraLizenz.Produkt_GEO.GEO_CE, "GEO8 GEO_CE")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Geodimeter, IxritraLizenz.Produkt_GEO.Geodimeter, "GEO8 Geodimeter")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.GeoGraf, IxritraLizenz.Produkt_GEO.GeoGraf, "GEO8 GeoGraf")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.GeoINT, IxritraLizenz.Produkt_GEO.GeoINT, "GEO8 GeoINT")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.GeoIntMobile, IxritraLizenz.Produkt_GEO.GeoIntMobile, "GEO8 GeoIntMobile")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.GIAP, IxritraLizenz.Produkt_GEO.GIAP, "GEO8 GIAP")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.GPS_Protokoll, IxritraLizenz.Produkt_GEO.GPS_Protokoll, "GEO8 GPS-Protokoll")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Grafikpro, IxritraLizenz.Produkt_GEO.Grafikpro, "GEO8 Grafikpro")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Griffel, IxritraLizenz.Produkt_GEO.Griffel, "GEO8 Griffel")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.HBV, IxritraLizenz.Produkt_GEO.HBV, "GEO8 HBV")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Kafka, IxritraLizenz.Produkt_GEO.Kafka, "GEO8 Kafka")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Kanal, IxritraLizenz.Produkt_GEO.Kanal, "GEO8 Kanal")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Leica, IxritraLizenz.Produkt_GEO.Leica, "GEO8 Leica")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Leica_LQP, IxritraLizenz.Produkt_GEO.Leica_LQP, "GEO8 Leica-LQP")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Meridian_Trafo, IxritraLizenz.Produkt_GEO.Meridian_Trafo, "GEO8 Meridian-Trafo")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Nikon, IxritraLizenz.Produkt_GEO.Nikon, "GEO8 Nikon")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Nivellement, IxritraLizenz.Produkt_GEO.Nivellement, "GEO8 Nivellement")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Outdoor, IxritraLizenz.Produkt_GEO.Outdoor, "GEO8 Outdoor")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.PLOT, IxritraLizenz.Produkt_GEO.PLOT, "GEO8 PLOT")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.REB, IxritraLizenz.Produkt_GEO.REB, "GEO8 REB")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Sokkia, IxritraLizenz.Produkt_GEO.Sokkia, "GEO8 Sokkia")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Systra, IxritraLizenz.Produkt_GEO.Systra, "GEO8 Systra")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Topcon, IxritraLizenz.Produkt_GEO.Topcon, "GEO8 Topcon")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Xdesy, IxritraLizenz.Produkt_GEO.Xdesy, "GEO8 Xdesy")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Zeiss, IxritraLizenz.Produkt_GEO.Zeiss, "GEO8 Zeiss")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.JXL, IxritraLizenz.Produkt_GEO.JXL, "GEO8 JXL")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.XPAD, IxritraLizenz.Produkt_GEO.XPAD, "GEO8 XPAD")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.TAROT, IxritraLizenz.Produkt_GEO.TAROT, "GEO8 TAROT")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.GEOID, IxritraLizenz.Produkt_GEO.GEOID, "GEO8 GEOID")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.Homogenisierung, IxritraLizenz.Produkt_GEO.Homogenisierung, "GEO8 Homogenisierung Systra")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.FROX, IxritraLizenz.Produkt_GEO.FROX, "GEO8 FROX")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.DigiView, IxritraLizenz.Produkt_GEO.DigiView, "GEO8 DigiView")
                        Meldung += getModulInfo(NeueLizenz.Produkt_GEO.HomogenisierungPlus, IxritraLizenz.Produkt_GEO.HomogenisierungPlus, "GEO8 Homogenisierung Plus")
                        MessageBox.Show("Ihre Lizenzen wurden erfolgreich aktualisiert." + vbNewLine + vbNewLine + Meldung, "GEO8", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                    ' From here on every property and Hardlock_Login use the downloaded license
                    ' instead of the one loaded in the constructor.
                    Me.IxritraLizenz = NeueLizenz
                    Return True
                Else
                    ' On a failed download the file's age is measured against the error interval.
                    ' For example, with InternetUpdateErrorIntervall = 30, a 31-day-old file
                    ' returns False, while a 10-day-old file leads to the branch below.
                    Dim LizenzErstelltletztesErstellungsdatum As Date = File.GetCreationTimeUtc(Lizenzdatei)
                    If Date.UtcNow.Subtract(LizenzErstelltletztesErstellungsdatum).TotalDays >= IxritraLizenz.InternetUpdateErrorIntervall Then
                        'Wenn UpdateLimit überschritten, dann kann die Software nicht gestartet werden
                        Return False
                    Else
                        'Wenn UpdateLimit nicht überschritten, dann es weiter probieren
                        If Not UpdateIntervallBeachten Then Exit Do
                        ' Only interactive checks that honour the interval show the dialog, which
                        ' receives the last update time and the error interval minus one. OK
                        ' retries the download; any other result leaves the loop and returns True.
                        Using fg As frmLizenzUpdate_weich = New frmLizenzUpdate_weich(LizenzErstelltletztesErstellungsdatum, IxritraLizenz.InternetUpdateErrorIntervall - 1)
                            If fg.ShowDialog() = DialogResult.OK Then Continue Do
                        End Using
                        Exit Do

                    End If
                End If
            Loop
            '*************************************************************************************************************

            Return True
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Produces a line only when the count differs. For example, old Anzahl 2 and new Anzahl 3 give
    ''' "Bezeichnung, two tabs, ':  3x', a tab, 'Dif.: 1'". A reduction from 3 to 1 shows "Dif.:
    ''' -2".
    ''' </summary>
    Private Function getModulInfo(NeuesModul As LizenzModul, AltesModul As LizenzModul, Bezeichnung As String) As String
        Dim Erg As String = ""
        If NeuesModul.Anzahl - AltesModul.Anzahl <> 0 Then
            Erg = Erg + Bezeichnung + vbTab + vbTab + ":  " & NeuesModul.Anzahl & "x" & vbTab & "Dif.: " & (NeuesModul.Anzahl - AltesModul.Anzahl) & vbNewLine
        End If
        Return Erg
    End Function

    ''' <summary>
    ''' The license type is derived from which field is set, not stored separately. MDB wins over
    ''' GSLIC, matching the order used in the other members.
    ''' </summary>
    Public ReadOnly Property Lizenztyp As eLizenztyp
        Get
            If Me.MDBLizenz IsNot Nothing Then
                Return eLizenztyp.MDB
            ElseIf Me.IxritraLizenz IsNot Nothing Then
                Return eLizenztyp.GSLIC
            Else
                Return eLizenztyp.unbekannt
            End If
        End Get
    End Property

    ''' <summary>
    ''' The softlock request form is only shown when the license is invalid. The flag itself is not
    ''' changed, so Hardlock_Login still returns the original result.
    ''' </summary>
    Private Sub NeuenSoftlockbeantragen(ByRef gültig As Boolean)
        If Not gültig Then
            Using Frm As New frmSoftlockVersenden(Me.IxritraLizenz.Büroname, False)
                Frm.ShowDialog()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Logs in according to the license source. MDB goes through Geo7Interop. For gslic the outcome
    ''' depends on HardlockArt: none needed, local softlock check, or hardlock/server check with a
    ''' watcher login. Hardlock types not covered by the branches fall through to False.
    ''' </summary>
    Public Function Hardlock_Login() As Boolean
        Log("Hardlock_Login:" + CStr(Now) + vbNewLine)

        If Me.MDBLizenz IsNot Nothing Then
            _Geo7Hardlock = New Geo7Interop
            ' For MDB the license file path is passed to InitGeo7, and its result is the login
            ' result.
            Dim Result As Boolean = _Geo7Hardlock.InitGeo7(Lizenzdatei)
            Log("InitGeo7:" & CStr(Result) + vbNewLine)
            Return Result

        ElseIf Me.IxritraLizenz IsNot Nothing Then

            If Me.IxritraLizenz.HardlockArt = XMLErweiterung.HardlockArtEnum.Ohne Then
                Log("HardlockArt: ohne" + vbNewLine)
                Return True
            ElseIf Me.IxritraLizenz.HardlockArt = XMLErweiterung.HardlockArtEnum.Softlock Then
                Log("HardlockArt: Softlock" + vbNewLine)
                ' The softlock is valid or not on its own; no watcher or timer is involved.
                Dim gültig As Boolean = Me.IxritraLizenz.IstGültigeLizenz(True)
                NeuenSoftlockbeantragen(gültig)
                Log("IstGültigeLizenz: " & CStr(gültig) + vbNewLine)
                Return gültig
            ElseIf Me.IxritraLizenz.HardlockArt = XMLErweiterung.HardlockArtEnum.GsUsbHardlock Or Me.IxritraLizenz.HardlockArt = XMLErweiterung.HardlockArtEnum.Hardlock Or Me.IxritraLizenz.HardlockArt = XMLErweiterung.HardlockArtEnum.GSServerSideSoftlock Then
                Log("HardlockArt: GsUsbHardlock;Hardlock;ServerSideSoftlock" + vbNewLine)
                ' The shared GSUSBHLW_Port value is set before the validity check that reads
                ' GsUsbHlw.ini.
                GSUSBHLW_Port = 6046
                Dim GSUSBHLW_PortINI As String = Path.Combine(Path.GetDirectoryName(Lizenzdatei), "GsUsbHlw.ini")
                Log("GsUsbHlwINI: " & GSUSBHLW_PortINI + vbNewLine)
                Dim ProduktHLGefunden As Boolean = False
                ' ProduktHLGefunden is filled by this call and used below as a fallback when there
                ' is no successful watcher login.
                Dim hlgefunden As Boolean = Me.IxritraLizenz.IstGültigeLizenz(False, True, GSUSBHLW_PortINI, ProduktHLGefunden)
                Log("HardlockGefunden: " & CStr(hlgefunden) + vbNewLine)

                If hlgefunden Then
                    ' HardlockWächter starten
                    If Me.IxritraLizenz.AktiverUSBHardlockWächter IsNot Nothing Then
                        Log("AktiverUSBHardlockWächter: " + CStr(True) + vbNewLine)
                        ' Registers this client, identified by ClientSN, with the computer name,
                        ' the office name and the licensed Grundmodul seat count.
                        Dim loginErgebnis As USBHardlockWaechter.eLogin = Me.IxritraLizenz.AktiverUSBHardlockWächter.Hardlock_Login(ClientSN, Me.getComputerUndLizenzName, eSoftware.GEO, Me.IxritraLizenz.Produkt_GEO.Grundmodul.Anzahl)
                        Log("AktiverUSBHardlockWächter.Hardlock_Login: " & CStr(loginErgebnis) + vbNewLine)
                        Select Case loginErgebnis
                            Case USBHardlockWaechter.eLogin.Eingeloggt, USBHardlockWaechter.eLogin.LoginVerlängert
                                ' After a successful login the watcher address is written to
                                ' GsUsbHlw.ini next to the license file, overwriting any earlier
                                ' content.
                                Dim GsUsbHlwInhalt As String = "[GsUsbHlw]" & Environment.NewLine & "GsUsbHlw=" & Me.IxritraLizenz.USBHLAdresse
                                File.WriteAllText(GSUSBHLW_PortINI, GsUsbHlwInhalt)
                                LOGIN = True
                                ' The timer renews the login every 60 seconds. Its first tick
                                ' comes one interval after this call.
                                tmrUSBAlive = New System.Timers.Timer(60000)
                                tmrUSBAlive.Start()
                            ' When no free seat is left, the user is told and the process is
                            ' killed at once, so Hardlock_Login never returns in this case.
                            Case USBHardlockWaechter.eLogin.KeineFreieLizenz
                                MeldungKeineFreieLizenz()
                                Log("Programm wird beendet")
                                System.Diagnostics.Process.GetCurrentProcess().Kill()
                            Case Else
                                LOGIN = False
                        End Select
                    End If
                    ' Without a successful watcher login, the login still succeeds when both the
                    ' hardlock and the product entry on it were found. This covers the case where
                    ' AktiverUSBHardlockWächter is Nothing.
                    If Not LOGIN And hlgefunden And ProduktHLGefunden Then LOGIN = True
                    Log("LOGIN: " & CStr(LOGIN) + vbNewLine)
                    Return LOGIN
                Else
                    ' kein Hardlock gefunden > Programm beenden

                    Return False
                End If
            End If

        Else
            Return False
        End If

        Return False
    End Function

    ''' <summary>
    ''' Only gslic licenses can be blacklisted; MDB and missing licenses always report False.
    ''' </summary>
    Public Function istLizenzBlackListed() As Boolean
        If Me.MDBLizenz IsNot Nothing Then
            Return False
        ElseIf Me.IxritraLizenz IsNot Nothing Then
            Return IxritraLizenz.istLizenzBlackListed
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Releases the login that matches the license source. Exceptions from the release are
    ''' swallowed, so logout always completes.
    ''' </summary>
    Public Sub Hardlock_Logout()
        Log("Hardlock_Logout: " + vbNewLine)

        If Me.MDBLizenz IsNot Nothing Then
            Try
                ' The text "LOGOUT" in place of a file path is how the Geo7 interop is told to log
                ' out.
                _Geo7Hardlock.InitGeo7("LOGOUT")
            Catch ex As Exception
            End Try
        ElseIf Me.IxritraLizenz IsNot Nothing Then
            If Me.IxritraLizenz IsNot Nothing AndAlso Me.IxritraLizenz.AktiverUSBHardlockWächter IsNot Nothing Then
                Try
                    Me.IxritraLizenz.AktiverUSBHardlockWächter.Hardlock_Logout(Me.ClientSN)
                Catch ex As Exception
                End Try
                ' Stopping the timer and clearing LOGIN together ensure that a tick already
                ' running does not restart the timer.
                If tmrUSBAlive IsNot Nothing Then tmrUSBAlive.Stop()
                LOGIN = False
            End If
        End If
    End Sub

    Private Sub MeldungKeineFreieLizenz()
        MessageBox.Show("Keine freie Lizenz gefunden!", "Ixritra Lizenz-Warnung", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Builds the client description sent to the watcher as "computer name|office name".
    ''' </summary>
    Private Function getComputerUndLizenzName() As String

        Dim comment As String = My.Computer.Name + "|" + Me.IxritraLizenz.Büroname
        Return comment

    End Function

    ''' <summary>
    ''' A System.Timers.Timer raises this on a thread-pool thread. The timer is stopped first so
    ''' that a slow renewal cannot overlap the next tick, and it is restarted at the end only while
    ''' LOGIN is still True.
    ''' </summary>
    Private Sub tmrUSBAlive_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles tmrUSBAlive.Elapsed
        Try
            Log("tmrUSBAlive_Elapsed: " & CStr(Now) + vbNewLine)
            tmrUSBAlive.Stop()
            If Me.IxritraLizenz.AktiverUSBHardlockWächter IsNot Nothing Then
                Dim loginErgebnis As USBHardlockWaechter.eLogin = Me.IxritraLizenz.AktiverUSBHardlockWächter.Hardlock_Login(Me.ClientSN, Me.getComputerUndLizenzName, eSoftware.GEO, Me.IxritraLizenz.Produkt_GEO.Grundmodul.Anzahl)
                Log("AktiverUSBHardlockWächter.Hardlock_Login: " & Me.ClientSN.ToString + ": " & CStr(loginErgebnis) & vbNewLine)
                ' The outcome is only reported. None of these results clears LOGIN, so renewals
                ' continue after an error message.
                Select Case loginErgebnis
                    Case USBHardlockWaechter.eLogin.Fehler
                        MessageBox.Show("Fehler bei der Verlängerung der Client-Lizenz!", "Ixritra Lizenz-Warnung", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Case USBHardlockWaechter.eLogin.KeineFreieLizenz
                        MeldungKeineFreieLizenz()
                    Case USBHardlockWaechter.eLogin.LoginKonnteNichtVerlängertWerden
                        MessageBox.Show("Ihr Login konnte aus unbekannten Gründen nicht verlängert werden!", "Ixritra Lizenz-Warnung", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Case USBHardlockWaechter.eLogin.LoginVerlängert
                        Console.WriteLine(CStr(Now) & ": Login verlängert")
                        Log(CStr(Now) & ": Login verlängert" + vbNewLine)
                End Select
            End If
            If LOGIN Then tmrUSBAlive.Start()

        Catch ex As Exception
            ' A failure anywhere above, including in the renewal call, skips the restart, so
            ' renewals stop after a reported exception.
            MessageBox.Show("Fehler bei der Verlängerung der Client-Lizenz!" + vbNewLine + ex.Message, "Ixritra Lizenz-Warnung", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Logging errors are swallowed so that a locked or unwritable temp file never breaks the
    ''' license flow.
    ''' </summary>
    Private Sub Log(Text As String)
        Try
            File.AppendAllText(LogDatei, Text)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows the logins currently registered at the watcher. The watcher may be Nothing for
    ''' licenses without a network hardlock.
    ''' </summary>
    Public Sub ZeigeAngemeldeteLizenzen()
        If Me.IxritraLizenz IsNot Nothing Then
            Dim frm As frmZeigeAktiveLizenzen = New frmZeigeAktiveLizenzen(Me.IxritraLizenz.AktiverUSBHardlockWächter)
            frm.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' The value 99 sets unbekannt apart from the two real sources.
    ''' </summary>
    Public Enum eLizenztyp
        MDB = 0
        GSLIC = 1
        unbekannt = 99
    End Enum

    ''' <summary>
    ''' These numeric values are also what is passed to the MDB license manager in ModulLizenziert
    ''' and ModulDemolimit.
    ''' </summary>
    Public Enum eModul
        GEOINT = 1
        Plot = 2
        EDBS = 3
        Leica = 4
        Zeiss = 5
        Geodimeter = 6
        Topcon = 7
        Sokkia = 8
        Geograf = 9
        DXF = 10
        AutoGraf = 11
        Kafka = 12
        SystraSchnittstelle = 13
        GIAP = 14
        David = 15
        REB = 16
        HBV = 17
        Nikon = 18
        AutoRISS = 19
        Outdoor = 20
        Leica_LQP = 21
        Kanal = 22
        Abbildungstrafo = 23
        GEO_CE = 24
        Griffel = 25
        Nivellement = 26
        Alkis_Punkte = 27
        Alkis_Objekt = 28
        GPS_Protokoll = 29
        Xdesy = 30
        GeoINT_Mobile = 31
        GrafikPro = 32
        Outdoor_GPS = 33
        Geomapper = 34
        AusgleichungPlus = 35
        SystraVoll = 36
        SystraSingle = 37
        SystraLizAnzahl = 38
        XPAD = 39
        TAROT = 40
        GEOID = 41
        JXL = 42
        Homogenisierung_Systra = 43
        FROX = 44
        DigiView = 45
        Homogenisierung_Plus = 46
    End Enum

#Region "WebProxy"
    ''' <summary>
    ''' Reads optional proxy settings from Proxy.ini beside the license file. Without that file the
    ''' result is Nothing.
    ''' </summary>
    Private Function ProxyErmitteln() As WebProxy
        Dim proxy As WebProxy = Nothing
        Dim ProxyINI As String = IO.Path.Combine(IO.Path.GetDirectoryName(Me.Lizenzdatei), "Proxy.ini")
        If IO.File.Exists(ProxyINI) Then
            Dim port As String = GetINIString(ProxyINI, "Proxy", "Port", 80)
            ' A port entry that is not numeric falls back to 80 before Convert.ToInt32 runs.
            If IsNumeric(port) = False Then port = 80
            Dim adresse As String = GetINIString(ProxyINI, "Proxy", "adresse", "")
            Dim userid As String = GetINIString(ProxyINI, "Proxy", "uid", "")
            Dim pwd As String = GetINIString(ProxyINI, "Proxy", "pwd", "")
            ' The "crypto" entry is converted from its INI text to Boolean. When it is set, the
            ' values are stored Base64-encoded and are decoded below.
            Dim crypto As Boolean = GetINIString(ProxyINI, "Proxy", "crypto", 0)
            If crypto Then
                userid = Entschlüsseln(userid)
                pwd = Entschlüsseln(pwd)
                adresse = Entschlüsseln(adresse)
            End If
            proxy = New WebProxy(adresse, Convert.ToInt32(port))
            ' Credentials are attached only when a user id is present; otherwise the proxy is used
            ' without authentication.
            If userid.Length > 0 Then 'Anmeldung über Credentials
                proxy.Credentials = New NetworkCredential(userid, pwd)
            End If
        End If

        Return proxy
    End Function

    ''' <summary>
    ''' Calls the ANSI version of GetPrivateProfileString, which copies at most nSize - 1 characters
    ''' into the supplied string buffer and returns the number copied.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Private Function GetINIString(ByVal INIFile As String, ByVal Section As String, ByVal Key As String, ByVal DefaultWert As String) As String
        Dim Size As Integer
        Dim Worte As String

        ' The 1024-space buffer receives the value. Size is the number of characters written, so
        ' Left cuts off the unused padding, and longer values come back truncated.
        Worte = Space(1024)
        Size = GetPrivateProfileString(Section, Key, DefaultWert, Worte, 1024, INIFile)
        GetINIString = Left(Worte, Size)
    End Function

    ''' <summary>
    ''' Decodes a Base64 string and reads the bytes as ASCII. Input that is not valid Base64 throws
    ''' a FormatException.
    ''' </summary>
    Private Function Entschlüsseln(Input As String) As String
        Return System.Text.Encoding.ASCII.GetString(Convert.FromBase64String(Input))
    End Function
#End Region

End Class
