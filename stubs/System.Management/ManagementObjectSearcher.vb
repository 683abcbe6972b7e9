' Stand-in for WMI's System.Management, which is Windows-only (Mono's throws on every query). The library
' is built against it off Windows. It answers the two queries that the code makes, Win32_LogicalDiskToPartition
' and Win32_DiskDrive (with one "where Property='Value'"), from this machine's disks in Linux sysfs and mounts.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace System.Management

    Public Class ManagementObject
        Private ReadOnly Werte As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public Property Item(ByVal Name As String) As Object
            Get
                ' A property that was never set throws KeyNotFoundException here, whereas WMI's
                ' ManagementObject throws ManagementException for an unknown name.
                Return Werte(Name)
            End Get
            Friend Set(ByVal value As Object)
                Werte(Name) = value
            End Set
        End Property
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly Abfrage As String

        Public Sub New(ByVal Abfrage As String)
            Me.Abfrage = Abfrage
        End Sub

        Public Function [Get]() As List(Of ManagementObject)
            ' Only "SELECT *" with at most one equality condition on these two classes is
            ' understood. Any other query throws NotSupportedException, where WMI accepts full
            ' WQL, and the result is a List rather than a ManagementObjectCollection.
            Dim m As Match = Regex.Match(Abfrage, "^SELECT \* FROM (\w+)(?: WHERE (\w+)\s*=\s*'([^']*)')?$", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New NotSupportedException(Abfrage)
            Dim Objekte As List(Of ManagementObject)
            Select Case m.Groups(1).Value.ToLowerInvariant()
                Case "win32_logicaldisktopartition"
                    Objekte = Partitionen()
                Case "win32_diskdrive"
                    Objekte = Laufwerke()
                Case Else
                    Throw New NotSupportedException(Abfrage)
            End Select
            If m.Groups(2).Success Then
                Objekte = Objekte.FindAll(Function(o) String.Equals(CStr(o(m.Groups(2).Value)), m.Groups(3).Value, StringComparison.OrdinalIgnoreCase))
            End If
            Return Objekte
        End Function

        ' Disks are the block devices with a device behind them, numbered in name order (\\.\PHYSICALDRIVEn).
        Private Shared Function Platten() As List(Of String)
            Dim Namen As New List(Of String)
            For Each d As String In Directory.GetDirectories("/sys/block")
                If Directory.Exists(Path.Combine(d, "device")) Then Namen.Add(Path.GetFileName(d))
            Next
            Namen.Sort(StringComparer.Ordinal)
            Return Namen
        End Function

        Private Shared Function Laufwerke() As List(Of ManagementObject)
            Dim Liste As New List(Of ManagementObject)
            Dim Namen As List(Of String) = Platten()
            For i As Integer = 0 To Namen.Count - 1
                Dim Gerät As String = Echtpfad("/sys/block/" & Namen(i))
                Dim Schnittstelle As String = If(Gerät.Contains("/usb"), "USB", "SCSI")
                Dim Laufwerk As New ManagementObject
                ' Drives carry only Name, InterfaceType and PNPDeviceID, far fewer properties than
                ' WMI's Win32_DiskDrive.
                Laufwerk("Name") = "\\.\PHYSICALDRIVE" & i
                Laufwerk("InterfaceType") = Schnittstelle
                ' The USB device is the nearest folder above the disk that has a serial number.
                Dim Usb As String = Gerät
                Do While Usb.Length > 1 AndAlso Not File.Exists(Path.Combine(Usb, "idVendor"))
                    Usb = Path.GetDirectoryName(Usb)
                Loop
                Dim Seriennummer As String = Lesen(Path.Combine(Usb, "serial"))
                Laufwerk("PNPDeviceID") = If(Schnittstelle = "USB", "USBSTOR", Schnittstelle) & "\DISK&VEN_" &
                    Lesen(Gerät & "/device/vendor") & "&PROD_" & Lesen(Gerät & "/device/model") & "&REV_" & Lesen(Gerät & "/device/rev") & "\" &
                    If(Seriennummer = "", Namen(i), Seriennummer) & "&0"
                Liste.Add(Laufwerk)
            Next
            Return Liste
        End Function

        ' Each mounted partition (or whole disk, as partition 0) with the folder it is mounted on.
        Private Shared Function Partitionen() As List(Of ManagementObject)
            Dim Liste As New List(Of ManagementObject)
            Dim Namen As List(Of String) = Platten()
            For Each Zeile As String In File.ReadAllLines("/proc/mounts")
                Dim Teile As String() = Zeile.Split(" "c)
                If Not Teile(0).StartsWith("/dev/") Then Continue For
                Dim Block As String = Echtpfad("/sys/class/block/" & Path.GetFileName(Echtpfad(Teile(0))))
                Dim Platte As Integer = Namen.IndexOf(Path.GetFileName(Block))
                Dim Partition As Integer = 0
                Dim Nummer As String = Lesen(Path.Combine(Block, "partition"))
                If Platte < 0 AndAlso Nummer <> "" Then
                    Platte = Namen.IndexOf(Path.GetFileName(Path.GetDirectoryName(Block)))
                    Partition = CInt(Nummer) - 1
                End If
                If Platte < 0 Then Continue For
                Dim Zuordnung As New ManagementObject
                Zuordnung("Antecedent") = "\\" & Environment.MachineName & "\root\cimv2:Win32_DiskPartition.DeviceID=""Disk #" & Platte & ", Partition #" & Partition & """"
                Zuordnung("Dependent") = "\\" & Environment.MachineName & "\root\cimv2:Win32_LogicalDisk.DeviceID=""" & Teile(1).Replace("\040", " ") & """"
                Liste.Add(Zuordnung)
            Next
            Return Liste
        End Function

        Private Shared Function Lesen(ByVal Datei As String) As String
            Return If(File.Exists(Datei), File.ReadAllText(Datei).Trim(), "")
        End Function

        <DllImport("libc")>
        Private Shared Function realpath(ByVal Pfad As String, ByVal Puffer As IntPtr) As IntPtr
        End Function

        <DllImport("libc")>
        Private Shared Sub free(ByVal Zeiger As IntPtr)
        End Sub

        Private Shared Function Echtpfad(ByVal Pfad As String) As String
            Dim Zeiger As IntPtr = realpath(Pfad, IntPtr.Zero)
            If Zeiger = IntPtr.Zero Then Return Pfad
            Dim Ergebnis As String = Marshal.PtrToStringAnsi(Zeiger)
            free(Zeiger)
            Return Ergebnis
        End Function
    End Class

End Namespace
