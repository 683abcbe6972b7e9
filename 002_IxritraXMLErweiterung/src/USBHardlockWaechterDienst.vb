Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Serialization.Formatters
Imports System.Timers
Imports Ixritra.XML.Erweiterung.Funktionen_Firewall

''' <summary>
''' Dient dazu den aktuell verbundenen IXRITRA USB-Schlüssel zu bestimmen und über das Netzwerk für
''' Programme zur Verfügung zu stellen
''' </summary>
''' <remarks>Benötigt genügend Rechte zum Einrichten einer Windows Firewall-Ausnahme.
''' Im Broadcast wird die Anwendung mit Netzwerkname und Portnummer angegeben.</remarks>
Public Class USBHardlockWaechterDienst
    ''' <summary>
    ''' TCP port of the remoting channel, also used in the firewall rule, the broadcast text and the
    ''' INI entry.
    ''' </summary>
    Dim Port As Integer
    ''' <summary>
    ''' Drive root of the folder passed to New; for example, "D:\Programme\X" gives "D:\". A
    ''' relative path gives an empty string, and Start then returns False.
    ''' </summary>
    Dim root As String
    ''' <summary>
    ''' Set to 2500 ms in New. Start starts it only when no serial is found and a broadcast is
    ''' forced. Elapsed runs on a thread-pool thread, not the caller's.
    ''' </summary>
    Private WithEvents tmrBroadcast As New System.Timers.Timer

    ''' <summary>
    ''' Kept so that Stop can unregister the channel made by the last Start.
    ''' </summary>
    Private _TcpChannel As TcpChannel

    ''' <summary>
    ''' Serial read during the last Start. Stop sets it back to empty, so Seriennummer is empty
    ''' whenever no hardlock is served.
    ''' </summary>
    Private _SN As String = String.Empty

    Public Sub New(ByVal ROOT As String, ByVal Port As Integer, ByVal Kennung As String)
        ' Only the fixed identification string is accepted. Any other value throws, with an empty
        ' message, before a field is set.
        If Kennung = "KENNUNG_PLATZHALTER" Then
            Me.Port = Port
            tmrBroadcast.Interval = 2500
            Me.root = Path.GetPathRoot(ROOT)
        Else
            Throw New Exception("")
        End If
    End Sub

    ''' <summary>
    ''' gibt die Seriennummer des Programmes zurück
    ''' </summary>
    Public ReadOnly Property Seriennummer() As String
        Get
            Return Me._SN
        End Get
    End Property


    ''' <summary>
    ''' Returns True when a serial was read, or when none was read but BroadcastErzwingen is set. It
    ''' returns False for an empty root, or when there is no serial and no forced broadcast.
    ''' </summary>
    Public Function Start(ByVal BroadcastErzwingen As Boolean) As Boolean
        XMLErweiterung.Log("IXRITRA USB-Hardlock", "ROOT: " + Me.root)
        If Me.root.Length > 0 Then

            ' Clears the timer, the serial and the previous channel first, so a second Start does
            ' not register a second channel under the same name "TCP_<port>", which
            ' RegisterChannel would reject.
            Me.Stop()

            ' Both rules are tried on every Start, for Port and for 8002, the port the broadcast
            ' goes to. A missing firewall or missing rights throws, and the exception is dropped
            ' without a log entry.
            Try
                XMLErweiterung.Log("Prüfe Firewall")
                FirewallUtility.AddPortExceptionToVistaFirewall("IXRITRA USB Hardlock Treiber", Me.Port)
                FirewallUtility.AddPortExceptionToVistaFirewall("IXRITRA USB Hardlock Treiber", 8002)
            Catch ex As Exception

            End Try
            XMLErweiterung.Log("Starte Netzwerk an Port: " & Port.ToString)

            Dim serverProv As New BinaryServerFormatterSinkProvider()
            Dim clientProv As New BinaryClientFormatterSinkProvider()
            ' Low limits what the server side deserialises to the basic remoting types.
            serverProv.TypeFilterLevel = TypeFilterLevel.Low
            'Hashtable that will contain the properties for the channel  
            Dim props As IDictionary = New Hashtable()

            'properties of sink that maintain communication  
            props("port") = Me.Port
            ' For example, Port 8001 gives the name "TCP_8001", so channels on different ports get
            ' distinct names.
            props("name") = "TCP_" & Me.Port.ToString
            _TcpChannel = New TcpChannel(props, clientProv, serverProv)


            XMLErweiterung.Log("Registriere Kanal")
            Try
                ' Registration errors are logged and the start carries on, so a port already in
                ' use does not stop the serial check below.
                ChannelServices.RegisterChannel(_TcpChannel, False)
            Catch exr As Exception
                XMLErweiterung.Log("FEHLER  RegisterChannel - Vorgang wird fortgeführt: " & exr.ToString)
            End Try
            Try
                ' With SingleCall, each remote call gets a new USBHardlockWaechter. Anything that
                ' must outlive a call has to be Shared, as Konstanten.AktiveLizenzen is.
                System.Runtime.Remoting.RemotingConfiguration.RegisterWellKnownServiceType(GetType(USBHardlockWaechter), "USBHardlockWaechter.rem", WellKnownObjectMode.SingleCall)
            Catch exr As Exception
                XMLErweiterung.Log("FEHLER  RegisterWellKnownServiceType - Vorgang wird fortgeführt: " & exr.ToString)
            End Try

            XMLErweiterung.Log("Hardlockwächter gestart, Port: " & Me.Port.ToString)
            ' This local instance is not reached through remoting; it only reads the serial of the
            ' drive under root.
            Dim HW As New USBHardlockWaechter
            Me._SN = HW.getUSBSeriennummer("KENNUNG_PLATZHALTER", Me.root)
            XMLErweiterung.Log("USB-Stick Seriennummer: " & Me._SN)


            If Me._SN.Length > 0 Then
                ' The marker file is written only outside the debugger.
                If Not Debugger.IsAttached Then
                    Dim PfadGsUsbHlw As String = System.IO.Path.Combine(Me.root, "$GSUSBHLW$")
                    ' The file is created once. Setting Archive first replaces every other
                    ' attribute, and then Hidden and ReadOnly are added. Because the file ends up
                    ' read-only, writing it again would fail, which the File.Exists check avoids.
                    If Not File.Exists(PfadGsUsbHlw) Then
                        'Datei versteckt machen
                        File.WriteAllText(PfadGsUsbHlw, String.Empty)
                        File.SetAttributes(PfadGsUsbHlw, FileAttributes.Archive)
                        File.SetAttributes(PfadGsUsbHlw, File.GetAttributes(PfadGsUsbHlw) Or FileAttributes.Hidden)
                        File.SetAttributes(PfadGsUsbHlw, File.GetAttributes(PfadGsUsbHlw) Or FileAttributes.ReadOnly)
                    End If
                End If

                ' The INI folder is looked up under the current directory, not under root. The
                ' file is written only if that folder exists, and any earlier file is overwritten.
                ' For computer PC01 and port 8001, the entry reads "GsUsbHlw=PC01:8001".
                Dim INIOrdner As String = Path.Combine(Directory.GetCurrentDirectory(), "INI")
                If Directory.Exists(INIOrdner) Then
                    Dim PfadGsUsbHlwINI As String = Path.Combine(Directory.GetCurrentDirectory(), "INI\GsUsbHlw.ini")
                    Dim INIInhalt As String = "[GsUsbHlw]" & Environment.NewLine &
                                        "GsUsbHlw=" & My.Computer.Name & ":" & Port.ToString & Environment.NewLine &
                                        "Pfad=" & Me.root & Environment.NewLine


                    File.WriteAllText(PfadGsUsbHlwINI, INIInhalt)
                End If
                Return True
            Else
                ' With no serial, the forced broadcast still announces this machine, and the INI
                ' gets the same content as above.
                If BroadcastErzwingen Then
                    tmrBroadcast.Start()
                    Dim INIOrdner As String = Path.Combine(Directory.GetCurrentDirectory(), "INI")
                    If Directory.Exists(INIOrdner) Then
                        Dim PfadGsUsbHlwINI As String = Path.Combine(Directory.GetCurrentDirectory(), "INI\GsUsbHlw.ini")
                        Dim INIInhalt As String = "[GsUsbHlw]" & Environment.NewLine &
                                            "GsUsbHlw=" & My.Computer.Name & ":" & Port.ToString & Environment.NewLine &
                                            "Pfad=" & Me.root & Environment.NewLine

                        File.WriteAllText(PfadGsUsbHlwINI, INIInhalt)
                    End If
                    Return True
                Else
                    ' No timer is started here, but the channel registered above stays open until
                    ' Stop.
                    Return False
                End If
            End If


        Else
            ' An empty root returns before Stop runs, so the state of an earlier Start is left as
            ' it was.
            Return False
        End If
    End Function


    ''' <summary>
    ''' Stops the timer, clears the serial and unregisters the channel from the last Start;
    ''' _TcpChannel keeps its reference.
    ''' </summary>
    Public Sub [Stop]()
        tmrBroadcast.Stop()
        Me._SN = String.Empty
        If _TcpChannel IsNot Nothing Then ChannelServices.UnregisterChannel(Me._TcpChannel)
    End Sub

    Private Sub tmrBroadcast_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrBroadcast.Elapsed
        ' The timer is disabled while sending so that a slow send cannot overlap the next Elapsed.
        ' If BroadCastSend throws, Enabled stays False and no further broadcasts go out.
        tmrBroadcast.Enabled = False
        ' For PC01 on port 8001, the payload is the ASCII text "GsHlWaechter_ADR_PC01:8001", sent
        ' by UDP broadcast to port 8002.
        BroadCast.BroadCastSend(System.Text.Encoding.ASCII.GetBytes("GsHlWaechter_ADR_" & My.Computer.Name & ":" & Port.ToString), 8002)
        tmrBroadcast.Enabled = True
    End Sub

End Class

Public Class Konstanten
    ''' <summary>
    ''' Shared by every instance in the process, including the SingleCall objects that serve remote
    ''' calls.
    ''' </summary>
    Public Shared AktiveLizenzen As New List(Of Anmeldung)()

End Class


''' <summary>
''' Serializable, so instances pass by value over the binary remoting channel. Unset values are
''' Guid.Empty, DateTime.MinValue and "" for both strings.
''' </summary>
<Serializable()> _
Public Class Anmeldung
    Public Property Software() As eSoftware
    Public Property ID() As Guid
    Public Property Datum() As DateTime
    Public Property Computername() As String = ""
    Public Property Büroname() As String = ""
End Class

#Region " IP Helper Api "


''' <summary>
''' Finds the processes that hold a local port by reading the IPv4 TCP and UDP tables of iphlpapi.
''' </summary>
Class IPHelper
    ''' <summary>
    ''' Values 0 to 8 follow the Windows enum order; TCP_TABLE_OWNER_PID_ALL, with value 5, is the
    ''' one used here. Reordering the members changes what is requested.
    ''' </summary>
    Private Enum TCP_TABLE_CLASS As Integer
        TCP_TABLE_BASIC_LISTENER
        TCP_TABLE_BASIC_CONNECTIONS
        TCP_TABLE_BASIC_ALL
        TCP_TABLE_OWNER_PID_LISTENER
        TCP_TABLE_OWNER_PID_CONNECTIONS
        TCP_TABLE_OWNER_PID_ALL
        TCP_TABLE_OWNER_MODULE_LISTENER
        TCP_TABLE_OWNER_MODULE_CONNECTIONS
        TCP_TABLE_OWNER_MODULE_ALL
    End Enum

    Enum UDP_TABLE_CLASS As Integer
        UDP_TABLE_BASIC
        UDP_TABLE_OWNER_PID
        UDP_TABLE_OWNER_MODULE
    End Enum

    ''' <summary>
    ''' Returns 0 on success. A call with a null buffer fails but writes the size it needs into
    ''' dwOutBufLen.
    ''' </summary>
    <Runtime.InteropServices.DllImport("iphlpapi.dll", SetLastError:=True)> _
    Private Shared Function GetExtendedTcpTable(ByVal pTcpTable As IntPtr, _
                                                ByRef dwOutBufLen As Integer, _
                                                ByVal sort As Boolean, _
                                                ByVal ipVersion As Integer, _
                                                ByVal tblClass As TCP_TABLE_CLASS, _
                                                ByVal reserved As Integer) As UInteger
    End Function


    <Runtime.InteropServices.DllImport("iphlpapi.dll", SetLastError:=True)> _
    Private Shared Function GetExtendedUdpTable(ByVal pUdpTable As IntPtr, _
                                                ByRef dwOutBufLen As Integer, _
                                                ByVal sort As Boolean, _
                                                ByVal ipVersion As Integer, _
                                                ByVal tblClass As UDP_TABLE_CLASS, _
                                                ByVal reserved As Integer) As UInteger
    End Function

    Enum STATE_CONNECTION As UInteger
        CLOSED = 1
        LISTENING = 2
        SYN_SENT = 3
        SYN_RCVD = 4
        ESTABLISHED = 5
        FIN_WAIT1 = 6
        FIN_WAIT2 = 7
        CLOSE_WAIT = 8
        CLOSING = 9
        LAST_ACK = 10
        TIME_WAIT = 11
        DELETE_TCB = 12
    End Enum

    ''' <summary>
    ''' Six 32-bit fields make 24 bytes per row. Ports sit in network byte order in the low 16 bits.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Structure MIB_TCPROW_OWNER_PID
        Public state As STATE_CONNECTION
        Public localAddr As UInt32
        Public localport As UInt32
        Public remoteAddr As UInt32
        Public remoteport As UInt32
        Public Pid As UInt32
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Structure MIB_TCPTABLE_OWNER_PID
        Public dwNumEntries As UInt32
        ''' <summary>
        ''' Stands only for the first row. Rows are read by pointer arithmetic, so the struct's size
        ''' says nothing about the table's length.
        ''' </summary>
        Private table As MIB_TCPROW_OWNER_PID
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Structure MIB_UDPROW_OWNER_PID
        Public localAddr As UInt32
        Public localport As UInt32
        Public Pid As UInt32
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Structure MIB_UDPTABLE_OWNER_PID
        Public dwNumEntries As UInt32
        Private table As MIB_UDPROW_OWNER_PID
    End Structure

    Class IPHelper_Connection
        Private pProto As String
        Private pLocalEndPoint As IPEndPoint
        Private pRemoteEndPoint As IPEndPoint
        Private pState As STATE_CONNECTION
        Private pPid As UInteger

        Private _tcpRow As MIB_TCPROW_OWNER_PID

        Public Sub New(ByVal tcpRow As MIB_TCPROW_OWNER_PID)
            pProto = "TCP"
            pLocalEndPoint = New IPEndPoint(tcpRow.localAddr, ConvertPort(tcpRow.localport))
            pRemoteEndPoint = New IPEndPoint(tcpRow.remoteAddr, ConvertPort(tcpRow.remoteport))
            pState = tcpRow.state
            pPid = tcpRow.Pid
        End Sub


        Public Sub New(ByVal udpRow As MIB_UDPROW_OWNER_PID)
            pProto = "UDP"
            pLocalEndPoint = New IPEndPoint(udpRow.localAddr, ConvertPort(udpRow.localport))
            pRemoteEndPoint = New IPEndPoint(0, 0)
            pState = STATE_CONNECTION.LISTENING
            pPid = udpRow.Pid
        End Sub


        Public ReadOnly Property Proto() As String
            Get
                Return pProto
            End Get
        End Property


        Public ReadOnly Property LocalEndPoint() As IPEndPoint
            Get
                Return pLocalEndPoint
            End Get
        End Property


        Public ReadOnly Property RemoteEndPoint() As IPEndPoint
            Get
                Return pRemoteEndPoint
            End Get
        End Property


        Public ReadOnly Property State() As String
            Get
                Return pState.ToString()
            End Get
        End Property


        Public ReadOnly Property PID() As UInteger
            Get
                Return pPid
            End Get
        End Property


        ''' <summary>
        ''' Swaps the two low bytes from network order. For example, 8001 is stored as 16671
        ''' (0x411F): 16671 \ 256 = 65, and (16671 Mod 256) × 256 = 31 × 256 = 7936, so the result
        ''' is 65 + 7936 = 8001.
        ''' </summary>
        Private Function ConvertPort(ByVal port As UInteger) As Integer
            Return port \ 256 + (port Mod 256) * 256
        End Function
    End Class


    Private Shared Function GetAllTcpConnections() As List(Of IPHelper_Connection)
        Dim AllConnections As New List(Of IPHelper_Connection)
        Dim buffTable As IntPtr
        Dim buffEntry As IntPtr
        Dim memoryToAlloc As Integer = 0
        Dim res As UInteger
        Dim tcpRow As MIB_TCPROW_OWNER_PID
        Dim tcpTable As MIB_TCPTABLE_OWNER_PID
        Dim AddressFamilyIPv4 As Integer = 2

        ' First call only to learn the buffer size; its result is ignored.
        res = GetExtendedTcpTable(IntPtr.Zero, memoryToAlloc, True, AddressFamilyIPv4, TCP_TABLE_CLASS.TCP_TABLE_OWNER_PID_ALL, 0)
        buffTable = Runtime.InteropServices.Marshal.AllocHGlobal(memoryToAlloc)

        Try
            res = GetExtendedTcpTable(buffTable, memoryToAlloc, True, AddressFamilyIPv4, TCP_TABLE_CLASS.TCP_TABLE_OWNER_PID_ALL, 0)

            ' Any error gives an empty list; the Finally still frees the buffer.
            If res <> 0 Then
                Return AllConnections
            End If

            tcpTable = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(buffTable, GetType(MIB_TCPTABLE_OWNER_PID)), MIB_TCPTABLE_OWNER_PID)
            ' Rows start right after the 4-byte count.
            buffEntry = CType((CType(buffTable, Int64) + Runtime.InteropServices.Marshal.SizeOf(tcpTable.dwNumEntries)), IntPtr)
            ' UInteger minus Integer is Long in VB, so zero entries give a bound of -1 and the
            ' loop does not run.
            For i As Integer = 0 To tcpTable.dwNumEntries - 1
                tcpRow = CType(Runtime.InteropServices.Marshal.PtrToStructure(buffEntry, GetType(MIB_TCPROW_OWNER_PID)), MIB_TCPROW_OWNER_PID)
                AllConnections.Add(New IPHelper_Connection(tcpRow))

                buffEntry = CType((CType(buffEntry, Int64) + Runtime.InteropServices.Marshal.SizeOf(tcpRow)), IntPtr)
            Next i
        Finally
            ' Free the Memory 
            Runtime.InteropServices.Marshal.FreeHGlobal(buffTable)
        End Try

        Return AllConnections
    End Function


    Private Shared Function GetAllUdpConnections() As List(Of IPHelper_Connection)
        Dim AllConnections As New List(Of IPHelper_Connection)
        Dim buffTable As IntPtr
        Dim buffEntry As IntPtr
        Dim memoryToAlloc As Integer = 0
        Dim res As UInteger
        Dim udpRow As MIB_UDPROW_OWNER_PID
        Dim udpTable As MIB_UDPTABLE_OWNER_PID
        Dim AddressFamilyIPv4 As Integer = 2

        ' Same two-call pattern as the TCP table, with the 12-byte UDP row.
        res = GetExtendedUdpTable(IntPtr.Zero, memoryToAlloc, True, AddressFamilyIPv4, UDP_TABLE_CLASS.UDP_TABLE_OWNER_PID, 0)
        buffTable = Runtime.InteropServices.Marshal.AllocHGlobal(memoryToAlloc)

        Try
            res = GetExtendedUdpTable(buffTable, memoryToAlloc, True, AddressFamilyIPv4, UDP_TABLE_CLASS.UDP_TABLE_OWNER_PID, 0)

            If res <> 0 Then
                Return AllConnections
            End If

            udpTable = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(buffTable, GetType(MIB_UDPTABLE_OWNER_PID)), MIB_UDPTABLE_OWNER_PID)
            buffEntry = CType((CType(buffTable, Int64) + Runtime.InteropServices.Marshal.SizeOf(udpTable.dwNumEntries)), IntPtr)
            For i As Integer = 0 To udpTable.dwNumEntries - 1
                udpRow = CType(Runtime.InteropServices.Marshal.PtrToStructure(buffEntry, GetType(MIB_UDPROW_OWNER_PID)), MIB_UDPROW_OWNER_PID)
                AllConnections.Add(New IPHelper_Connection(udpRow))
                buffEntry = CType((CType(buffEntry, Int64) + Runtime.InteropServices.Marshal.SizeOf(udpRow)), IntPtr)
            Next i
        Finally
            ' Free the Memory 
            Runtime.InteropServices.Marshal.FreeHGlobal(buffTable)
        End Try

        Return AllConnections
    End Function


    Private Shared Function [GetAllConnections]() As IEnumerable(Of IPHelper_Connection)
        ' Sorted by protocol, then by the state's name as text, not by its numeric value.
        Return GetAllTcpConnections().Concat(GetAllUdpConnections()).OrderBy(Function(Conn) Conn.Proto).ThenBy(Function(Conn) Conn.State)
    End Function

    ''' <summary>
    ''' (IXRITRA USB-Hardlock)
    ''' zeigt eine Liste der aktuell laufenden prozesse mit einem bestimmten Listener-port an
    ''' </summary>
    Public Shared Function getProcessByPort(ByVal port As Integer) As List(Of Process)
        Dim result As New List(Of Process)

        For Each Conn As IPHelper_Connection In [GetAllConnections]()
            ' Matches the local port in any state, TCP or UDP, so a process holding several
            ' matching rows appears once per row. PID 0 is skipped.
            If Conn.LocalEndPoint.Port = port AndAlso Conn.PID <> 0 Then
                Dim p As Process = Nothing
                Try
                    ' A process that ended after the table was read throws ArgumentException and
                    ' is left out.
                    p = Process.GetProcessById(CType(Conn.PID, Integer))
                Catch ex As ArgumentException
                End Try
                If p IsNot Nothing Then
                    result.Add(p)
                End If
            End If
        Next

        Return result
    End Function



End Class


#End Region
