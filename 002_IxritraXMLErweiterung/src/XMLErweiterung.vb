Option Strict Off
Imports System.Linq
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Text
Imports System.Management
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.ipc
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels.tcp
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Windows.Forms



''' <summary>
''' Loads, checks and stores a serializable license record: owner name, identification, lock type,
''' extra softlock lists, update settings and one LizenzModul entitlement per module property. Laden
''' turns a byte block into an instance: the V2 path checks an RSA/SHA1 signature before
''' deserializing, and the V1 path decrypts and checks a CMS envelope. Laden then points the shared
''' LizenzModul.Lizenz at the result. IstGültigeLizenz compares a hash of Identifikation with the
''' key that SucheLizenzSchlüssel finds in the registry, a remoted or local USB watcher, or the
''' identification itself. The key it accepts drives the update decisions in
''' LizenzDateiAktualisieren. IxritraUsbHardlockSuchenUndStarten must run first, because it sets the
''' shared port, drive, stick ID and watcher that key lookups may use.
''' </summary>
<Serializable()>
Public Class XMLErweiterung


    ''' <summary>
    ''' Certificate that Laden's V1 branch loads from the embedded resource. XMLLesen(bytes) uses it
    ''' as both the added certificate and the decryption certificate. It stays Nothing until that
    ''' branch has run, so the byte overload must only be reached through Laden.
    ''' </summary>
    Private Shared XmlStammElement As System.Security.Cryptography.X509Certificates.X509Certificate2
    ''' <summary>
    ''' Backing field for Identifikation. IstGültigeLizenz hashes this value and compares it with
    ''' the located lock key. It is empty by default, and GenerateHash then hashes Büroname instead.
    ''' </summary>
    Private _Identifikation As String = String.Empty
    Property Identifikation() As String
        Get
            Return _Identifikation
        End Get
        Set(ByVal value As String)
            _Identifikation = value
        End Set
    End Property


    ''' <summary>
    ''' Builds the per-license ID by hashing Büroname with GenerateHash. This ID is the file name
    ''' requested by LizenzDateiDownloaden and the Identifikation line written by
    ''' SchreibeInfoConfig. A blank owner name yields a fixed non-empty German text instead of a
    ''' hash, so the caller's length check does not stop it.
    ''' </summary>
    Function getIdentifikationDerLizenz() As String
        If String.IsNullOrWhiteSpace(Me.Büroname) = False Then
            Return GenerateHash(Me.Büroname)
        Else
            Return "diese Lizenz gibt es nicht"
        End If
    End Function

    ''' <summary>
    ''' Product selector. It chooses the download address, the blacklist rows that match, and the
    ''' registry value name "ID" &amp; CInt(Produkt) that holds the softlock ID. That name uses the
    ''' enum's integer value, so reordering eProdukt would point existing installations at other
    ''' registry values.
    ''' </summary>
    Property Produkt As eProdukt
    Property UpdateLimit_GEORG As DateTime

    ''' <summary>
    ''' Returns one notice line when the module's expiry lies more than 0 and at most Tage days
    ''' ahead; otherwise it returns an empty string. Unset (MinValue), unlimited (MaxValue) and one
    ''' fixed excluded date are skipped. Example: expiry 3.4 days ahead with Tage 10 passes both
    ''' tests; Convert.ToInt32 rounds 3.4 to 3, and adding 1 prints "in 4 Tag(e)".
    ''' </summary>
    Private Function CheckModulAufDemo(Modul As LizenzModul, Bezeichnung As String, Tage As Integer) As String
        Dim res As String = String.Empty
        ' The fixed date literal is parsed by CDate under the current culture.
        If Modul.GültigBis > DateTime.MinValue And Modul.GültigBis < DateTime.MaxValue And Modul.GültigBis <> CDate("25.09.2009") Then
            ' Plain And evaluates both sides, and each Now() call is taken separately, so the
            ' three day counts can differ by a few ticks.
            If Modul.GültigBis.Subtract(Now()).TotalDays <= Tage And _
                Modul.GültigBis.Subtract(Now()).TotalDays > 0 Then
                res = "- " & Bezeichnung & " in " & (Convert.ToInt32(Modul.GültigBis.Subtract(Now()).TotalDays) + 1) & " Tag(e) (bis zum " & Modul.GültigBis.ToShortDateString() & ")" & vbCrLf
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Gathers expiry notices for the next 10 days across all modules. The Georg module's notice is
    ''' placed first, and the loop skips that module by object identity so it is not reported twice.
    ''' </summary>
    Public Function DemoausgabeGEORG() As String
        Dim Tage As Integer = 10
        Dim res As String = CheckModulAufDemo(Me.Georg, Me.Georg.Name, Tage)
        ' Reflection runs every public getter. Module getters call CheckModul and SetName, so
        ' simply listing the modules also fills Nothing fields and rewrites module names.
        For Each PropInfo As PropertyInfo In Me.GetType.GetProperties()
            If PropInfo.CanRead Then
                If PropInfo.PropertyType Is GetType(LizenzModul) Then
                    Dim Modul As LizenzModul = PropInfo.GetValue(Me)
                    If Modul IsNot Nothing Then
                        ' Is compares references. The Georg getter returns the same _Georg object
                        ' each time once CheckModul has filled it, so identity holds here.
                        If Modul Is Me.Georg = False Then
                            res &= CheckModulAufDemo(Modul, Modul.Name, Tage)
                        End If
                    End If
                End If
            End If
        Next
        Return res
    End Function

    ''' <summary>
    ''' Returns every public property value that is currently a LizenzModul. A getter that throws,
    ''' or an indexed property that cannot be read without arguments, is skipped by the empty Catch.
    ''' PRO and ClientServer return the same field, so that module object can appear twice in the
    ''' list.
    ''' </summary>
    Public Function getAlleLizenzModule() As List(Of LizenzModul)
        Dim res As New List(Of LizenzModul)
        For Each P As PropertyInfo In Me.GetType.GetProperties
            Try
                If TypeOf P.GetValue(Me, Nothing) Is LizenzModul Then
                    res.Add(DirectCast(P.GetValue(Me, Nothing), LizenzModul))
                End If
            Catch ex As Exception
            End Try
        Next
        Return res
    End Function

    ''' <summary>
    ''' Turns modules with no expiry into a demo until Bis. A module whose GültigBis is MaxValue
    ''' gets 255 seats and the new date, which makes istDemo True. Modules that already carry an
    ''' expiry are left alone, so calling this again does not extend a running demo.
    ''' </summary>
    Public Sub DemoAusstellen(Bis As Date)
        For Each M As LizenzModul In Me.getAlleLizenzModule
            ' Modules named in istMittwochAusschluß's list are skipped, except the one whose Name
            ' equals the literal compared here.
            If M.istMittwochAusschluß = False OrElse M.Name = "GEORG.NET" Then
                If M.GültigBis = Date.MaxValue Then
                    M.Anzahl = 255
                    M.GültigBis = Bis
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Refreshes the license file on disk and returns False only when it is both stale and cannot
    ''' be downloaded. With UpdateIntervallBeachten, an existing file younger than
    ''' InternetUpdateIntervall days, or a license that may not be updated, returns True with no
    ''' network access. Otherwise the file is downloaded and written, and its creation time becomes
    ''' the new age reference.
    ''' </summary>
    Public Function LizenzDateiAktualisieren(UpdateIntervallBeachten As Boolean, PfadZurLizenzDatei As String, Optional Proxy As IWebProxy = Nothing) As Boolean
        If UpdateIntervallBeachten AndAlso File.Exists(PfadZurLizenzDatei) Then
            Dim ZeitpunktDesErstellens As Date = File.GetCreationTimeUtc(PfadZurLizenzDatei)
            ' The age is measured from the file's creation time. InternetUpdateIntervall defaults
            ' to 0, so with the default this test is never below the interval and the permission
            ' check decides.
            If Now.Subtract(ZeitpunktDesErstellens).TotalDays < InternetUpdateIntervall Then
                'Update nicht nötig
                Return True
            Else
                If getDarfLizenzImInternetAktualisiertWerden() = False Then
                    'Update nicht nötig
                    Return True
                End If
            End If
        End If
' Target of the GoTo in the retry dialog below. Each OK repeats the download and, if it fails
' again, the whole failure branch.
Downloaden:
        Dim Daten As Byte() = LizenzDateiDownloaden(Proxy)
        ' A Nothing result and an empty result both count as failure, and the existing file is
        ' then left untouched.
        If Daten IsNot Nothing AndAlso Daten.Length > 0 Then
            File.WriteAllBytes(PfadZurLizenzDatei, Daten)
            ' Overwriting an existing file on Windows keeps its original creation time, so the
            ' time is set explicitly; otherwise the interval test would keep treating the file as
            ' old.
            File.SetCreationTimeUtc(PfadZurLizenzDatei, DateTime.UtcNow)
            Return True
        Else
            ' For a missing file GetCreationTimeUtc returns a far-past placeholder time, so the
            ' age test below returns False.
            Dim ZeitpunktDesErstellens As Date = File.GetCreationTimeUtc(PfadZurLizenzDatei)
            ' Example: a file written 61 days ago with a failed download gives 61 ≥ 60, so False.
            ' At 20 days the method returns True, after optionally offering a retry.
            If DateTime.UtcNow.Subtract(ZeitpunktDesErstellens).TotalDays >= InternetUpdateErrorIntervall Then
                Return False
            Else
                If UpdateIntervallBeachten Then
                    ' The dialog receives the file's creation time and the tolerated age minus
                    ' one, which is 59 days with the current constant.
                    Using Frm As New frmLizenzUpdate_weich(ZeitpunktDesErstellens, InternetUpdateErrorIntervall - 1)
                        If Frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                            GoTo Downloaden
                        End If
                    End Using
                End If
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Downloads the signed license file for the current product from the product's base address
    ''' plus GetIdentifikationDerLizenz plus "_V2.gslic". Products without a Case leave the base
    ''' address and log prefix empty, so the request fails in the Catch. Every failure appends a
    ''' line to a per-product log in the temp folder and returns Nothing; download errors never
    ''' propagate to the caller.
    ''' </summary>
    Friend Function LizenzDateiDownloaden(Optional ByRef Proxy As System.Net.WebProxy = Nothing) As Byte()
        Dim BasisAdresse As String = ""
        Dim DateiName As String = ""
        Select Case Produkt
            Case eProdukt.GEO8
                BasisAdresse = "https://downloads.example/dl/geo/lizenzen/"
                DateiName = "GEO-"
            Case eProdukt.GEORG
                BasisAdresse = "https://downloads.example/dl/GwNet/Lizenzen/"
                DateiName = "GEORG-"
            Case eProdukt.NASViewerStandalone
                BasisAdresse = "https://downloads.example/dl/nasviewer/lizenzen/"
                DateiName = "NASViewerStandalone-"
        End Select

        ' This only checks that some network interface is up; an unreachable server still throws
        ' inside the Try and is logged there.
        If System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable Then
            Dim URL As String = Me.getIdentifikationDerLizenz()
            If URL.Length > 0 Then
                Try
                    URL = BasisAdresse & URL & "_V2.gslic"
                    Dim myWebClient As New WebClient()
                    If Proxy IsNot Nothing Then
                        myWebClient.Proxy = Proxy
                    End If
                    Dim myDataBuffer As Byte() = myWebClient.DownloadData(URL)
                    myWebClient.Dispose()
                    myWebClient = Nothing
                    Return myDataBuffer
                Catch ex As System.Exception
                    File.AppendAllText(System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, DateiName & "InternetUpdateLog.txt"), Now.ToString & ": " & ex.ToString)
                    Return Nothing
                End Try
            Else
                File.AppendAllText(System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, DateiName & "InternetUpdateLog.txt"), Now.ToString & ": Lizenzname nicht gefunden")
                Return Nothing
            End If
        Else
            File.AppendAllText(System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, DateiName & "InternetUpdateLog.txt"), Now.ToString & ": Netzwerk nicht verfügbar")
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Writes a small INI-style info file with the identification hash, owner name and current
    ''' time. An existing target is deleted first, and any I/O error is swallowed, so the file may
    ''' be missing afterwards without notice.
    ''' </summary>
    Public Sub SchreibeInfoConfig(Ziel As String)
        Try
            If File.Exists(Ziel) Then File.Delete(Ziel)
            Dim Inhalt As New StringBuilder
            Inhalt.AppendLine("[Lizenz]")
            Inhalt.AppendLine("Identifikation=" & getIdentifikationDerLizenz())
            Inhalt.AppendLine("Name=" & Me.Büroname)
            ' Now is formatted with the current culture, so the date format in the file depends on
            ' the machine.
            Inhalt.AppendLine("Update-Datum=" & Now)
            File.WriteAllText(Ziel, Inhalt.ToString)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Entitlement for one module: seat count (Anzahl), expiry (GültigBis), a name stamped by the
    ''' owning property's getter, and the cached result of the last IstGültig call.
    ''' </summary>
    <Serializable()>
    Public Class LizenzModul
        ''' <summary>
        ''' Shared link to the most recently loaded license, set by Laden. IstGültig reads
        ''' GT_Outlook through it, so with several licenses loaded the last one wins for every
        ''' module.
        ''' </summary>
        <NonSerialized()>
        Public Shared Lizenz As XMLErweiterung
        Public Property Lizenzname As String

        ''' <summary>
        ''' Shared weekday on which missing licenses are granted; -1 turns this off. It is compared
        ''' with DayOfWeek, where Sunday is 0 and Saturday is 6.
        ''' </summary>
        Private Shared _Freilizentag As Short = -1
        Private _Name As String
        Public Sub SetName(ByVal Name As String)
            _Name = Name
        End Sub
        ReadOnly Property Name As String
            Get
                Return _Name
            End Get
        End Property
        Property Anzahl As Integer
        Private _GültigBis As Date
        Property GültigBis As Date
            Get
                ' A Date compared with Nothing means its default value. An unset expiry therefore
                ' reads as MaxValue, meaning unlimited, and is written back on the first read.
                If _GültigBis = Nothing Then
                    _GültigBis = DateTime.MaxValue
                End If
                Return _GültigBis
            End Get
            Set(value As Date)
                _GültigBis = value
            End Set
        End Property
        ''' <summary>
        ''' Sets the expiry back to MaxValue, so istDemo turns False and the module is unlimited in
        ''' time. Anzahl is left unchanged.
        ''' </summary>
        Public Sub ResetDemo()
            _GültigBis = DateTime.MaxValue
        End Sub
        ''' <summary>
        ''' Ergebnis and messagetext form the cache. A non-Nothing messagetext means an earlier call
        ''' has decided, and Ergebnis holds that decision.
        ''' </summary>
        Private Ergebnis As Boolean
        Private messagetext As String = Nothing
        ''' <summary>
        ''' Clears the cache so the next IstGültig call evaluates everything again.
        ''' </summary>
        Public Sub ResetNachrichtenText()
            messagetext = Nothing
        End Sub

        Public Shared Sub setFreilizenztag(value As Short)
            _Freilizentag = value
        End Sub

        ''' <summary>
        ''' Example: after setFreilizenztag(3) this returns True only on Wednesdays. Negative values
        ''' disable the rule, and values above 6 never match.
        ''' </summary>
        Public Shared Function istHeuteFreilizenztag() As Boolean
            If _Freilizentag >= 0 Then
                Return Now.DayOfWeek = _Freilizentag
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' A module counts as a demo when it has seats and a finite expiry, even if that expiry has
        ''' already passed.
        ''' </summary>
        Public Function istDemo() As Boolean
            If Me.Anzahl > 0 And Me.GültigBis < DateTime.MaxValue Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Decides whether this module may run while LaufendeLizenzen seats are already in use.
        ''' Still suppresses both the message text and the message box.
        ''' </summary>
        Public Function IstGültig(Optional LaufendeLizenzen As Integer = 0, Optional Still As Boolean = False) As Boolean

            ' Cache path. Only failures that produced a message are cached. A success, and a
            ' failure computed with Still, leave messagetext Nothing and are evaluated again on
            ' the next call.
            If messagetext IsNot Nothing Then
                If Ergebnis Then
                    Return True
                Else
                    If Still <> True Then
                        If messagetext IsNot Nothing AndAlso messagetext.Length > 0 Then
                            MessageBox.Show(messagetext, "GEORG.NET", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End If
                    Return False
                End If
            End If

            Dim Res As Boolean = False
            ' Example: Anzahl 3, LaufendeLizenzen 2 and expiry tomorrow gives True. With
            ' LaufendeLizenzen 3, the test 3 > 3 fails and the code falls through to the "not
            ' enough licenses" text.
            If Me.Anzahl > LaufendeLizenzen And Me.GültigBis >= Now() Then
                Res = True
            Else
                ' Expiry is tested before seats, so an expired module with 0 seats reports the
                ' expiry text.
                If Me.GültigBis < Now() Then
                    If Still <> True Then
                        If _Name = String.Empty Then
                            messagetext = "Ihre Demo-Version für dieses Modul ist abgelaufen."
                        Else
                            messagetext = "Ihre Demo-Version für das Modul """ & _Name & """ ist abgelaufen."
                        End If
                    End If
                    Res = False
                Else
                    ' Exactly 0 seats gives the "license needed" text; a negative count falls into
                    ' the "not enough licenses" branch.
                    If Me.Anzahl = 0 Then
                        If Still <> True Then
                            If _Name = String.Empty Then
                                messagetext = "Sie benötigen für dieses Modul eine Lizenz!" & vbNewLine & vbNewLine & _
                                              "Bitte kontaktieren Sie uns unter 0 12 34 - 5 67 89 und lassen sich unverbindlich eine Demo freischalten."
                            Else
                                messagetext = "Sie benötigen für dieses Modul die Lizenz """ & _Name & """!" & vbNewLine & vbNewLine & _
                                              "Bitte kontaktieren Sie uns unter 0 12 34 - 5 67 89 und lassen sich unverbindlich eine Demo freischalten."
                            End If
                        End If
                        Res = False
                    Else
                        If Still <> True Then
                            messagetext = "Sie besitzen nicht genügend Lizenzen für dieses Modul."
                        End If
                        Res = False
                    End If
                End If
            End If

            If Res Then
                Ergebnis = True
            Else
                ' Free-day override: on the configured weekday a named module outside the
                ' exclusion list is granted. This also applies to expired modules and to modules
                ' with too few seats.
                If istHeuteFreilizenztag() Then
                    If _Name <> String.Empty Then
                        If istMittwochAusschluß() Then
                            Res = False
                            Ergebnis = False
                        Else
                            ' A module named GT is not granted on the free day while GT_Outlook
                            ' has seats and an unexpired license. messagetext is cleared first, so
                            ' no box appears.
                            If Lizenz IsNot Nothing Then
                                If _Name = "GT" AndAlso
                                    Lizenz.GT_Outlook.Anzahl > 0 AndAlso
                                    Lizenz.GT_Outlook.GültigBis > Now() Then
                                    'Ein Warnmodul kann nicht den GT ausschließen
                                    messagetext = Nothing
                                    Res = False
                                    Ergebnis = False
                                    Return Res
                                End If
                            End If
                            ' messagetext is cleared, so the free-day grant is not cached; it
                            ' stops working as soon as the weekday changes.
                            messagetext = Nothing
                            Res = True
                            Ergebnis = True
                            Return Res
                        End If
                    End If
                End If
                ' Any messagetext set above now caches this failure for later calls.
                Ergebnis = False

                If Still <> True Then
                    If messagetext IsNot Nothing AndAlso messagetext.Length > 0 Then
                        MessageBox.Show(messagetext, "GEORG.NET", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If

            End If
            Return Res

        End Function

        ''' <summary>
        ''' Fixed list of module names that the free-day rule never grants, also used by
        ''' DemoAusstellen. Names must match _Name exactly, including case, so the names stamped by
        ''' the property getters have to agree with this list.
        ''' </summary>
        Public Function istMittwochAusschluß() As Boolean
            Dim LizenzListe = {"GEORG.NET", "Gewinn + Verlust", "GEORG.NET Pro",
                                "GT", "GT-Outlook", "Fahrtenbuch", "GIS-Export", "MSG2EML", "DMS-Anbindung", "Online-Kundenmodul", "RNG-Verfahren"}
            If LizenzListe.Contains(Me._Name) Then
                Return True
            End If
            Return False
        End Function
    End Class

    Enum GEORGEditionEnum
        Vermesser = 1
        Architekt = 2
    End Enum

    ''' <summary>
    ''' Enum values are stored by their number in the serialized license, so changing a number
    ''' changes the meaning of existing license files.
    ''' </summary>
    <Serializable()>
    Public Enum HardlockArtEnum
        Hardlock = 0
        Softlock = 1
        Ohne = 2
        GsUsbHardlock = 3
        GSServerSideSoftlock = 4
    End Enum

    ''' <summary>
    ''' Public RSA key as Base64 modulus and exponent. Laden's V2 branch uses it to verify the
    ''' signature line.
    ''' </summary>
    Private Const rsa_Modulus As String = "1TIrLAAPB8hv82xlGvPA9viEguO68Gwqt8s5IwBNee8pLdCOyNqz2yWhJSi0HVG86OSKqKD15J6V6B7uvVd9vsqnAq3Qv1ZtBSPRLVjBRW09R89wfNehs+Itzlgdn2STVFPxkmvxJpLMh71b8UPBIVeipYVCS+RfbYDqNTTVO0E="
    Private Const rsa_Exponent As String = "AQAB"

    ''' <summary>
    ''' Produces the V2 file format that Laden parses. The first line is "Lizenz=" plus Base64 of
    ''' getBytes, and the second is "Signatur=" plus Base64 of a PKCS#1 SHA1 signature over the SHA1
    ''' hash of exactly those bytes. The private key is read as XML from a fixed file path.
    ''' </summary>
    Public Function getBytesVerschlüsselt() As Byte()
        Dim PrivateKey As String = IO.File.ReadAllText("\\192.168.0.1\PlatteJ\Georg.net Lizenz\_Private Schlüssel zur Lizenzeschlüssel\private.key")
        Dim RsaProvider As New RSACryptoServiceProvider()
        ' The provider passed to the constructor is replaced by SetKey below, so the key loaded
        ' from the file is the one that signs.
        Dim formatter As New RSAPKCS1SignatureFormatter(RsaProvider)
        Dim key As RSA = RSA.Create()
        Dim ByteConverter As UTF8Encoding = New UTF8Encoding()
        Dim SHhash As SHA1Managed = New SHA1Managed()

        formatter.SetHashAlgorithm("SHA1")
        key.FromXmlString(PrivateKey)
        formatter.SetKey(key)

        Dim Bytes As Byte() = Me.getBytes
        Dim EingabeWerte As Byte() = Bytes
        Dim Signatur As Byte() = formatter.CreateSignature(SHhash.ComputeHash(EingabeWerte))

        Dim ms As New MemoryStream()
        ' StreamWriter(Stream) writes UTF-8 without a byte order mark, and WriteLine ends lines
        ' with Environment.NewLine. That output is what Laden's StartsWith test and its CR split
        ' expect.
        Dim SW As New IO.StreamWriter(ms)
        SW.WriteLine("Lizenz=" & Convert.ToBase64String(Bytes))
        SW.WriteLine("Signatur=" & Convert.ToBase64String(Signatur))
        ' Closing the writer flushes it into the MemoryStream; ToArray still works on a closed
        ' MemoryStream.
        SW.Close()
        Return ms.ToArray
    End Function

    ''' <summary>
    ''' Serializes the whole object graph, including all modules, lists and sub-product objects,
    ''' with BinaryFormatter. These bytes are what getBytesVerschlüsselt signs and what Laden
    ''' deserializes.
    ''' </summary>
    Public Function getBytes() As Byte()
        Dim Serializer As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim ms As New MemoryStream
        Serializer.Serialize(ms, Me)
        ms.Close()
        Dim Bytes As Byte() = ms.ToArray
        Return Bytes
    End Function

    ''' <summary>
    ''' V1 decoding. The CMS envelope is decrypted for its first recipient with the shared
    ''' certificate, and the result is decoded as a signed message. CheckSignature(True) checks only
    ''' the signature, not the certificate chain. The content is returned only when the signer's
    ''' public key string equals the text from XMLLesen(); a bad signature or malformed input throws
    ''' instead.
    ''' </summary>
    Private Shared Function XMLLesen(bytes As Byte()) As Byte()
        Dim Dokument As New System.Security.Cryptography.Pkcs.EnvelopedCms
        Dokument.Decode(bytes)
        Dokument.Certificates.Add(XmlStammElement)
        Dim CertificateCollection As New System.Security.Cryptography.X509Certificates.X509Certificate2Collection
        CertificateCollection.Add(XmlStammElement)
        Dokument.Decrypt(Dokument.RecipientInfos(0), CertificateCollection)
        'Byte-Array prüfen
        Dim SginedCms As New System.Security.Cryptography.Pkcs.SignedCms
        SginedCms.Decode(Dokument.Encode)
        SginedCms.CheckSignature(True)

        ' On a mismatch this returns Nothing. Laden passes that straight to a MemoryStream, so a
        ' wrong signer surfaces there as an exception rather than as a Nothing license.
        If SginedCms.SignerInfos(0).Certificate.GetPublicKeyString = XMLLesen() Then
            Return SginedCms.ContentInfo.Content
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Decodes the shared XML constant with a fixed key, using the same steps as
    ''' StringEntschlüsseln. The result is the public-key text that XMLLesen(bytes) compares with
    ''' the signer.
    ''' </summary>
    Private Shared Function XMLLesen() As String
        Dim cy As String = ""
        Dim lt As Long
        Dim i As Long
        Dim j As Long
        Dim k As Long
        Dim m As Long
        Dim h As Long
        Dim x As Long
        Dim sh As String
        Dim sr As String
        Dim xx As String
        Dim xy As String
        Dim xz As String = ""
        Dim st As String
        st = XML
        sh = "gs:@Geldern"
        sr = ""
        ' Reverses the key character by character; the XOR below uses this reversed form.
        m = Len(sh)
        For x = 1 To m
            sr = Mid$(sh, x, 1) & sr
        Next x
        ' Only text wrapped in §§ markers is decoded; any other input returns an empty string.
        If Left$(st, 2) = "§§" And Right$(st, 2) = "§§" Then
            ' Strips the markers, then expands every "1" into two "0" characters before the
            ' alphabet lookup.
            st = Replace(Mid$(st, 3, Len(st) - 4), "1", "00")
            xy = "0123456789ABCDEF"
            xx = "GEOS0FTVeRM@$ZUN"
            m = Len(st)
            For x = 1 To m
                ' Each character's 1-based position in the 16-character alphabet selects the hex
                ' digit at the same position. A character outside the alphabet gives InStr 0, and
                ' Mid$ with start 0 throws.
                h = InStr(1, xx, Mid$(st, x, 1))
                xz = xz & Mid$(xy, h, 1)
            Next x
            cy = ""
            m = Len(xz)
            ' Each pair of hex digits becomes one character. For example, "4A" gives Val("&H4A") =
            ' 74, and Chr(74) is appended.
            For x = 1 To m Step 2
                h = Val("&H" & Mid$(xz, x, 2))
                cy = cy & Chr(h)
            Next x
            st = cy
            m = Len(st)
            lt = Len(sr)
            ' XORs the text in blocks as long as the key, and h restarts at 1 in each block so the
            ' key repeats. Example: an 11-character key over 25 characters uses positions 1–11,
            ' 12–22, and 23–25 with key characters 1–3.
            For j = 1 To m Step lt
                i = j
                x = j + Len(sr) - 1
                If x > Len(st) Then x = Len(st)
                h = 0
                For k = i To x
                    h = h + 1
                    Mid$(cy, k, 1) = Chr(Asc(Mid$(cy, k, 1)) Xor Asc(Mid$(sr, h, 1)))
                Next k
            Next j
        End If
        Return cy
    End Function


    ''' <summary>
    ''' Same decoding as XMLLesen() but with a caller-supplied key. On Error GoTo Fehler sends any
    ''' runtime error to the label at the end, so the function then returns Nothing instead of
    ''' throwing.
    ''' </summary>
    Private Shared Function StringEntschlüsseln(e As String, WertigKeit As String) As String
        Dim cy As String = ""
        Dim lt As Long
        Dim i As Long
        Dim j As Long
        Dim k As Long
        Dim m As Long
        Dim h As Long
        Dim x As Long
        Dim sh As String
        Dim sr As String
        Dim xx As String
        Dim xy As String
        Dim xz As String = ""
        Dim st As String
        On Error GoTo Fehler
        st = e
        sh = WertigKeit
        sr = ""
        m = Len(sh)
        For x = 1 To m
            sr = Mid$(sh, x, 1) & sr
        Next x
        If Left$(st, 2) = "§§" And Right$(st, 2) = "§§" Then
            st = Replace(Mid$(st, 3, Len(st) - 4), "1", "00")
            xy = "0123456789ABCDEF"
            xx = "GEOS0FTVeRM@$ZUN"
            m = Len(st)
            For x = 1 To m
                h = InStr(1, xx, Mid$(st, x, 1))
                xz = xz & Mid$(xy, h, 1)
            Next x
            cy = ""
            m = Len(xz)
            For x = 1 To m Step 2
                h = Val("&H" & Mid$(xz, x, 2))
                cy = cy & Chr(h)
            Next x
            st = cy
            m = Len(st)
            lt = Len(sr)
            For j = 1 To m Step lt
                i = j
                x = j + Len(sr) - 1
                If x > Len(st) Then x = Len(st)
                h = 0
                For k = i To x
                    h = h + 1
                    Mid$(cy, k, 1) = Chr(Asc(Mid$(cy, k, 1)) Xor Asc(Mid$(sr, h, 1)))
                Next k
            Next j
        End If
        Return cy
Fehler:
    End Function

    ''' <summary>
    ''' Encoded constant that only XMLLesen() reads; it is never used in its stored form.
    ''' </summary>
    Private Shared XML As String = "§§FZ0OFZFTF$FVVVGEGM0EFNF$0OFVF0FZFFVVG0GMSVFOFN0SFTFTOeOTVSVSVe0MFNOZ0GO0FZOUFOGFVTVUSVOSFRSTOGOEFNOVVNVFG@SGFGFe0EOVOTONFEGEGEGU0EO0OM0EFVFGORFVGSG0VR0SFEON0GFFFVFRF$GOGSGe0TF0FM0MOVFSOeF$GEVGGO0TFVFZ0VFZFEORFOVOGEGRSVFGFN0GOGFSFFFVV0VGGZ0EOFFZ0MF$OVONFVVVVFGZSTFGFN0SOTOTFZOTVFVOG$0MO0FR0@OVFTOUFVVGVeGN1FSFT0TFVOOOROEGFVTV$SOFEFV1F0OGONFVGOVFGe0MFOFZSSFEOTFROSG0G0V@SGFVFU0@OSOEOZFEGSG0V$0OFSFVSSFVFGFFOEVEGOG$SGO0FTSSOTFTONOSGEGFGM1OOONSVOVFSFNFFVUGTGM0EFNFZ0EFVOEF$FSVNGTG@0SFTFR0VFSFEOeFVGTVGV$SOFGFRS0OEOFFUF$VUVFV@SGFEOe0VOSOTOZF$VSVTGSSGOTO$SEFGFTF$FGGTGOGO0SOFOM0EOGFGOMFOGFVEGO0FFSOZ0GFTOFF$FTGSV0GZ0MOFFZ0OF0OGFFFOVGVVGO0TFTFT0EFOFEFNFZVEVRGRSOOEOZSTFSFFF0OVG0VeGS0GFTOM0MOGFZOUOVVGGTGRSFFTOZSGFFFVFMOSVFGSGOSGOTFV0OFGFFFZOVGSGTGN0OOOF@SGFVOTFMOGVUVFGSSTOSO$SEFOFOFNF0VVVTV$STFTFZ0SOGFSOZFVVSGOVR0VFNF@SEFSFFONOSGOVOVeSFFFFR0TO0FFONFSG0GOV$SFOEOMSEFFOEONFFGTVGVNSOOOFMS0FFOEONFSVEVEGN0FO0Oe0SFVOEFUFVVEVGGMSVF0OZ0SFZFTFFFVVNVEGU0OFOFeSVFFOEF0OSVOVEGS0FFGO@0SOVFZF0FTV0VEVRSGFOFR0TOSOTOZF0VSVEG@STFEF$0OFEOTOMFSG0VFVUSOFNOe1FSOVFZFVGEGEVRSGOTFRSTOSFTF@FGVSVFGe0GFFF$0TOEOTOZFTGTGSGNSVFFFU0FOGOTFUFGGEGTG@0EOSFV0VFFF$OeF$G0G0V$0FF0O@0SF$F0OMO0V0VVVeSFFFF$0EFSOFONFVVSGEVN0MFTFZ0EOTF0OROEG0VOV$SFFUON0VF0FFFFFGVVVRGU0TFVFNSEO0FZF$FGVUVRGU0GOFONSSOGOTFNOGV0GFVU0EFTFV0EOTFFFUFFGOVSGZSVOFFZ0@OSOVORF0VFV0Ve0FFGFT0OOVFOFROTGOGFV$1FFFNSTFVFSFFFSVOVRVRSVFUOZSVF0OEFUFGVSVOV$SVFEO$0SO0FGFNFOVSVEVe0OF0FR0FOEOVFeFSGFGFGRSEFEONSSF$OOFeOVGOVOVU0@OTFN0FFSFZOMOEVEV0G@0FFOFUSEOGFFONOSVSGOGe0MFGOZSTOSOGFeFFG0VVGSSOFUFTSVFGFVFUFZVFVFGM1OOO@S0FZF0OeOGGFVRVR0@OOONS0F0FZFRFSG0VTGN0OOOFN0SOTF$OUFSGSVTGZ0SFNFZ0TOGOFFRFSVFV0V@SVF0FZ1F$OTOMFZGTG0GMSVOSO$0FOSFSOUFEVGGTVRSEO0FUSGOGOOOZF$GFGSGe0SO0O$STFOOEONOTVNVEV@0MFOFT0MO0OVFUOSVGVFVN0MOEO@SSFGFEFUOVVEVOGe0VO0ON0GOTFTFeFTVOVGV$0FFEO$0@OEFEF0FOVTV0VU0GOEFN1FOOFF0OTGSV0GM0TFFFU0@FVOGF$OVVNVeVR0OFEFT0EOSOTFUOGVTVOGZ0FFSFT0TFGOTFRFGVUVSVN0OFTFR0GOEFSOMO0VUVGV@SGOSFU0MFVFSF@OEVNVRVN0VOTF@SVOSOGFUF$V0GEGNSTFGFeSSFEOOFFFEVEGEGO0@FNFT1FOFZFeFVV0G0GNSTFGO@SGFZOFFFOEVVVVGU1FNFR0MFSFTF0F$V0VFGZ1OOFTSSF0FVONOVGFGFVN0VOFON0MOGOGORF$VNVVGM0EFVFZ0OF0F0F$FFVT§§"

    ''' <summary>
    ''' Copied from the IxritraUsbHardlockSuchenUndStarten argument and passed to the watcher's
    ''' Start on the background thread.
    ''' </summary>
    Private Shared GEO8Erzwingen As Boolean = False
    ''' <summary>
    ''' Stick ID read from the marker file on the USB drive. It is reset to empty at the start of
    ''' every search round, so after a failed search the ID is empty.
    ''' </summary>
    Private Shared _GsUSBStickKennung As String = ""

    Enum eProdukt
        GEORG
        GEO8
        GeoMobile
        GeoMapper
        NASViewerStandalone
        GEOWert
    End Enum

    Public Enum eLizenzgeber
        IXRITRA
        MeldaVex
        renriRix
    End Enum


    Public Enum eSuchort
        None
        Lokal
        Netzwerk
        Lokal_und_Netzwerk
    End Enum

    Enum LizenzVersionENUM
        V1
        V2
    End Enum

    ''' <summary>
    ''' Single entry point for turning stored bytes into a license. Text that starts with "Lizenz="
    ''' after UTF-8 decoding is treated as V2, and anything else as V1. The V2 path returns Nothing
    ''' on a bad signature. The V1 path throws on failure and also replaces the caller's array
    ''' through ByRef b with the decrypted payload.
    ''' </summary>
    Public Shared Function Laden(ByRef b As Byte()) As XMLErweiterung
        Dim s As String = System.Text.Encoding.UTF8.GetString(b)
        If s.StartsWith("Lizenz=") Then
            'Lizenz Version 2

            'Extrahieren

            Dim LizenzbaseString As String = s.Split(New Char() {vbCr})(0).Remove(0, 7)
            ' With CRLF line ends the second part starts with an LF. Removing 10 characters drops
            ' that LF plus the 9-character "Signatur=". A file with LF-only line ends has no
            ' second part, and index 1 throws.
            Dim SignaturBaseString As String = s.Split(New Char() {vbCr})(1).Remove(0, 10)
            'Signatur prüfen
            Dim RsaProvider As New RSACryptoServiceProvider()
            Dim SignFormatter As New RSAPKCS1SignatureDeformatter(RsaProvider)
            Dim key As RSA = RSA.Create()
            Dim ByteConverter As UTF8Encoding = New UTF8Encoding()
            Dim SHhash As SHA1Managed = New SHA1Managed()
            SignFormatter.SetHashAlgorithm("SHA1")
            Dim RSAKeyInfo As System.Security.Cryptography.RSAParameters
            RSAKeyInfo = New System.Security.Cryptography.RSAParameters
            RSAKeyInfo.Modulus = Convert.FromBase64String(rsa_Modulus)
            RSAKeyInfo.Exponent = Convert.FromBase64String(rsa_Exponent)
            'Die Schlüsselinformationen zum RSACryptoServiceProvider hinzufügen.
            key.ImportParameters(RSAKeyInfo)

            SignFormatter.SetKey(key)
            Dim EingabeWerte As Byte() = Convert.FromBase64String(LizenzbaseString)
            Dim Signatur As Byte() = Convert.FromBase64String(SignaturBaseString)

            ' The hash is taken over the decoded payload bytes. Deserialization happens only after
            ' this check succeeds.
            If SignFormatter.VerifySignature(SHhash.ComputeHash(EingabeWerte), Signatur) Then
                Dim Lizenz As XMLErweiterung
                Dim ms As New MemoryStream(EingabeWerte)
                Dim Serializer As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                ' Option Strict Off allows the implicit cast from Object; a payload of another
                ' type throws InvalidCastException.
                Lizenz = Serializer.Deserialize(ms)
                ms.Close()
                ' The version comes from the branch taken, not from the payload, and overrides
                ' whatever value was serialized in the field.
                Lizenz._LizenzVersion = LizenzVersionENUM.V2
                LizenzModul.Lizenz = Lizenz
                Return Lizenz
            Else
                Return Nothing
            End If
        Else
            'Lizenz Version 1 ausführen
            s = Nothing
            Dim Stamm As String = "§§OREVGMETG@0@GTVRVEEeVSVeG$§§"
            Dim Kennwort As String = "§§FRENFVSeE@G@GeFV0MOeGGG@0@FR0$GR§§"

            ' The password is decoded with a fixed key and then used both to decode Stamm and to
            ' open the embedded certificate resource.
            Kennwort = StringEntschlüsseln(Kennwort, "<xml><georg></georg></xml>")
            Stamm = StringEntschlüsseln(Stamm, Kennwort)
            Dim EingabeWerte As Byte() = My.Resources.Georg_AAA
            XmlStammElement = New System.Security.Cryptography.X509Certificates.X509Certificate2(EingabeWerte, Kennwort, System.Security.Cryptography.X509Certificates.X509KeyStorageFlags.DefaultKeySet)
            ' The caller's array now holds the decrypted payload. If XMLLesen returns Nothing, the
            ' MemoryStream below throws.
            b = XMLLesen(b)
            Dim Lizenz As XMLErweiterung
            Dim ms As New MemoryStream(b)
            Dim Serializer As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Lizenz = Serializer.Deserialize(ms)
            ms.Close()
            Lizenz._LizenzVersion = LizenzVersionENUM.V1
            LizenzModul.Lizenz = Lizenz
            Return Lizenz
        End If
    End Function

    ''' <summary>
    ''' Returns the text between the first two double quotes. Example:
    ''' Win32_DiskPartition.DeviceID="Disk #1, Partition #0" gives Disk #1, Partition #0. With fewer
    ''' than two quotes, Substring receives a bad length and throws.
    ''' </summary>
    Private Shared Function getValueInQuotes(ByVal inValue As String) As String
        Dim result As String = ""
        Dim firstQuotPos As Integer = 0
        Dim secondQuotPos As Integer = 0
        firstQuotPos = inValue.IndexOf(Chr(34))
        secondQuotPos = inValue.IndexOf(Chr(34), firstQuotPos + 1)
        result = inValue.Substring(firstQuotPos + 1, secondQuotPos - firstQuotPos - 1)
        Return result
    End Function


    Public Shared GSUSBHLWLaufwerk As String

    ''' <summary>
    ''' Probes a TCP port on the first IPv4 address of localhost; True means the port is taken. A
    ''' successful connect means something is listening, so it returns True. Connection refused
    ''' (10061) returns False, and any other socket error also counts as taken. No IPv4 address
    ''' returns False, and non-socket errors such as DNS failures reach the caller's outer Try.
    ''' </summary>
    Private Shared Function istPortInBenutzung(Port As Integer) As Boolean
        Try
            Log("Prüfe, ob TCP Port(" & Port & ") frei ist")
            Dim LokaleAdresse As IPAddress = (From x In Dns.GetHostAddresses("localhost") Where x.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork).Select(Function(x) x).FirstOrDefault

            If LokaleAdresse IsNot Nothing Then
                Dim sock As New System.Net.Sockets.Socket(LokaleAdresse.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
                sock.Connect(LokaleAdresse, Port)
                If sock.Connected = True Then
                    sock.Close()
                    Log("Port " & Port & " kann nicht gestartet werden. Der Port ist von einem anderen Programm o. Dienst geöffnet.")
                    Try
                        Log("Versuche Programm o. Dienst zu ermitteln")
                        ' The owning processes are looked up only for the log; any error is logged
                        ' and ignored.
                        For Each p In IPHelper.getProcessByPort(Port)
                            Log("Prozess: " & p.ProcessName & " PID:" & p.Id)
                        Next
                    Catch ex As Exception
                        Log(ex.ToString)
                    End Try
                    Return True
                Else
                    Log("Port " & Port & " verfügbar")
                    Return False
                End If
            Else
                Return False
            End If
        Catch err As SocketException
            If err.ErrorCode = 10061 Then
                Log("Port " & Port & " kann nicht gestartet verfügbar (Code:10061)")
                Return False
            Else
                Log("Port " & Port & " kann nicht gestartet werden. " & err.ToString)
                Return True
            End If
        End Try
    End Function

    ''' <summary>
    ''' Port the watcher thread listens on. Each search call overwrites it with its Port argument
    ''' before any thread starts.
    ''' </summary>
    Public Shared GSUSBHLW_Port As Integer = 6045


    ''' <summary>
    ''' Searches USB disks for the marker file and starts the watcher thread; it returns False only
    ''' when the port is already taken. Up to three rounds map logical drives to physical disks and
    ''' look for the file on USB disks. If the file is found, the watcher process is not running and
    ''' WächterStarten is set, a thread is started on that drive. A round is repeated after 10
    ''' seconds only when mitDienstVerzögerung is set and nothing was started. Afterwards the
    ''' watcher may also be started on the program's drive.
    ''' </summary>
    Public Shared Function IxritraUsbHardlockSuchenUndStarten(Optional Port As Integer = 6045, Optional WächterStarten As Boolean = True, Optional GEO8Erzwingen As Boolean = False, Optional mitDienstVerzögerung As Boolean = False) As Boolean
        Try
            If istPortInBenutzung(Port) Then
                Return False
            End If
            For x As Integer = 0 To 2
                XMLErweiterung.GEO8Erzwingen = GEO8Erzwingen
                GSUSBHLW_Port = Port
                _GsUSBStickKennung = String.Empty
                Dim USBHLDevice As Management.ManagementObject
                Dim Name As String
                Dim Verzeichnis As String
                Dim s() As String = Nothing

                Dim wmiGSUSBHLW As Boolean = False
                Try
                    Dim QueryLaufwerke As New ManagementObjectSearcher("SELECT * FROM Win32_LogicalDiskToPartition")
                    For Each USBHLDevice In QueryLaufwerke.Get
                        ' Example: Dependent Win32_LogicalDisk.DeviceID="E:" gives "E:".
                        ' Antecedent "Disk #1, Partition #0" split at the comma gives "Disk #1",
                        ' and removing the 6-character "Disk #" leaves "1", which is matched
                        ' against \\.\PHYSICALDRIVE1.
                        Verzeichnis = getValueInQuotes(USBHLDevice("Dependent").ToString)
                        s = getValueInQuotes(USBHLDevice("Antecedent").ToString).Split(CChar(","))
                        Name = s(0).Remove(0, 6).Trim
                        Log("Laufwerke", Verzeichnis)
                        Log("Suche $GSUSBHLW$-Datei")
                        Dim USBWMIQuery As New ManagementObjectSearcher("SELECT * FROM Win32_DiskDrive where InterfaceType='USB'")
                        For Each USBHLDev As Management.ManagementObject In USBWMIQuery.Get
                            If USBHLDev("Name").ToString = "\\.\PHYSICALDRIVE" & Name And USBHLDev("InterfaceType").ToString = "USB" Then
                                Dim GSUSBHLWDatei As String = System.IO.Path.Combine(Verzeichnis, "$GSUSBHLW$")
                                If File.Exists(GSUSBHLWDatei) Then
                                    Log("GSUsbHlw: " & GSUSBHLWDatei)
                                    Log("Verzeichnis: " & Verzeichnis)
                                    _GsUSBStickKennung = File.ReadAllText(GSUSBHLWDatei).Trim()
                                    Dim ColProcess As Process() = System.Diagnostics.Process.GetProcessesByName("gsusbhlw")
                                    ' The flag becomes True only when a thread is started here. If
                                    ' the watcher process is already running, the "not found" line
                                    ' below is still logged and a retry round may follow.
                                    If ColProcess.Length = 0 Then
                                        'der Prozess läuft nict und es wurde der USB-Hardlock gefunden.
                                        If WächterStarten Then
                                            'Falls nötig starten
                                            wmiGSUSBHLW = True
                                            GSUSBHLWLaufwerk = Verzeichnis
                                            Dim WächterThread = New Threading.Thread(AddressOf StartGSUSBHLW)
                                            WächterThread.Start()
                                            ' The one-second pause gives the new thread time to
                                            ' build the watcher before the search continues; it
                                            ' does not wait for the watcher to finish starting.
                                            System.Threading.Thread.Sleep(1000)
                                            wmiGSUSBHLW = True
                                            ' Exit For leaves only the inner USB-disk loop; the
                                            ' outer loop continues over the remaining partitions.
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                    If wmiGSUSBHLW = False Then
                        Log("Es wurde kein angesteckter USB-Hardlock gefunden. " &
                        "Bitte stellen Sie sicher, dass der USB-Hardlock angesteckt ist und auf diesem Hardlock die Datei $GSUSBHLW$ existiert.")
                    End If
                    ' x < 2 means the third round never waits; the loop ends either way after it.
                    If mitDienstVerzögerung = True AndAlso wmiGSUSBHLW = False AndAlso x < 2 Then
                        Log("IXRITRA USB-Hardlock", "Hardlock nicht gefunden, verzögere um 10 Sekunden und suche den Hardlock erneut" & vbNewLine &
                            "Vorgang " & x + 1 & "/3")
                        System.Threading.Thread.Sleep(10000)
                    Else
                        Exit For
                    End If
                Catch e As Exception
                    wmiGSUSBHLW = False
                    Log("WMI Fehler:" & e.ToString)
                    ' A WMI error ends the search loop at once without retrying.
                    Exit For
                End Try
            Next
        Catch ex As Exception
            File.AppendAllText(My.Computer.FileSystem.SpecialDirectories.Temp & "\GsUsbHlwError.txt", ex.ToString & vbNewLine)
        End Try

        Try
            Dim SoftlocksEingetragen As Boolean = hatSoftlocksEingetragen()
            ' Starts the watcher on the program's drive root when the forced flag is set and no
            ' watcher object exists yet, or when any product has a softlock ID in the registry. A
            ' thread started moments earlier may not have set _gsusbhlw yet.
            If (GEO8Erzwingen AndAlso _gsusbhlw Is Nothing) OrElse SoftlocksEingetragen Then
                'Wenn auf dem PC KEIN Hardlock angesteckt ist oder KEIN IXRITRA Server-Side-Softlock für das Modul definiert wurde

                If SoftlocksEingetragen Then
                    Log("IXRITRA USB-Hardlock", "IXRITRA USB-Hardlock nicht gefunden, IXRITRA Serverside-Softlocks werden verwendet.")
                Else
                    Log("IXRITRA USB-Hardlock", "IXRITRA USB-Hardlock nicht gefunden, Aladdin wird erwartet.")
                End If
                ' GetPathRoot returns the drive root, for example "C:\" for a program in
                ' C:\Programme\App.
                GSUSBHLWLaufwerk = Path.GetPathRoot(Application.StartupPath)
                Dim WächterThread = New Threading.Thread(AddressOf StartGSUSBHLW)
                WächterThread.Start()
                System.Threading.Thread.Sleep(1000)
            End If
        Catch ex As Exception
            File.AppendAllText(My.Computer.FileSystem.SpecialDirectories.Temp & "\GsUsbHlwError.txt", ex.ToString & vbNewLine)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Checks every eProdukt value by creating a temporary license with that product and reading
    ''' its registry softlock ID; the first non-blank value returns True. Each read writes to the
    ''' log and may copy a current-user value into the local-machine hive.
    ''' </summary>
    Private Shared Function hatSoftlocksEingetragen() As Boolean
        For Each Id In [Enum].GetValues(GetType(eProdukt))
            Dim Lizenz As New XMLErweiterung
            Lizenz.Produkt = Id
            If String.IsNullOrWhiteSpace(Lizenz.DeviceID_bei_Softlockerstellung) = False Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Shared Sub LogLöschen()
        Dim LogPfad As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "GsLizenzLog.txt")
        If File.Exists(LogPfad) Then
            File.Delete(LogPfad)
        End If
    End Sub

    ''' <summary>
    ''' Appends one entry with date, time, heading, body and a separator line to the shared log in
    ''' the temp folder. Failures are swallowed, so logging never interrupts the license checks.
    ''' </summary>
    Public Shared Sub Log(Überschrift As String, Information As String)
        Try
            Dim LogPfad As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "GsLizenzLog.txt")
            Dim logmessage As String
            logmessage = Now.ToShortDateString & " " & Now.ToShortTimeString & ": " & Überschrift & vbNewLine & Information & vbNewLine & "___________________________" & vbNewLine
            File.AppendAllText(LogPfad, logmessage)
        Catch e As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The single-argument form writes the text as the heading with an empty body.
    ''' </summary>
    Public Shared Sub Log(Information As String)
        Log(Information, "")
    End Sub

    Public Shared ReadOnly Property GsUSBStickKennung As String
        Get
            Return _GsUSBStickKennung
        End Get
    End Property

    ''' <summary>
    ''' Watcher object built on the background thread by StartGSUSBHLW. It stays Nothing until that
    ''' thread has finished constructing it, and the check after the search relies on this.
    ''' </summary>
    Private Shared _gsusbhlw As USBHardlockWaechterDienst
    Public Shared ReadOnly Property GsUsbHl As USBHardlockWaechterDienst
        Get
            Return _gsusbhlw
        End Get
    End Property
    ''' <summary>
    ''' Thread body. It builds the watcher from the shared drive and port and starts it. Every error
    ''' is caught and written to a temp log, because an unhandled exception on a secondary thread
    ''' would end the whole process.
    ''' </summary>
    Private Shared Sub StartGSUSBHLW()
        Try
            _gsusbhlw = New USBHardlockWaechterDienst(GSUSBHLWLaufwerk, GSUSBHLW_Port, "KENNUNG_PLATZHALTER")
            _gsusbhlw.Start(GEO8Erzwingen)
        Catch err As Exception
            Try
                File.AppendAllText(My.Computer.FileSystem.SpecialDirectories.Temp & "\GsUsbHlwError.txt", err.Message & vbNewLine)
            Catch exII As Exception
                Try
                    ' Colons are replaced because they are not allowed in Windows file names; this
                    ' fallback file name changes every minute.
                    File.AppendAllText(My.Computer.FileSystem.SpecialDirectories.Temp & "\GsUsbHlwError_" & Now.ToShortTimeString.Replace(":", "_") & ".txt", err.Message & vbNewLine)
                Catch
                End Try
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Hash of the key that last satisfied IstGültigeLizenz; it is empty before the first check and
    ''' after a failed one. getDarfLizenzImInternetAktualisiertWerden runs a check when it finds
    ''' this empty.
    ''' </summary>
    Dim _AktivierteDongleKennung As String = ""
    Public ReadOnly Property AktivierterSofltockSchlüssel As String
        Get
            Return _AktivierteDongleKennung
        End Get
    End Property

    ''' <summary>
    ''' Looks up the key a different lock type would produce by switching HardlockArt for one call
    ''' and then restoring it. The watcher flag is cleared and NurLokal is True, so no remote
    ''' watcher is contacted. IstGültigeLizenz restores the flag afterwards.
    ''' </summary>
    Private Function getSchlüssel(Art As HardlockArtEnum) As String
        Me._USBHardlockWächterAktivieren = False
        Dim ursprünglicheArt As HardlockArtEnum = Me.HardlockArt
        Me.HardlockArt = Art
        Dim res As String = SucheLizenzSchlüssel(True)
        Me.HardlockArt = ursprünglicheArt
        Return res
    End Function
    ''' <summary>
    ''' Hashes each extra softlock entry as stored, without trimming, and compares it with the given
    ''' key.
    ''' </summary>
    Private Function alsZusatzLockVorhanden(Schlüssel As String) As Boolean
        'Checke die ZusatzSoftlocks
        For Each s In Me.Zusatzsoftlocks
            If GenerateHash(s) = Schlüssel Then
                'Zusatzsoftlock gefunden
                Return True
            End If
        Next
        Return False
    End Function
    Dim _PfadZurGsUsbHlwINI As String = ""
    Dim _USBHardlockWächterAktivieren As Boolean = False
    ''' <summary>
    ''' Main license check. It stores the INI path and watcher flag in fields for
    ''' SucheLizenzSchlüssel. For hardlock-type licenses with extra softlocks, it first tries the
    ''' local softlock key and then the local USB-stick key against those extras; a match sets
    ''' Einzelplatz. Otherwise the located key must equal the hash of Identifikation, and Softlock
    ''' licenses may also match a trimmed extra entry.
    ''' </summary>
    Friend Function IstGültigeLizenz(NurLokal As Boolean, USBHardlockWächterAktivieren As Boolean, PfadZurGsUsbHlwINI As String, Optional ByRef Einzelplatz As Boolean = False) As Boolean
        _PfadZurGsUsbHlwINI = PfadZurGsUsbHlwINI
        _USBHardlockWächterAktivieren = USBHardlockWächterAktivieren
        If Zusatzsoftlocks IsNot Nothing AndAlso Zusatzsoftlocks.Any Then
            'Checke ob ein Zusatzlock vorhanden ist
            If HardlockArt = HardlockArtEnum.Hardlock Or HardlockArt = HardlockArtEnum.GsUsbHardlock Or HardlockArt = HardlockArtEnum.GSServerSideSoftlock Then
                'Softlock
                Dim SoftlockWert As String = getSchlüssel(HardlockArtEnum.Softlock)
                If alsZusatzLockVorhanden(SoftlockWert) Then
                    'Zusatzsoftlock gefunden
                    _USBHardlockWächterAktivieren = USBHardlockWächterAktivieren
                    Einzelplatz = True
                    _AktivierteDongleKennung = SoftlockWert
                    Return True
                End If

                SoftlockWert = getSchlüssel(HardlockArtEnum.GsUsbHardlock)
                If alsZusatzLockVorhanden(SoftlockWert) Then
                    'Zusatzsoftlock gefunden
                    _USBHardlockWächterAktivieren = USBHardlockWächterAktivieren
                    Einzelplatz = True
                    _AktivierteDongleKennung = SoftlockWert
                    Return True
                End If
                ' Restores the watcher flag that getSchlüssel cleared, so the main lookup below
                ' can use the remote watcher again.
                _USBHardlockWächterAktivieren = USBHardlockWächterAktivieren
            End If
        End If

        'Falls Hauptlock

        Log("Identifikation: " & Me.Identifikation)
        Dim Schlüssel1 As String = SucheLizenzSchlüssel(NurLokal)
        Dim Schlüssel2 As String = GenerateHash(Me.Identifikation)
        Log("Schlüssel 1: " & Schlüssel1)
        Log("Schlüssel 2: " & Schlüssel2)


        ' Both sides are hashes. Schlüssel1 hashes the serial or ID found, and Schlüssel2 hashes
        ' Identifikation, so they match when Identifikation holds that same serial or ID. When
        ' Identifikation is empty or the type is Ohne, Schlüssel1 is GenerateHash(Identifikation)
        ' as well, so the check always passes.
        If Schlüssel2 = Schlüssel1 Then
            _AktivierteDongleKennung = Schlüssel1
            Return True
        Else
            If HardlockArt = HardlockArtEnum.Softlock Then
                For i As Integer = 0 To Zusatzsoftlocks.Count - 1
                    ' These entries are trimmed before hashing, unlike in alsZusatzLockVorhanden,
                    ' so leading or trailing spaces matter only on the other path.
                    If GenerateHash(Zusatzsoftlocks(i).Trim) = Schlüssel1 Then
                        _AktivierteDongleKennung = Schlüssel1
                        Return True
                    End If
                Next
                _AktivierteDongleKennung = String.Empty
                Return False
            Else
                _AktivierteDongleKennung = String.Empty
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Starts as V1; Laden overwrites it after every deserialization.
    ''' </summary>
    Dim _LizenzVersion As LizenzVersionENUM = LizenzVersionENUM.V1

    Public ReadOnly Property LizenzVersion As LizenzVersionENUM
        Get
            Return _LizenzVersion
        End Get
    End Property

    ''' <summary>
    ''' True only for one exact owner name, compared case-sensitively.
    ''' </summary>
    Public ReadOnly Property InfomaRBK As Boolean
        Get
            If Me.Büroname = "Beispielstadt Verwaltung" Then
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Reads the link time from the PE header of the calling method's assembly. The Int32 at offset
    ''' 60 (e_lfanew) points to the PE signature, and the COFF TimeDateStamp sits 8 bytes after it.
    ''' Example: e_lfanew 128 means the timestamp is read from bytes 136–139 as seconds since the
    ''' Unix epoch.
    ''' </summary>
    Private Function RetrieveLinkerTimestamp() As Date
        Const e_lfanew_offset As Integer = 60
        Const coffTimestampOffset As Integer = 8
        Dim filePath = System.Reflection.Assembly.GetCallingAssembly.Location

        ' Only the first 2048 bytes are read. If the header's timestamp lies beyond them,
        ' BitConverter throws.
        Dim bytes(2047) As Byte
        Dim fs As System.IO.Stream = Nothing
        Try
            fs = New System.IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read)
            fs.Read(bytes, 0, 2048)
        Finally
            If fs IsNot Nothing Then fs.Close()
        End Try
        Dim i As Integer = BitConverter.ToInt32(bytes, e_lfanew_offset)
        Dim SecondsSince1970 As Integer = BitConverter.ToInt32(bytes, i + coffTimestampOffset)
        Dim dt As New System.DateTime(1970, 1, 1, 0, 0, 0)
        dt = dt.AddSeconds(SecondsSince1970)
        ' Only whole hours of the local offset are added, so half-hour time zones are truncated.
        dt = dt.AddHours(System.TimeZone.CurrentTimeZone.GetUtcOffset(dt).Hours)
        Return dt
    End Function

    ''' <summary>
    ''' Number of days a failing update is tolerated before LizenzDateiAktualisieren returns False.
    ''' </summary>
    Const _InternetUpdateErrorIntervall As Integer = 60

    ''' <summary>
    ''' Returns True when the license counts as blocked. That is the case when the signature file is
    ''' missing (unless a debugger is attached), when its signature check returns Nothing, or when a
    ''' row matches this license. A row needs 6 semicolon-separated fields: owner name,
    ''' identification hash, product number, and an optional date in field 4. A row with a date
    ''' blocks only builds whose link date is on or after that date.
    ''' </summary>
    Public Function istLizenzBlackListed() As Boolean
        Dim PfadZurBlacklistSignaturDatei As String = System.IO.Path.Combine(Application.StartupPath, "Ixritra.XML.Erweiterung.sgn")
        If System.IO.File.Exists(PfadZurBlacklistSignaturDatei) = False Then
            If Debugger.IsAttached Then Return False Else Return True
        End If

        Dim AngabenNachSignaturprüfung As Byte() = Klassen.Verschlüsselung.Signaturen.getWertMitSignaturÜberprüfung(IO.File.ReadAllBytes(PfadZurBlacklistSignaturDatei))
        If AngabenNachSignaturprüfung IsNot Nothing Then
            'Die Blacklist ist echt..... Es können nun die Daten ausgewertet werden.
            '--------------------------------------------------------------------------
            '      Produkt 	        Produktnummer
            'GEORG 8 	                1
            'GEOMOBILE              5
            'GEO8		                6
            'GEO ri-PRO	            7
            'GEOMAPPER	            8 -> existiert nicht mehr
            'Honorar-System	        9
            'NAS-Viewer Standalone  10
            '--------------------------------------------------------------------------
            Dim Inhalt As String = System.Text.Encoding.UTF8.GetString(AngabenNachSignaturprüfung)
            ' Under Option Strict Off the string argument becomes its first Char, so lines split
            ' on CR only. The leftover LF at the start of each line is removed by the Trim calls
            ' below.
            Dim Zeilen As String() = Inhalt.Split(Environment.NewLine)
            For Each Zeile In Zeilen
                If Zeile Is Nothing = False AndAlso Zeile.Trim.Length > 0 Then
                    Dim Werte As String() = Zeile.Trim.Split(";")
                    If Werte.Length = 6 Then
                        Dim TemporaereVariable As Integer = 0
                        If Int32.TryParse(Werte(2), TemporaereVariable) AndAlso TemporaereVariable > 0 Then
                            Dim ZeilenProdukt As eProdukt = eProdukt.GEORG
                            ' The string field is compared with the integer Case values through
                            ' late-bound conversion. Numbers without a Case keep the default
                            ' product set just above.
                            Select Case Werte(2)
                                Case 1
                                    ZeilenProdukt = eProdukt.GEORG
                                Case 6
                                    ZeilenProdukt = eProdukt.GEO8
                                Case 7
                                    ZeilenProdukt = eProdukt.GeoMobile
                                Case 8
                                    ZeilenProdukt = eProdukt.GeoMapper
                                Case 10
                                    ZeilenProdukt = eProdukt.NASViewerStandalone
                            End Select

                            Dim Updatelimit As Date? = Nothing
                            Dim TempDate As Date
                            ' The date is parsed with the current culture; an unparsable date
                            ' counts as no date, so a matching row then blocks every build.
                            If DateTime.TryParse(Werte(4), TempDate) Then
                                Updatelimit = TempDate.Date
                            End If
                            ' The first match criterion compares the trimmed owner name exactly
                            ' with Büroname.
                            If String.IsNullOrWhiteSpace(Werte(0)) = False Then
                                If Werte(0).Trim = Me.Büroname Then
                                    If Me.Produkt = ZeilenProdukt Then
                                        If Not Updatelimit Is Nothing Then
                                            If DateTime.Compare(RetrieveLinkerTimestamp.Date, Updatelimit.Value.Date) >= 0 Then
                                                Return True
                                            End If
                                        Else
                                            Return True
                                        End If
                                    End If
                                End If
                            End If
                            ' The second match criterion compares the stored hash with the hash of
                            ' Identifikation, so a row can block a license without naming its
                            ' owner.
                            If String.IsNullOrWhiteSpace(Werte(1)) = False Then
                                Dim DeviceID As String = Werte(1).Trim
                                If DeviceID = Me.GenerateHash(Me.Identifikation) Then
                                    If Me.Produkt = ZeilenProdukt Then
                                        If Not Updatelimit Is Nothing Then
                                            If DateTime.Compare(RetrieveLinkerTimestamp.Date, Updatelimit.Value.Date) >= 0 Then
                                                Return True
                                            End If
                                        Else
                                            Return True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Else
            'Die Blacklist ist NICHT echt..... Es kann daher kein weiteres Akt. Update stattfinden.
            'Lizenz MUSS aktiviert bleiben.
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Allows downloads unless updates are disabled, or the accepted key equals the hash of an
    ''' entry in ZusatzSoftlocksOhneInternetUpdate. When no key has been accepted yet, it first runs
    ''' IstGültigeLizenz(False), which may contact the watcher or show the hardlock dialog.
    ''' </summary>
    Public Function getDarfLizenzImInternetAktualisiertWerden() As Boolean
        If _IstInternetUpdateDeaktiviert = False Then
            If _AktivierteDongleKennung = String.Empty Then IstGültigeLizenz(False)
            ' This reads the backing field, which can be Nothing after deserialization; that case
            ' goes to the Else branch and allows the update.
            If _AktivierteDongleKennung IsNot Nothing AndAlso _AktivierteDongleKennung.Length > 0 AndAlso _ZusatzSoftlocksOhneInternetUpdate IsNot Nothing AndAlso _ZusatzSoftlocksOhneInternetUpdate.Any Then
                'Checke die ZusatzSoftlocks
                For Each s In _ZusatzSoftlocksOhneInternetUpdate
                    If _AktivierteDongleKennung = GenerateHash(s) Then
                        'ausgenommener Softlock gefunden
                        Return False
                    End If
                Next
                Return True
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Short form of the check, with no watcher activation and no INI path.
    ''' </summary>
    Public Function IstGültigeLizenz(NurLokal As Boolean) As Boolean
        Return IstGültigeLizenz(NurLokal, False, "", False)
    End Function

    Dim _Büroname As String = String.Empty
    Property Büroname As String
        Get
            Return _Büroname
        End Get
        Set(value As String)
            _Büroname = value
        End Set
    End Property

    Dim _Georg As LizenzModul = New LizenzModul
    Property Georg As LizenzModul
        Get
            ' Each module getter fills a Nothing field through CheckModul, then stamps the display
            ' name and license name. The display name must match istMittwochAusschluß's list and
            ' the module-name test in IstGültig for those rules to apply.
            _Georg = CheckModul(_Georg)
            _Georg.SetName("GEORG")
            _Georg.Lizenzname = "Georg_Grundmodul"
            Return _Georg
        End Get
        Set(value As LizenzModul)
            value.SetName("GEORG")
            value.Lizenzname = "Georg_Grundmodul"
            _Georg = value
        End Set
    End Property

    Dim _GewinnUndVerlust As LizenzModul = New LizenzModul()
    Property GewinnUndVerlust As LizenzModul
        Get
            _GewinnUndVerlust = CheckModul(_GewinnUndVerlust)
            _GewinnUndVerlust.SetName("Gewinn + Verlust")
            _GewinnUndVerlust.Lizenzname = "Georg_GV"
            Return _GewinnUndVerlust
        End Get
        Set(value As LizenzModul)
            value.SetName("Gewinn + Verlust")
            ' The setter stamps the license name onto _Georg before replacing the field, so
            ' assigning this module changes the main module's Lizenzname.
            _Georg.Lizenzname = "Georg_GV"
            _GewinnUndVerlust = value
        End Set
    End Property

    Dim _TIM As LizenzModul = New LizenzModul()
    Property TIM As LizenzModul
        Get
            _TIM = CheckModul(_TIM)
            _TIM.SetName("TIM")
            _TIM.Lizenzname = "Georg_TIM"
            Return _TIM
        End Get
        Set(value As LizenzModul)
            value.SetName("TIM")
            value.Lizenzname = "Georg_TIM"
            _TIM = value
        End Set
    End Property

    Dim _TIM_Light As LizenzModul = New LizenzModul()
    Property TIM_Light As LizenzModul
        Get
            _TIM_Light = CheckModul(_TIM_Light)
            _TIM_Light.SetName("TIM-Light")
            _TIM_Light.Lizenzname = "Georg_TIM_Light"
            Return _TIM_Light
        End Get
        Set(value As LizenzModul)
            value.SetName("TIM-Light")
            value.Lizenzname = "Georg_TIM_Light"
            _TIM_Light = value
        End Set
    End Property

    Dim _GN As LizenzModul = New LizenzModul()
    Property GN As LizenzModul
        Get
            _GN = CheckModul(_GN)
            _GN.SetName("Grenzniederschrift")
            _GN.Lizenzname = "Georg_GN"
            Return _GN
        End Get
        Set(value As LizenzModul)
            value.SetName("Grenzniederschrift")
            value.Lizenzname = "Georg_GN"
            _GN = value
        End Set
    End Property

    Dim _GRZ As LizenzModul = New LizenzModul()
    Property GRZ As LizenzModul
        Get
            _GRZ = CheckModul(_GRZ)
            _GRZ.SetName("GRZ/GFZ")
            _GRZ.Lizenzname = "Georg_GrzGfz"
            Return _GRZ
        End Get
        Set(value As LizenzModul)
            value.SetName("GRZ/GFZ")
            value.Lizenzname = "Georg_GrzGfz"
            _GRZ = value
        End Set
    End Property

    Dim _GT As LizenzModul = New LizenzModul()
    Property GT As LizenzModul
        Get
            _GT = CheckModul(_GT)
            ' IstGültig compares this display name with its free-day exception, so renaming it
            ' would change that rule.
            _GT.SetName("GT")
            _GT.Lizenzname = "Georg_GT"
            Return _GT
        End Get
        Set(value As LizenzModul)
            value.SetName("GT")
            value.Lizenzname = "Georg_GT"
            _GT = value
        End Set
    End Property

    Dim _CTRL1 As LizenzModul = New LizenzModul()
    Property CTRL1 As LizenzModul
        Get
            _CTRL1 = CheckModul(_CTRL1)
            _CTRL1.SetName("Controlling 1")
            _CTRL1.Lizenzname = "Georg_Ctrl1"
            Return _CTRL1
        End Get
        Set(value As LizenzModul)
            value.SetName("Controlling 1")
            value.Lizenzname = "Georg_Ctrl1"
            _CTRL1 = value
        End Set
    End Property

    Dim _CTRL2 As LizenzModul = New LizenzModul()
    Property CTRL2 As LizenzModul
        Get
            _CTRL2 = CheckModul(_CTRL2)
            _CTRL2.SetName("Controlling 2")
            _CTRL2.Lizenzname = "Georg_Ctrl2"
            Return _CTRL2
        End Get
        Set(value As LizenzModul)
            value.SetName("Controlling 2")
            value.Lizenzname = "Georg_Ctrl2"
            _CTRL2 = value
        End Set
    End Property

    Dim _Viewer As LizenzModul = New LizenzModul()
    Property Viewer As LizenzModul
        Get
            _Viewer = CheckModul(_Viewer)
            _Viewer.SetName("Georg Viewer")
            _Viewer.Lizenzname = "Georg_Viewer"
            Return _Viewer
        End Get
        Set(value As LizenzModul)
            value.SetName("Georg Viewer")
            value.Lizenzname = "Georg_Viewer"
            _Viewer = value
        End Set
    End Property

    Dim _Stechuhr As LizenzModul = New LizenzModul()
    Property Stechuhr As LizenzModul
        Get
            _Stechuhr = CheckModul(_Stechuhr)
            _Stechuhr.SetName("Stechuhr")
            _Stechuhr.Lizenzname = "Georg_Stechuhr"
            Return _Stechuhr
        End Get
        Set(value As LizenzModul)
            value.SetName("Stechuhr")
            value.Lizenzname = "Georg_Stechuhr"
            _Stechuhr = value
        End Set
    End Property

    Dim _ClientServer As LizenzModul = New LizenzModul()
    ''' <summary>
    ''' Returns the same field as ClientServer but skips its getter, so the Nothing filling and name
    ''' stamping happen only when ClientServer is read.
    ''' </summary>
    ReadOnly Property PRO As LizenzModul
        Get
            Return _ClientServer
        End Get
    End Property

    Property ClientServer As LizenzModul
        Get
            _ClientServer = CheckModul(_ClientServer)
            _ClientServer.SetName("GEORG.NET Pro")
            _ClientServer.Lizenzname = "Georg_Pro"
            Return _ClientServer
        End Get
        Set(value As LizenzModul)
            value.SetName("GEORG.NET Pro")
            value.Lizenzname = "Georg_Pro"
            _ClientServer = value
        End Set
    End Property

    Dim _Nummernlisten As LizenzModul = New LizenzModul()
    Property Nummernlisten As LizenzModul
        Get
            _Nummernlisten = CheckModul(_Nummernlisten)
            _Nummernlisten.SetName("Nummernliste")
            _Nummernlisten.Lizenzname = "Georg_Nrnliste"
            Return _Nummernlisten
        End Get
        Set(value As LizenzModul)
            value.SetName("Nummernliste")
            value.Lizenzname = "Georg_Nrnliste"
            _Nummernlisten = value
        End Set
    End Property

    Dim _ScriptExport As LizenzModul = New LizenzModul()
    Property ScriptExport As LizenzModul
        Get
            _ScriptExport = CheckModul(_ScriptExport)
            _ScriptExport.SetName("Script-Export")
            _ScriptExport.Lizenzname = "Georg_Script"
            Return _ScriptExport
        End Get
        Set(value As LizenzModul)
            value.SetName("Script-Export")
            value.Lizenzname = "Georg_Script"
            _ScriptExport = value
        End Set
    End Property


    Dim _DigiDoc As LizenzModul = New LizenzModul()
    Property DigiDoc As LizenzModul
        Get
            _DigiDoc = CheckModul(_DigiDoc)
            _DigiDoc.SetName("DigiDoc")
            _DigiDoc.Lizenzname = "Georg_DigiDoc"
            Return _DigiDoc
        End Get
        Set(value As LizenzModul)
            value.SetName("DigiDoc")
            value.Lizenzname = "Georg_DigiDoc"
            _DigiDoc = value
        End Set
    End Property

    Dim _AlkisModul As LizenzModul = New LizenzModul()
    Property AlkisModul As LizenzModul
        Get
            _AlkisModul = CheckModul(_AlkisModul)
            _AlkisModul.SetName("ALKIS")
            _AlkisModul.Lizenzname = "Georg_Alkis"
            Return _AlkisModul
        End Get
        Set(value As LizenzModul)
            value.SetName("ALKIS")
            value.Lizenzname = "Georg_Alkis"
            _AlkisModul = value
        End Set
    End Property

    Dim _Fahrtenbuch As LizenzModul = New LizenzModul()
    Property Fahrtenbuch As LizenzModul
        Get
            _Fahrtenbuch = CheckModul(_Fahrtenbuch)
            _Fahrtenbuch.SetName("Fahrtenbuch")
            _Fahrtenbuch.Lizenzname = "Georg_Fahrtenbuch"
            Return _Fahrtenbuch
        End Get
        Set(value As LizenzModul)
            value.SetName("Fahrtenbuch")
            value.Lizenzname = "Georg_Fahrtenbuch"
            _Fahrtenbuch = value
        End Set
    End Property

    Dim _RissOnline As LizenzModul = New LizenzModul()
    ''' <summary>
    ''' The Description attribute carries a readable label that reflection-based code can display
    ''' for this module.
    ''' </summary>
    <System.ComponentModel.Description("Online-Abruf für Risse")>
    Property RissOnline As LizenzModul
        Get
            _RissOnline = CheckModul(_RissOnline)
            _RissOnline.SetName("Riss Online-Abruf")
            _RissOnline.Lizenzname = "Georg_RissOnline"
            Return _RissOnline
        End Get
        Set(value As LizenzModul)
            value.SetName("Riss Online-Abruf")
            value.Lizenzname = "Georg_RissOnline"
            _RissOnline = value
        End Set
    End Property

    Dim _RissLogImport As LizenzModul = New LizenzModul()
    <System.ComponentModel.Description("Riss Log-Import (Für Ämter)")>
    Property RissLogImport As LizenzModul
        Get
            _RissLogImport = CheckModul(_RissLogImport)
            _RissLogImport.SetName("Riss Log-Import (Für Ämter)")
            _RissLogImport.Lizenzname = "Georg_RissLogImport"
            Return _RissLogImport
        End Get
        Set(value As LizenzModul)
            value.SetName("Riss Log-Import (Für Ämter)")
            value.Lizenzname = "Georg_RissLogImport"
            _RissLogImport = value
        End Set
    End Property

    Dim _GEORGtoGo As New LizenzModul()
    Property GEORGtoGo As LizenzModul
        Get
            _GEORGtoGo = CheckModul(_GEORGtoGo)
            _GEORGtoGo.SetName("Georg-ToGo")
            _GEORGtoGo.Lizenzname = "Georg_To_Go"
            Return _GEORGtoGo
        End Get
        Set(value As LizenzModul)
            value.SetName("Georg-ToGo")
            value.Lizenzname = "Georg_To_Go"
            _GEORGtoGo = value
        End Set
    End Property

    Dim _GT_Outlook As LizenzModul = New LizenzModul()
    Property GT_Outlook As LizenzModul
        Get
            ' IstGültig reads this module through the shared Lizenz link when deciding the
            ' free-day exception.
            _GT_Outlook = CheckModul(_GT_Outlook)
            _GT_Outlook.SetName("GT-Outlook")
            _GT_Outlook.Lizenzname = "Georg_GT_Outlook"
            Return _GT_Outlook
        End Get
        Set(value As LizenzModul)
            value.SetName("GT-Outlook")
            value.Lizenzname = "Georg_GT_Outlook"
            _GT_Outlook = value
        End Set
    End Property


    Dim _OnlineKundenModul As LizenzModul = New LizenzModul()
    Property OnlineKundenModul As LizenzModul
        Get
            _OnlineKundenModul = CheckModul(_OnlineKundenModul)
            _OnlineKundenModul.SetName("Online-Kundenmodul")
            _OnlineKundenModul.Lizenzname = "Georg_OnlineKundenmodul"
            Return _OnlineKundenModul
        End Get
        Set(value As LizenzModul)
            value.SetName("Online-Kundenmodul")
            value.Lizenzname = "Georg_OnlineKundenmodul"
            _OnlineKundenModul = value
        End Set
    End Property

    Dim _NasViewer As LizenzModul = New LizenzModul()
    Property NASViewer As LizenzModul
        Get
            _NasViewer = CheckModul(_NasViewer)
            _NasViewer.SetName("NAS-Viewer")
            _NasViewer.Lizenzname = "Georg_NasViewer"
            Return _NasViewer
        End Get
        Set(value As LizenzModul)
            value.SetName("NAS-Viewer")
            value.Lizenzname = "Georg_NasViewer"
            _NasViewer = value
        End Set
    End Property

    Dim _NasViewerExport As LizenzModul = New LizenzModul()
    Property NASViewerExport As LizenzModul
        Get
            _NasViewerExport = CheckModul(_NasViewerExport)
            _NasViewerExport.SetName("NAS-Viewer Export")
            _NasViewerExport.Lizenzname = "Georg_NasViewerExport"
            Return _NasViewerExport
        End Get
        Set(value As LizenzModul)
            value.SetName("NAS-Viewer Export")
            value.Lizenzname = "Georg_NasViewerExport"
            _NasViewerExport = value
        End Set
    End Property

    Dim _DHK As LizenzModul = New LizenzModul()
    Property DHK As LizenzModul
        Get
            _DHK = CheckModul(_DHK)
            _DHK.SetName("IXRITRA-DHK")
            _DHK.Lizenzname = "IXRITRA_DHK"
            Return _DHK
        End Get
        Set(value As LizenzModul)
            value.SetName("IXRITRA-DHK")
            value.Lizenzname = "IXRITRA_DHK"
            _DHK = value
        End Set
    End Property

    Dim _ProBAUG As LizenzModul = New LizenzModul()
    Property ProBAUG As LizenzModul
        Get
            _ProBAUG = CheckModul(_ProBAUG)
            _ProBAUG.SetName("ProBAUG-Import")
            _ProBAUG.Lizenzname = "ProBAUG_Import"
            Return _ProBAUG
        End Get
        Set(value As LizenzModul)
            value.SetName("ProBAUG-Import")
            value.Lizenzname = "ProBAUG_Import"
            _ProBAUG = value
        End Set
    End Property

    Dim _RNGVerfahren As LizenzModul = New LizenzModul()
    Property RNGVerfahren As LizenzModul
        Get
            _RNGVerfahren = CheckModul(_RNGVerfahren)
            _RNGVerfahren.SetName("RNG-Verfahren")
            _RNGVerfahren.Lizenzname = "Georg_RNGVerfahren"
            Return _RNGVerfahren
        End Get
        Set(value As LizenzModul)
            value.SetName("RNG-Verfahren")
            value.Lizenzname = "Georg_RNGVerfahren"
            _RNGVerfahren = value
        End Set
    End Property


    Dim _GISExport As LizenzModul = New LizenzModul()
    Property GISExport As LizenzModul
        Get
            _GISExport = CheckModul(_GISExport)
            _GISExport.SetName("GIS-Export")
            _GISExport.Lizenzname = "Georg_GISExport"
            Return _GISExport
        End Get
        Set(value As LizenzModul)
            value.SetName("GIS-Export")
            value.Lizenzname = "Georg_GISExport"
            _GISExport = value
        End Set
    End Property

    Dim _DMS_Anbindung As LizenzModul = New LizenzModul()
    Property DMS_Anbindung As LizenzModul
        Get
            _DMS_Anbindung = CheckModul(_DMS_Anbindung)
            _DMS_Anbindung.SetName("DMS-Anbindung")
            _DMS_Anbindung.Lizenzname = "Georg_DMS"
            Return _DMS_Anbindung
        End Get
        Set(value As LizenzModul)
            value.SetName("DMS-Anbindung")
            value.Lizenzname = "Georg_DMS"
            _DMS_Anbindung = value
        End Set
    End Property

    Dim _Analyse As LizenzModul = New LizenzModul()
    Property Analyse As LizenzModul
        Get
            _Analyse = CheckModul(_Analyse)
            _Analyse.SetName("Analyse")
            _Analyse.Lizenzname = "Georg_Analyse"
            Return _Analyse
        End Get
        Set(value As LizenzModul)
            value.SetName("Analyse")
            value.Lizenzname = "Georg_Analyse"
            _Analyse = value
        End Set
    End Property


    ''' <summary>
    ''' Finds the key of the lock this license uses and returns its hash for IstGültigeLizenz. A
    ''' remoted or local watcher supplies the USB-stick serial or server softlock ID. The registry
    ''' supplies the softlock ID. With no identification or lock type Ohne, the identification hash
    ''' is returned. An empty string means nothing was found.
    ''' </summary>
    Public Function SucheLizenzSchlüssel(NurLokal As Boolean, Optional Suchort As eSuchort = eSuchort.None) As String
        ' Plain And evaluates both sides. When Identifikation is empty or the type is Ohne, the
        ' Else branch returns the identification hash.
        If Me.Identifikation.Length > 0 And HardlockArt <> HardlockArtEnum.Ohne Then
            'Für GSUSBHLWSERVER
            Dim UsbHlW As New USBHardlockWaechter
            ' And binds tighter than Or. The remote proxy is prepared when NurLokal is False with
            ' a watcher-based type, or whenever the watcher flag is set regardless of type.
            If NurLokal = False And ((HardlockArt = HardlockArtEnum.GsUsbHardlock) Or (HardlockArt = HardlockArtEnum.GSServerSideSoftlock)) Or _USBHardlockWächterAktivieren Then

                If IO.File.Exists(_PfadZurGsUsbHlwINI) Then
                    UsbHlW.INIPfad = _PfadZurGsUsbHlwINI
                End If

                ' Stores the server address in the field that USBHLAdresse exposes; the address
                ' comes from the given INI file or from the watcher's own default.
                _USBHLAdresse = UsbHlW.getHardlockServerAdresse

                If USBHLAdresse.Length > 0 Then
                    Log("Verwende Hardlock Treiber: tcp://" & USBHLAdresse.Trim & "/USBHardlockWaechter.rem")
                    ' Activator.GetObject creates a .NET Remoting TCP proxy without contacting the
                    ' server; the first method call on it is what reaches the host.
                    _AktiverUSBHardlockWächter = Activator.GetObject(GetType(USBHardlockWaechter), "tcp://" & USBHLAdresse.Trim & "/USBHardlockWaechter.rem")
                End If
            End If


            ' Hardlock type: after the dialog the process kills itself, so callers never get a
            ' result from this branch.
            If HardlockArt = HardlockArtEnum.Hardlock Then
                'Kein IXRITRA USB-Hardlock angesteckt
                'Aladdin-Hardlock erwartet
                If _USBHardlockWächterAktivieren = False Then
                    If _AktiverUSBHardlockWächter IsNot Nothing Then
                        _AktiverUSBHardlockWächter = Nothing
                    End If
                End If
                Using Frm As New frmAladinHardlockMeldung(Me.Büroname)
                    Frm.ShowDialog()
                    'Jetzt beenden für Aladin
                    System.Diagnostics.Process.GetCurrentProcess.Kill()
                End Using
                Return String.Empty
            Else
                If HardlockArt = HardlockArtEnum.GsUsbHardlock Then

                    ' Remote path: the proxy is used for one call and then dropped, unless the
                    ' watcher flag keeps it for AktiverUSBHardlockWächter.
                    If USBHLAdresse.Length > 0 And NurLokal = False Then
                        'Falls Port vorhanden ist

                        Dim Schlüssel As String
                        Schlüssel = AktiverUSBHardlockWächter.getUSBSeriennummer("KENNUNG_PLATZHALTER", "")
                        Console.WriteLine("gefundene USB Seriennummer: " & Schlüssel)
                        If _USBHardlockWächterAktivieren = False Then
                            _AktiverUSBHardlockWächter = Nothing
                        End If
                        If Schlüssel.Length > 0 Then
                            Return GenerateHash(Schlüssel)
                        Else
                            Return String.Empty
                        End If
                    ElseIf NurLokal Then
                        'Falls kein Port vorhanden ist
                        Dim UsbHlW1 As New USBHardlockWaechter
                        Dim Schlüssel As String
                        Schlüssel = UsbHlW1.getUSBSeriennummer("KENNUNG_PLATZHALTER", "")
                        If Schlüssel.Length > 0 Then
                            Return GenerateHash(Schlüssel)
                        Else
                            Return String.Empty
                        End If
                    Else
                        Return String.Empty
                    End If
                Else
                    ' Server-side softlock: the same remote-or-local pattern, but the watcher is
                    ' asked for an ID for the current Produkt.
                    If HardlockArt = HardlockArtEnum.GSServerSideSoftlock Then
                        If USBHLAdresse.Length > 0 And NurLokal = False Then
                            'Falls Port vorhanden ist

                            Dim Schlüssel As String
                            Schlüssel = AktiverUSBHardlockWächter.getServerSoftlockId(Produkt, "KENNUNG_PLATZHALTER")
                            Log("gefundene Seriennummer: " & Schlüssel)
                            If _USBHardlockWächterAktivieren = False Then
                                _AktiverUSBHardlockWächter = Nothing
                            End If
                            If Schlüssel.Length > 0 Then
                                Return GenerateHash(Schlüssel)
                            Else
                                Return String.Empty
                            End If
                        ElseIf NurLokal Then
                            'Falls kein Port vorhanden ist
                            Dim UsbHlW1 As New USBHardlockWaechter

                            Dim Schlüssel As String
                            Schlüssel = UsbHlW1.getServerSoftlockId(Produkt, "KENNUNG_PLATZHALTER")
                            If Schlüssel.Length > 0 Then
                                Return GenerateHash(Schlüssel)
                            Else
                                Return String.Empty
                            End If
                        Else
                            Return String.Empty
                        End If
                    Else
                        'Registrierung eines Softlocks
                        Dim LizenzSchlüsseln As String = SoftlockId()
                        Dim Schlüssel As String
                        Schlüssel = GenerateHash(LizenzSchlüsseln)
                        Return Schlüssel
                    End If
                End If
            End If
        Else
            Return GenerateHash(Me.Identifikation)
        End If
    End Function

    ''' <summary>
    ''' Returns the softlock ID stored in the registry, or else a double hash of the current tick
    ''' count; the generated value is not written back.
    ''' </summary>
    Function SoftlockId() As String
        Dim res As String = Me.DeviceID_bei_Softlockerstellung
        If res.Trim <> String.Empty Then
            Return res
        Else
            'Keine SoftlockID auf diesem PC vorhanden
            res = Now.Ticks
            Return GenerateHash(GenerateHash(res))
        End If
    End Function

    ''' <summary>
    ''' Reads the softlock ID from the local-machine hive first, then from the current-user hive,
    ''' and copies a current-user value into local machine. Values are stored reversed, so
    ''' StrReverse turns a stored "CBA" back into "ABC". The setter writes both hives and ignores
    ''' local-machine failures. Each read writes several log lines.
    ''' </summary>
    Public Property DeviceID_bei_Softlockerstellung As String
        Get
            Log("DeviceID_bei_Softlockerstellung")
            Log("ID" & CInt(Produkt))
            Dim tmp As String = DeviceID_bei_Softlockerstellung_LocalMachine
            Log("DeviceID_bei_Softlockerstellung_LocalMachine: " & DeviceID_bei_Softlockerstellung_LocalMachine)
            If tmp = String.Empty Then
                Dim tmp_CurrentUser As String = StrReverse(RegRead_CurrentUser("Software\Microsoft\IdentitySL", "ID" & CInt(Produkt), ""))
                If tmp_CurrentUser <> String.Empty Then DeviceID_bei_Softlockerstellung_LocalMachine = tmp_CurrentUser
                Log("tmp_CurrentUser" & tmp_CurrentUser)
                Return tmp_CurrentUser
            Else
                Return tmp
            End If
        End Get
        Set(value As String)
            RegWrite_CurrentUser("Software\Microsoft\IdentitySL", "ID" & CInt(Produkt), StrReverse(value))
            Try
                RegWrite_LocalMachine("Software\Microsoft\IdentitySL", "ID" & CInt(Produkt), StrReverse(value))
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' CreateSubKey opens the key or creates it, so even a read leaves the key in place. An empty
    ''' path returns the default without touching the registry.
    ''' </summary>
    Public Function RegRead_CurrentUser(Pfad As String, Feldname As String, Optional DefaultWert As String = "") As String
        If Pfad = String.Empty Then
            Return DefaultWert
        Else
            Return CStr(Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Pfad).GetValue(Feldname, DefaultWert))
        End If
    End Function

    Public Sub RegWrite_CurrentUser(Pfad As String, Feldname As String, Wert As Object)
        If Pfad = String.Empty Then Return
        If Wert Is Nothing Then Wert = String.Empty
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Pfad).SetValue(Feldname, Wert)
    End Sub

    Private Property DeviceID_bei_Softlockerstellung_LocalMachine As String
        Get
            Return StrReverse(RegRead_LocalMachine("Software\Microsoft\IdentitySL", "ID" & CInt(Produkt), ""))
        End Get
        Set(value As String)
            RegWrite_LocalMachine("Software\Microsoft\IdentitySL", "ID" & CInt(Produkt), StrReverse(value))
        End Set
    End Property

    ''' <summary>
    ''' Reads the value from the 64-bit registry view first, then the 32-bit view. A value found
    ''' only in the 32-bit view is copied into the 64-bit view. A missing key makes OpenSubKey
    ''' return Nothing, whose GetValue throws, so CreateSubKey is tried instead. Any failure ends in
    ''' an empty string.
    ''' </summary>
    Public Function RegRead_LocalMachine(Pfad As String, Feldname As String, Optional DefaultWert As String = "") As String
        Try
            If Pfad = String.Empty Then
                Return DefaultWert
            End If
            Dim Wert64 As String = String.Empty
            Dim Schlüssel64 As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
            Try
                Wert64 = CStr(Schlüssel64.OpenSubKey(Pfad, False).GetValue(Feldname, DefaultWert))
            Catch ex64 As Exception
                Try
                    Wert64 = CStr(Schlüssel64.CreateSubKey(Pfad).GetValue(Feldname, DefaultWert))
                Catch ex64Neu As Exception
                End Try
            End Try
            If String.IsNullOrEmpty(Wert64) Then
                Dim Wert32 As String = String.Empty
                Dim Schlüssel32 As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
                Try
                    Wert32 = CStr(Schlüssel32.OpenSubKey(Pfad, False).GetValue(Feldname, DefaultWert))
                Catch ex32 As Exception
                    Try
                        Wert32 = CStr(Schlüssel32.CreateSubKey(Pfad).GetValue(Feldname, DefaultWert))
                    Catch ex32Neu As Exception
                    End Try
                End Try
                If Not String.IsNullOrEmpty(Wert32) Then
                    Try
                        Schlüssel64.CreateSubKey(Pfad).SetValue(Feldname, Wert32)
                    Catch exSchreiben As Exception
                    End Try
                End If
                Return Wert32
            End If
            Return Wert64
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Writes the value to both the 32-bit and 64-bit views; each write fails on its own and
    ''' silently, so one view may end up updated without the other.
    ''' </summary>
    Public Sub RegWrite_LocalMachine(Pfad As String, Feldname As String, Wert As Object)
        Try
            If Pfad = String.Empty Then Return
            If Wert Is Nothing Then Wert = String.Empty
            Try
                Dim Schlüssel32 As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
                Schlüssel32.CreateSubKey(Pfad).SetValue(Feldname, Wert)
            Catch ex32 As Exception
            End Try
            Try
                Dim Schlüssel64 As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                Schlüssel64.CreateSubKey(Pfad).SetValue(Feldname, Wert)
            Catch ex64 As Exception
            End Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Keeps only letters A–Z and digits, testing in upper case but keeping the original case; for
    ''' example "ab-12 c" becomes "ab12c". It walks backwards so removals do not shift characters it
    ''' has not visited.
    ''' </summary>
    Private Function RemoveUseLess(st As String) As String
        Dim Zeichen As Char
        For i As Integer = st.Length - 1 To 0 Step -1
            Zeichen = Char.ToUpper(st(i))
            If (Zeichen < "A"c OrElse Zeichen > "Z"c) AndAlso (Zeichen < "0"c OrElse Zeichen > "9"c) Then
                st = st.Remove(i, 1)
            End If
        Next
        Return st
    End Function

    ''' <summary>
    ''' Queries a WMI class whose name, like the property name, is decoded by StringEntschlüsseln
    ''' from the encoded arguments. It returns the property of the first instance that can be read
    ''' as text; an instance where that throws, for example on a Nothing value, is skipped. Returns
    ''' an empty string when none works.
    ''' </summary>
    Private Function RunQuery(TableName As String, MethodName As String) As String
        Dim Abfrage As New ManagementObjectSearcher("Select * from Win32_" & StringEntschlüsseln(TableName, "<xml><georg></georg></xml>"))
        For Each Eintrag As ManagementObject In Abfrage.Get
            Try
                Return Eintrag(StringEntschlüsseln(MethodName, "<xml><georg></georg></xml>")).ToString
            Catch ex As Exception
            End Try
        Next
        Return ""
    End Function

    ''' <summary>
    ''' An empty argument hashes Büroname instead, so an empty Identifikation produces the same hash
    ''' as the owner name.
    ''' </summary>
    Public Function GenerateHash(Optional Bezeichnung As String = "") As String
        If Bezeichnung = String.Empty Then
            Bezeichnung = Me.Büroname
        End If
        Return Klassen.Verschlüsselung.MD5.GETMD5Hash(Bezeichnung)
    End Function

    ''' <summary>
    ''' Remote watcher proxy set by SucheLizenzSchlüssel. It is kept only while the watcher flag was
    ''' set during the last lookup.
    ''' </summary>
    Dim _AktiverUSBHardlockWächter As USBHardlockWaechter = Nothing
    Public Function AktiverUSBHardlockWächter() As USBHardlockWaechter
        Return _AktiverUSBHardlockWächter
    End Function


#Region "Prop. Werte dieses Objekts"
    Dim _USBHLAdresse As String = ""
    ReadOnly Property USBHLAdresse As String
        Get
            Return _USBHLAdresse
        End Get
    End Property
    Dim _HardlockName As String = ""
    ReadOnly Property Ausgelesener_HardlockName As String
        Get
            Return _HardlockName
        End Get
    End Property

    Dim _Status As Integer = -1
    ReadOnly Property HLStatus As Integer
        Get
            Return _Status
        End Get
    End Property
#End Region

    ''' <summary>
    ''' ByRef means a Nothing field passed in is replaced in place and the new module is also
    ''' returned.
    ''' </summary>
    Public Shared Function CheckModul(ByRef Modul As LizenzModul) As LizenzModul
        If Modul Is Nothing Then
            Modul = New LizenzModul
        End If
        Return Modul
    End Function

    ''' <summary>
    ''' Defaults to Ohne, for which SucheLizenzSchlüssel returns the identification hash and the
    ''' license check passes.
    ''' </summary>
    Public Property HardlockArt As HardlockArtEnum = HardlockArtEnum.Ohne
    Public Property Lizenzgeber As eLizenzgeber = eLizenzgeber.IXRITRA
    Public Property Kundenadresse As String
    Private _ZusatzSoftlocks As List(Of String) = New List(Of String)
    ''' <summary>
    ''' The getter replaces a Nothing list, for example after deserialization, so callers can
    ''' iterate without checking for Nothing.
    ''' </summary>
    Public Property Zusatzsoftlocks As List(Of String)
        Get
            If _ZusatzSoftlocks Is Nothing Then
                _ZusatzSoftlocks = New List(Of String)
            End If
            Return _ZusatzSoftlocks
        End Get
        Set(value As List(Of String))
            _ZusatzSoftlocks = value
        End Set
    End Property
    Private _ZusatzSoftlocksOhneInternetUpdate As List(Of String) = New List(Of String)
    Property ZusatzSoftlocksOhneInternetUpdate As List(Of String)
        Get
            If _ZusatzSoftlocksOhneInternetUpdate Is Nothing Then
                _ZusatzSoftlocksOhneInternetUpdate = New List(Of String)
            End If
            Return _ZusatzSoftlocksOhneInternetUpdate
        End Get
        Set(value As List(Of String))
            _ZusatzSoftlocksOhneInternetUpdate = value
        End Set
    End Property
    'Hier keine Eigenschaften einführen

    Dim _IstInternetUpdateDeaktiviert As Boolean
    ''' <summary>
    ''' When True, getDarfLizenzImInternetAktualisiertWerden returns False, so
    ''' LizenzDateiAktualisieren skips downloads once the interval has passed.
    ''' </summary>
    Public Property IstInternetUpdateDeaktiviert As Boolean
        Get
            Return _IstInternetUpdateDeaktiviert
        End Get
        Set(value As Boolean)
            _IstInternetUpdateDeaktiviert = value
        End Set
    End Property

    Dim _InternetUpdateIntervall As Integer = 0
    ''' <summary>
    ''' Minimum age in days of the license file before LizenzDateiAktualisieren tries a download
    ''' while the interval is respected.
    ''' </summary>
    Public Property InternetUpdateIntervall As Integer
        Get
            Return _InternetUpdateIntervall
        End Get
        Set(value As Integer)
            _InternetUpdateIntervall = value
        End Set
    End Property

    Public ReadOnly Property InternetUpdateErrorIntervall As Integer
        Get
            Return _InternetUpdateErrorIntervall
        End Get
    End Property

    Dim _ProduktGEO As XMLErweiterung4 = New XMLErweiterung4
    ''' <summary>
    ''' Sub-license object for another product; the getter recreates it when it is Nothing, so it is
    ''' never returned as Nothing.
    ''' </summary>
    Public Property Produkt_GEO As XMLErweiterung4
        Get
            If _ProduktGEO Is Nothing Then
                _ProduktGEO = New XMLErweiterung4
            End If
            Return _ProduktGEO
        End Get
        Set(value As XMLErweiterung4)
            _ProduktGEO = value
        End Set
    End Property

    Dim _ProduktNASViewerStandalone As XMLErweiterung5 = New XMLErweiterung5
    Public Property Produkt_NASViewerStandalone As XMLErweiterung5
        Get
            If _ProduktNASViewerStandalone Is Nothing Then
                _ProduktNASViewerStandalone = New XMLErweiterung5
            End If
            Return _ProduktNASViewerStandalone
        End Get
        Set(value As XMLErweiterung5)
            _ProduktNASViewerStandalone = value
        End Set
    End Property

End Class
