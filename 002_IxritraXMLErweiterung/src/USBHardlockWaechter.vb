Imports System.IO
Imports System.Threading
Imports System.Collections.Generic
Imports System.Net.NetworkInformation
Imports System.Net
Imports System.Net.Sockets
Imports System.Management
Imports System.Text
Imports System.Security.Cryptography

<Serializable()> _
    Public Class USBHardlockWaechter : Inherits MarshalByRefObject : Implements IDisposable

        Private _serialNumber As String
        Private _driveLetter As String
        Private Declare Function GetDriveType Lib "kernel32" Alias "GetDriveTypeA" (ByVal RootDir As String) As Int32
        Private HlStr As String = String.Empty

        ' Enthält die Pfadangabe zu Liste-USBHardlockLaufwerke.ini
        Public Property INIPfad() As String = ""

        Private listener As Socket
        Private SrvWechsel As Boolean = False

        Enum eLogin
            Eingeloggt
            KeineFreieLizenz
            LoginVerlängert
            LoginKonnteNichtVerlängertWerden
            Fehler = 99
        End Enum

        Public Sub New()
            INIPfad = System.IO.Path.Combine(System.IO.Directory.GetCurrentDirectory, "ini\GsUsbHlw.ini")
        End Sub

        Public Function getHardlockLogins(ByVal Software As eSoftware) As List(Of Anmeldung)
            SyncLock Konstanten.AktiveLizenzen
                Return (From x In Konstanten.AktiveLizenzen Where x.Software = Software Order By x.Datum Select x).ToList
            End SyncLock
        End Function

        Public Function Hardlock_Logout(ByVal ClientSN As Guid) As Boolean
            Try
                SyncLock Konstanten.AktiveLizenzen
                    Konstanten.AktiveLizenzen = (From x In Konstanten.AktiveLizenzen.AsParallel Where x.ID <> ClientSN Select x).ToList
                End SyncLock
            Catch ex As Exception
                Return False
            Finally

            End Try
            Return True
        End Function

        Public Function Hardlock_Login(ByVal ClientSN As Guid, ByVal ComputerName As String, ByVal Software As eSoftware, ByVal MaxLaufendeLizenzen As Integer) As eLogin
            Dim Büroname As String = ""
            Try
                'Neu: ComputerName$ aus der Form Computername|Büroname zerlegen
                If ComputerName.Contains("|") Then
                    Dim Teile As String() = ComputerName.Split("|"c)
                    ComputerName = Teile(0)
                    Büroname = Teile(1)
                End If
                SyncLock Konstanten.AktiveLizenzen
                    Konstanten.AktiveLizenzen = Konstanten.AktiveLizenzen.Where(Function(x) Now.Subtract(x.Datum).TotalMinutes < 1).ToList
                    Dim vgl = (From x In Konstanten.AktiveLizenzen Where x.ID = ClientSN And x.Software = Software And x.Büroname = Büroname Select x).ToList
                    If vgl.Any = False Then
                        If MaxLaufendeLizenzen > (From x In Konstanten.AktiveLizenzen Where x.Software = Software And x.Büroname = Büroname Select x).Count Then
                            Dim Neu As New Anmeldung With {.Software = Software, .ID = ClientSN, .Datum = Now, .Computername = ComputerName, .Büroname = Büroname}
                            Konstanten.AktiveLizenzen.Add(Neu)
                            Return eLogin.Eingeloggt
                        Else
                            Return eLogin.KeineFreieLizenz
                        End If
                    Else
                        For i = 0 To Konstanten.AktiveLizenzen.Count - 1
                            If vgl(i).ID = ClientSN And vgl(i).Software = Software And vgl(i).Büroname = Büroname Then
                                vgl(i).Datum = Now
                                Return eLogin.LoginVerlängert
                            End If
                        Next
                        Return eLogin.LoginKonnteNichtVerlängertWerden
                    End If
                End SyncLock
            Catch ex As Exception
                Return eLogin.Fehler
            End Try
        End Function

        ' Läd ein Verzeichnis des GeoETS-SN Server-Laufwerks. Dieses Verzeichnis ist mit der 
        ' Seriennummer von diesem Datenträger indiziert.
        Private Function getSerialNumberFromDriveLetter(ByVal driveLetter As String) As String
            _driveLetter = driveLetter.ToUpper
            If Not _driveLetter.Contains(":") Then
                _driveLetter &= ":"
            End If
            matchDriveLetterWithSerial()
            If _serialNumber Is Nothing Then _serialNumber = String.Empty
            Return _serialNumber
        End Function

        'returns the serialnumber (HardDiskId) for a given driveletter represented as string-format
        'ie "C:"
        Private Sub matchDriveLetterWithSerial()
            Dim myCollection() As String
            Dim myPhysicalDrive As String
            Dim myLogicalDrive As String
            Dim myUsbDevice As ManagementObject, myObj As ManagementObject

            Dim mySearcher As New ManagementObjectSearcher("SELECT * FROM Win32_LogicalDiskToPartition")
            For Each myUsbDevice In mySearcher.Get
                myCollection = Nothing

                myLogicalDrive = getValueInQuotes(myUsbDevice("Dependent").ToString)
                myCollection = getValueInQuotes(myUsbDevice("Antecedent").ToString).Split(",")
                myPhysicalDrive = myCollection(0).Remove(0, 6).Trim

                If myLogicalDrive = _driveLetter Then
                    Dim searchUSBSticks As New ManagementObjectSearcher("SELECT * FROM Win32_DiskDrive where InterfaceType='USB'")
                    For Each myObj In searchUSBSticks.Get
                        If myObj("Name").ToString = "\\.\PHYSICALDRIVE" & myPhysicalDrive And myObj("InterfaceType").ToString = "USB" Then
                            _serialNumber = parseSerialFromDeviceID(myObj("PNPDeviceID").ToString)
                        End If
                    Next
                End If
            Next
        End Sub

        ' parse the serial from a DeviceID string for a USB Device in the 
        ' form "USBSTOR\Disk&Ven_USB&Prod_FLASH_DRIVE&Rev_0.00\0005144D5F091BD04421183806E2&0"
        'return the serial-string in 0005144D5F091BD04421183806E2 in this example
        Private Function parseSerialFromDeviceID(ByVal deviceId As String) As String
            Dim lastPart As String()
            Dim serial As String
            Dim splitDeviceId() As String = deviceId.Split("\")
            lastPart = splitDeviceId(splitDeviceId.Length - 1).Split("&")

            serial = lastPart(0)

            Return serial
        End Function

        'Gets the value of the passed string that is enclosed by the first two quotes.
        Private Function getValueInQuotes(ByVal inValue As String) As String
            Dim sReturnValue As String = ""
            Dim pos1 As Integer = 0
            Dim pos2 As Integer = 0

            pos1 = inValue.IndexOf("""")
            pos2 = inValue.IndexOf("""", pos1 + 1)
            sReturnValue = inValue.Substring(pos1 + 1, pos2 - pos1 - 1)

            Return sReturnValue
        End Function

        ' lösch die aktulle USB Seriennummer für den lfd Geo8.Client aus unerfindlichen Gründen...
        Public Sub leereSN()
            SN.SN_TMP = ""
        End Sub

        Public Function getUSBSeriennummer(ByVal Kennung As String, Optional ByVal Laufwerk As String = "") As String
            If Kennung = "KENNUNG_PLATZHALTER" Then
                Dim dieSeriennummer As String = getUSBHardlockID(Laufwerk)
                If Not dieSeriennummer Is Nothing AndAlso dieSeriennummer.Length > 0 Then
                    Return GenerateHash(dieSeriennummer)
                Else
                    Return String.Empty
                End If
            Else
                Throw New Exception("")
            End If
        End Function
        Public Function getServerSoftlockId(ByVal Produkt As XMLErweiterung.eProdukt, ByVal Kennung As String) As String
            If Kennung = "KENNUNG_PLATZHALTER" Then
                Dim xmlErw As New XMLErweiterung With {.Produkt = Produkt}
                Return xmlErw.SoftlockId()
            Else
                Throw New Exception("")
            End If
        End Function
        Private Function getUSBHardlockID(Optional ByVal Laufwerk As String = "") As String
            Dim LW As String
            LW = Laufwerk
            If LW.Length = 0 Then
                If IO.File.Exists(INIPfad) Then
                    Dim ListeUSBHardlockLaufwerke As String() = IO.File.ReadAllLines(INIPfad)
                    For Each s In ListeUSBHardlockLaufwerke
                        If s.StartsWith("Pfad=") Then
                            LW = s.Remove(0, "Pfad=".Length)
                            Exit For
                        End If
                    Next
                Else
                    'get a grip on USB-Devicename and Serialnumber
                    Dim drives As String() = Environment.GetLogicalDrives
                    For Each d As String In drives
                        Dim dt As Integer = GetDriveType(d)

                        If (dt = 2 Or dt = 3) And d.ToLower <> "a:\" Then      'Drive must be FloppyDrive or HardDrive
                            If System.IO.File.Exists(IO.Path.Combine(d, "$GSUSBHLW$")) Then
                                LW = d
                            End If
                        End If
                    Next
                End If
            End If

            If LW.Length > 0 Then
                LW = Path.GetPathRoot(LW)
                LW = LW.Replace("\", "")
                Dim usb As New USBHardlockWaechter
                If SN.SN_TMP.Length = 0 Then
                    SN.SN_TMP = usb.getSerialNumberFromDriveLetter(LW)
                End If
                If SN.SN_TMP.Length > 0 Then
                    Return GenerateHash(SN.SN_TMP)
                Else
                    Return String.Empty
                End If
            Else
                Return String.Empty
            End If
        End Function

        Private Function GenerateHash(Optional ByVal Bezeichnung As String = "") As String
            Dim q = New UnicodeEncoding
            Dim bits = q.GetBytes(Bezeichnung & "SALT_PLATZHALTER")
            Dim Md5 As New MD5CryptoServiceProvider
            Dim hash As Byte() = Md5.ComputeHash(bits)
            Dim sg As String
            Dim sZwi As String = String.Empty
            For i As Integer = 0 To hash.Length - 1
                sg = Hex(hash(i))
                If Len(sg) = 1 Then sg = "0" & sg
                sZwi += sg
            Next
            Return sZwi
        End Function

        Public Function getHardlockServerAdresse() As String

            'get a grip on USB-Device
            If IO.File.Exists(INIPfad) Then

                Dim ListeUSBHardlockLaufwerke As String() = IO.File.ReadAllLines(INIPfad)
                For Each s In ListeUSBHardlockLaufwerke
                    If s.StartsWith("GsUsbHlw=") Then
                        Return s.Remove(0, "GsUsbHlw=".Length)
                    End If

                Next
            End If

            ' es kann sein das dieser Client SN.SN_TMP (usedHardlock) kehinen Hardlock im lfd Ordner möchte,
            ' besser im Server nach dem Administrator hören...
            ' er hört auch auf den Socket 8002

            Dim sock As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
            sock.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            Dim local As New IPEndPoint(IPAddress.Any, 8002)
            sock.Bind(local)
            Dim buffer As Byte() = New Byte(1024) {}
            sock.BeginReceive(buffer, 0, buffer.Length, SocketFlags.None, New AsyncCallback(AddressOf DataReceived), buffer)

            ' auf eine beantwortung 15 sec lang warten

            For Ende = 0 To 15
                If Not HlStr Is Nothing AndAlso HlStr.Length > 0 Then
                    If HlStr.StartsWith("GsHlWaechter_ADR_") Then

                        HlStr = HlStr.Remove(0, "GsHlWaechter_ADR_".Length)
                        sock.Close()

                        Return HlStr

                    End If
                Else
                    Thread.Sleep(1000)
                End If
            Next

            sock.Close()
            Return String.Empty

        End Function

        ' asynchrones Datenempfangen...
        Private Sub DataReceived(ByVal ar As IAsyncResult)
            Dim packet As Byte() = DirectCast(ar.AsyncState, Byte())
            Dim szBString As String

            If packet Is Nothing Then

            Else
                Dim str As String
                str = Encoding.UTF8.GetString(packet)
                If str.Trim().Length = 0 Then
                Else
                    szBString = String.Empty
                    For Each c As Char In str
                        If c <> vbNullChar Then szBString &= c
                    Next
                    str = szBString
                    HlStr = str.Trim
                End If
            End If

        End Sub

        Private disposedValue As Boolean = False        ' Dient zur Erkennung redundanter Aufrufe.

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' Andere zustandsbehaftete Objekte (verwaltete Objekte) freigeben
                End If

                ' Andere nicht zustandsbehaftete Objekte (nicht verwaltete Objekte) freigeben
                ' und untergeordnete Ressourcen freigeben
                ' Große Felder auf Null setzen
            End If
            Me.disposedValue = True
        End Sub

        ' Dieser Code wird von Dispose hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            '   Löschen Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class
