Option Compare Text

''' <summary>
''' Gathers machine details (BIOS text from a helper program, OS version, CPU data, registry
''' entries, volume data) into m_ComputerID and exposes them through read-only properties.
''' Construction prepares the temp file names and writes the helper exe, and Start then fills the
''' fields.
''' </summary>
Friend Class clsComputerID

    ''' <summary>
    ''' Set in construction when GW6SL.dll is not found; Start then returns at once, so every
    ''' property keeps its default value.
    ''' </summary>
    Private m_Error As Boolean

    ''' <summary>
    ''' Character count for the volume name and file system name buffers, used both as the
    ''' marshalled array size and as the length passed to GetVolumeInformation.
    ''' </summary>
    Private Const c_Buffer As Short = 12

    ''' <summary>
    ''' Filled only by Start, from the environment variable "Rechner"; Environ returns an empty
    ''' string if it is unset.
    ''' </summary>
    Private m_ComputerName As String
    Private m_DLLName As String
    ''' <summary>
    ''' Temp-folder paths for the decoded helper exe, the one-line batch that runs it, and the file
    ''' that receives its output; ReadBIOS deletes all three.
    ''' </summary>
    Private m_EXEName As String
    Private m_Batch As String
    Private m_OutputFile As String

    ''' <summary>
    ''' Aggregate filled by the Read* methods; the properties below only read from it, so their
    ''' values are meaningful only after Start.
    ''' </summary>
    Private m_ComputerID As type_ComputerID
    Private m_CRC32 As New clsCRC32

    Private Structure SECURITY_ATTRIBUTES
        Public nLength As Int32
        Public lpSecurityDescriptor As Int32
        Public bInheritHandle As Boolean
    End Structure
    Private Declare Function RegCloseKey Lib "advapi32" (ByVal hKey As Int32) As Int32
    Private Declare Function RegCreateKeyEx Lib "advapi32" Alias "RegCreateKeyExA" (ByVal hKey As Int32, ByVal lpSubKey As String, ByVal Reserved As Int32, ByVal lpClass As String, ByVal dwOptions As Int32, ByVal samDesired As Int32, ByRef lpSecurityAttributes As SECURITY_ATTRIBUTES, ByRef phkResult As Int32, ByRef lpdwDisposition As Int32) As Int32
    Private Declare Function RegOpenKeyEx Lib "advapi32" Alias "RegOpenKeyExA" (ByVal hKey As Int32, ByVal lpSubKey As String, ByVal ulOptions As Int32, ByVal samDesired As Int32, ByRef phkResult As Int32) As Int32
    Private Declare Function RegQueryValueEx Lib "advapi32" Alias "RegQueryValueExA" (ByVal hKey As Int32, ByVal lpValueName As String, ByVal lpReserved As Int32, ByRef lpType As Int32, ByVal lpData As String, ByRef lpcbData As Int32) As Int32
    Private Declare Function RegSetValueEx Lib "advapi32" Alias "RegSetValueExA" (ByVal hKey As Int32, ByVal lpValueName As String, ByVal Reserved As Int32, ByVal dwType As Int32, ByVal lpData As String, ByVal cbData As Int32) As Int32

    Private Const REG_SZ As Short = 1                         ' Unicode nul terminated string
    Private Const REG_EXPAND_SZ As Short = 2                  ' Unicode nul terminated string
    Private Const REG_DWORD As Short = 4                      ' 32-bit number
    Private Const REG_OPTION_NON_VOLATILE As Short = 0        ' Key is preserved when system is rebooted
    Private Const READ_CONTROL                       As Int32 = &H20000
    Private Const KEY_QUERY_VALUE                    As Int32 = &H1
    Private Const KEY_SET_VALUE                      As Int32 = &H2
    Private Const KEY_CREATE_SUB_KEY                 As Int32 = &H4
    Private Const KEY_ENUMERATE_SUB_KEYS             As Int32 = &H8
    Private Const KEY_NOTIFY                         As Int32 = &H10
    Private Const KEY_CREATE_LINK                    As Int32 = &H20
    ''' <summary>
    ''' The flags are distinct bits, so adding them equals OR-ing them; KEY_READ is
    ''' &amp;H20000+&amp;H1+&amp;H8+&amp;H10 = &amp;H20019, and KEY_ALL_ACCESS here sums to
    ''' &amp;H2003F.
    ''' </summary>
    Private Const KEY_READ                           As Double = READ_CONTROL + KEY_QUERY_VALUE + KEY_ENUMERATE_SUB_KEYS + KEY_NOTIFY
    Private Const KEY_WRITE                          As Single = READ_CONTROL + KEY_SET_VALUE + KEY_CREATE_SUB_KEY
    Private Const KEY_EXECUTE                        As Double = KEY_READ
    Private Const KEY_ALL_ACCESS                     As Double = READ_CONTROL + KEY_QUERY_VALUE + KEY_SET_VALUE + KEY_CREATE_SUB_KEY + KEY_ENUMERATE_SUB_KEYS + KEY_NOTIFY + KEY_CREATE_LINK


      Private Const ERROR_NONE As Short = 0
      Private Const ERROR_BADKEY As Short = 2
      Private Const ERROR_ACCESS_DENIED As Short = 8
      Private Const ERROR_SUCCESS As Short = 0

    ''' <summary>
    ''' Predefined root handles; as Integer these values are negative (&amp;H80000002 is
    ''' -2147483646), and GetKeyValue passes them unchanged through CInt.
    ''' </summary>
    Private Enum enm_HKEY
        HKEY_CLASSES_ROOT = &H80000000
        HKEY_CURRENT_USER = &H80000001
        HKEY_LOCAL_MACHINE = &H80000002
        HKEY_USERS = &H80000003
        HKEY_PERFORMANCE_DATA = &H80000004
    End Enum

    Private Declare Function GetVolumeInformation Lib "kernel32" Alias "GetVolumeInformationA" (ByVal lpRootPathName As String, ByVal lpVolumeNameBuffer As String, ByVal nVolumeNameSize As Int32, ByRef lpVolumeSerialNumber As Int32, ByRef lpMaximumComponentLength As Int32, ByRef lpFileSystemFlags As Int32, ByVal lpFileSystemNameBuffer As String, ByVal nFileSystemNameSize As Int32) As Int32
    Private Declare Function GetVersionEx Lib "kernel32" Alias "GetVersionExA" (ByRef VersionInfo As type_OSVersionInfo) As Int32

    Private Structure SYSTEM_INFO
        Public OEMID As Integer
        Public PageSize As Integer
        Public MinimumApplicationAddress As Integer ' (long)
        Public MaximumApplicationAddress As Integer ' (long)
        Public ActiveProcessorMask As Integer ' (long)
        Public NumberOfProcessors As Integer
        Public ProcessorType As enm_CPU
        Public AllocationGranularity As Integer
        Public ProcessorLevel As Short
        Public ProcessorRevision As Short
    End Structure

    Private Declare Sub GetSystemInfo Lib "kernel32" (ByRef lpSystemInfo As SYSTEM_INFO)

    Private Structure type_ComputerID
        Dim VolumeInfo As type_VolumeInfo
        Dim OSInfo As type_OSVersionInfo
        Dim BIOSInfo As String
        Dim SystemInfo As SYSTEM_INFO
        Dim Owner As String
        Dim Company As String
        Dim OEMKey As String
        Dim ProduktName As String
    End Structure

    Private Structure type_VolumeInfo
        <VBFixedString(c_Buffer), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=c_Buffer)> _
        Dim VolumeName() As Char
        Dim SerialNumber As Integer
        Dim FileSystemFlags As Integer
        <VBFixedString(c_Buffer), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=c_Buffer)> _
        Dim FileSystemName() As Char
    End Structure

    ''' <summary>
    ''' Mirrors the ANSI OSVERSIONINFO layout; Size must hold the structure's byte size before
    ''' GetVersionEx will fill the rest, which ReadOSVersion sets.
    ''' </summary>
    Private Structure type_OSVersionInfo
        Dim Size As Integer
        Dim MajorVersion As Integer
        Dim MinorVersion As Integer
        Dim BuildNumber As Integer
        Dim Platform As enm_PlatForm
        <VBFixedString(128), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=128)> _
        Dim CSDVersion() As Char
    End Structure

    Public ReadOnly Property Company() As String
        Get
            Return m_ComputerID.Company
        End Get
    End Property

    Public ReadOnly Property BIOSInfo() As String
        Get
            ' VB's Trim strips spaces only; the CRLF that ReadBIOS appends after each output line
            ' stays in the result, including the final one.
            Return Trim(m_ComputerID.BIOSInfo)
        End Get
    End Property

    Public ReadOnly Property BuildNumber() As Integer
        Get
            Return m_ComputerID.OSInfo.BuildNumber
        End Get
    End Property

    Public ReadOnly Property ComputerName() As String
        Get
            Return Trim(m_ComputerName)
        End Get
    End Property

    Public ReadOnly Property CPUType() As enm_CPU
        Get
            Return m_ComputerID.SystemInfo.ProcessorType
        End Get
    End Property

    Public ReadOnly Property CPULevel() As Short
        Get
            Return m_ComputerID.SystemInfo.ProcessorLevel
        End Get
    End Property

    Public ReadOnly Property CPURevision() As Short
        Get
            Return m_ComputerID.SystemInfo.ProcessorRevision
        End Get
    End Property

    Public ReadOnly Property CSDVersion() As String
        Get
            ' ReadOSVersion has already removed NUL padding from this array, so Trim only removes
            ' surrounding spaces.
            Return Trim(New String(m_ComputerID.OSInfo.CSDVersion))
        End Get
    End Property

    Public ReadOnly Property CPUMask() As Integer
        Get
            Return m_ComputerID.SystemInfo.ActiveProcessorMask
        End Get
    End Property

    Public ReadOnly Property FileSystem_Renamed() As String
        Get
            ' The fixed 12-char buffer is NUL-padded; removing every Chr(0) leaves just the text,
            ' so a name of "NTFS" plus eight NULs becomes "NTFS".
            Return Replace(New String(m_ComputerID.VolumeInfo.FileSystemName), Chr(0), Nothing)
        End Get
    End Property

    Public ReadOnly Property MajorVersion() As Integer
        Get
            Return m_ComputerID.OSInfo.MajorVersion
        End Get
    End Property

    Public ReadOnly Property MinorVersion() As Integer
        Get
            Return m_ComputerID.OSInfo.MinorVersion
        End Get
    End Property

    Public ReadOnly Property OEMID() As Integer
        Get
            Return m_ComputerID.SystemInfo.OEMID
        End Get
    End Property

    Public ReadOnly Property Owner() As String
        Get
            Return m_ComputerID.Owner
        End Get
    End Property

    Public ReadOnly Property Platform() As enm_PlatForm
        Get
            Return m_ComputerID.OSInfo.Platform
        End Get
    End Property

    Public ReadOnly Property OEMKey() As String
        Get
            Return m_ComputerID.OEMKey
        End Get
    End Property

    Public ReadOnly Property ProduktName() As String
        Get
            Return m_ComputerID.ProduktName
        End Get
    End Property

    Public ReadOnly Property SerielNumber() As Integer
        Get
            Return m_ComputerID.VolumeInfo.SerialNumber
        End Get
    End Property

    Public ReadOnly Property FileSystemFlags() As Integer
        Get
            Return m_ComputerID.VolumeInfo.FileSystemFlags
        End Get
    End Property

    Public ReadOnly Property VolumeName() As String
        Get
            Return Replace(New String(m_ComputerID.VolumeInfo.VolumeName), Chr(0), Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Opens KeyName under KeyRoot, reads value SubKeyRef into a 1024-char buffer, and cuts it at
    ''' the first NUL. String types are returned as read. For REG_DWORD the remaining characters are
    ''' hex-encoded from last to first: the bytes &amp;H10 &amp;H02 followed by NULs become "2"
    ''' &amp; "10", giving "&amp;h210". Hex does not pad single digits. Any other value type yields
    ''' an empty string, and a failed open or query yields Nothing.
    ''' </summary>
    Private Function GetKeyValue(ByRef KeyRoot As enm_HKEY, ByRef KeyName As String, ByRef SubKeyRef As String) As String

        Dim intDataType As Int32
        Dim lngBufferSize As Int32
        Dim hLocalRegKey As Int32
        Dim issueKeyValue As String
        Dim strBuffer As String
        Dim i As Int32
        Dim rc As Int32

        Const MAX_VALUE_LENGTH As Short = 1024

        issueKeyValue = String.Empty

        '
        '   Open the registry key.
        '   If this fails, Nothing is returned.
        '

        rc = RegOpenKeyEx(CInt(KeyRoot), KeyName, 0, KEY_ALL_ACCESS, hLocalRegKey)   ' -- open the specified key --

        If rc <> ERROR_SUCCESS Then GoTo GetKeyError

        '
        '   Read the value into the buffer, as well as its length in bytes.
        '

        strBuffer = New String(Chr(0), MAX_VALUE_LENGTH)
        lngBufferSize = MAX_VALUE_LENGTH

        rc = RegQueryValueEx(hLocalRegKey, SubKeyRef, 0, intDataType, strBuffer, lngBufferSize)

        If rc <> ERROR_SUCCESS Then GoTo GetKeyError

        ' The API leaves the data NUL-terminated inside the NUL-filled buffer, so the first Chr(0)
        ' marks where the data ends.
        strBuffer = Left(strBuffer, InStr(strBuffer, Chr(0)) - 1)

        Select Case intDataType

            Case REG_SZ, REG_EXPAND_SZ
                issueKeyValue = strBuffer

            Case REG_DWORD

                For i = Len(strBuffer) To 1 Step -1
                    issueKeyValue = issueKeyValue & Hex(Asc(Mid(strBuffer, i, 1)))
                Next

                issueKeyValue = Format$("&h" + issueKeyValue, "")

        End Select

        GetKeyValue = issueKeyValue
        rc = RegCloseKey(hLocalRegKey)
        Exit Function

GetKeyError:
        GetKeyValue = vbNullString
        rc = RegCloseKey(hLocalRegKey)

    End Function

    ''' <summary>
    ''' Len(tr) supplies the byte size GetVersionEx expects in Size. The return value is not
    ''' checked, so on failure the fields keep their earlier values. The last line strips NUL
    ''' padding from CSDVersion by assigning the cleaned string back to the Char array.
    ''' </summary>
    Private Sub ReadOSVersion()

        Dim tr As type_OSVersionInfo
        tr = m_ComputerID.OSInfo
        tr.Size = Len(tr)
        GetVersionEx(tr)
        m_ComputerID.OSInfo = tr
        m_ComputerID.OSInfo.CSDVersion = Replace(New String(m_ComputerID.OSInfo.CSDVersion), Chr(0), Nothing)

    End Sub

    ''' <summary>
    ''' Depends on ReadOSVersion having run, because Platform selects the Win9x or NT registry path.
    ''' Each of the four values is read independently, and a missing value leaves its field Nothing
    ''' without affecting the others.
    ''' </summary>
    Private Sub ReadSystemInfo()

        Dim keyname As String
        Dim subkeyname As String

        If m_ComputerID.OSInfo.Platform = enm_PlatForm.enm_PlatForm_Win9x Then
            keyname = "SOFTWARE\Microsoft\Windows\CurrentVersion"
        Else
            keyname = "SOFTWARE\Microsoft\Windows NT\CurrentVersion"
        End If

        GetSystemInfo(m_ComputerID.SystemInfo)

        '
        '   Current windows version (as read from the registry):
        '

        subkeyname = "ProductId"

        m_ComputerID.OEMKey = GetKeyValue(enm_HKEY.HKEY_LOCAL_MACHINE, keyname, subkeyname)
        subkeyname = "ProductName"
        m_ComputerID.ProduktName = GetKeyValue(enm_HKEY.HKEY_LOCAL_MACHINE, keyname, subkeyname)
        subkeyname = "RegisteredOrganization"
        m_ComputerID.Company = GetKeyValue(enm_HKEY.HKEY_LOCAL_MACHINE, keyname, subkeyname)
        subkeyname = "RegisteredOwner"
        m_ComputerID.Owner = GetKeyValue(enm_HKEY.HKEY_LOCAL_MACHINE, keyname, subkeyname)

    End Sub

    Private Sub ReadVolumeInformation()

        ' get Volume Utils
        '
        With m_ComputerID.VolumeInfo
            ' Queries only drive C:\; the serial number and flags are returned through the ByRef
            ' fields.
            GetVolumeInformation("C:\", New String(.VolumeName), c_Buffer, .SerialNumber, c_Buffer, .FileSystemFlags, New String(.FileSystemName), c_Buffer)
        End With

    End Sub

    ''' <summary>
    ''' Order matters. The batch must exist before ReadBIOS shells it, and ReadOSVersion must
    ''' precede ReadSystemInfo. ReadBIOS deletes the exe, batch and output file, so a second call
    ''' finds no exe left by the first.
    ''' </summary>
    Sub Start()

        If m_Error = True Then Exit Sub

        Dim i As Short = FreeFile()

        FileOpen(i, m_Batch, OpenMode.Output)
        ' The batch runs the exe with its standard output redirected into m_OutputFile, whose
        ' appearance ReadBIOS waits for.
        PrintLine(i, m_EXEName & " >" & m_OutputFile & vbCrLf)
        FileClose(i)

        Call ReadBIOS()
        Call ReadOSVersion()
        Call ReadSystemInfo()
        Call ReadVolumeInformation()
        m_ComputerName = Environ("Rechner")

    End Sub

    ''' <summary>
    ''' SLError starts True and is cleared only once the exe has been written. A missing DLL leaves
    ''' it True, shows a message, and sets m_Error so Start does nothing.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        Dim ReadText As String

        SLError = True
        ' Each path gets its own random token, so the three files are, for example, "$$$" plus
        ' eight characters plus .exe, .bat or .txt in the Temp folder.
        m_EXEName = Environ("Temp") & "\$$$" & RandomFileToken() & ".exe"
        m_DLLName = SLAppPath & "\GW6SL.dll"
        m_Batch = Environ("Temp") & "\$$$" & RandomFileToken() & ".bat"
        m_OutputFile = Environ("Temp") & "\$$$" & RandomFileToken() & ".txt"

        If Dir(m_DLLName) = "" Then
            MsgBox("GW6SL.dll wurde nicht gefunden!", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "IXRITRA Softlock")
            m_Error = True
        Else
            ' read DLL
            ReadText = System.IO.File.ReadAllText(m_DLLName, System.Text.Encoding.Default)
            ' DECODIERUNG
            ReadText = m_CRC32.DecodeString(ReadText)
            ' write new File
            System.IO.File.WriteAllText(m_EXEName, ReadText, System.Text.Encoding.Default)
            SLError = False
        End If

    End Sub


    ''' <summary>
    ''' GetRandomFileName returns an 8.3-style name; dropping the extension leaves the
    ''' eight-character stem.
    ''' </summary>
    Private Shared Function RandomFileToken() As String
        Return System.IO.Path.GetFileNameWithoutExtension(System.IO.Path.GetRandomFileName())
    End Function


    Sub New()

        MyBase.New()

        ' START
        Class_Initialize_Renamed()

    End Sub


    ''' <summary>
    ''' Runs the batch hidden without waiting, then polls up to 10 seconds for the output file to
    ''' appear while keeping the UI responsive. It then keeps retrying the read, since the file can
    ''' exist while the exe is still writing it. If 5 seconds pass, it deletes the three files and
    ''' leaves BIOSInfo unchanged with SLError True.
    ''' </summary>
    Private Sub ReadBIOS()

        Dim tr As String
        Dim Buffer As String
        Dim i As Short
        Dim TimerZeit As Double

        Buffer = String.Empty
        SLError = True

        i = FreeFile()
        TimerZeit = DateAndTime.Timer

        ' Wait=False makes Shell return immediately; completion is detected only by the output
        ' file's existence.
        Call Shell(m_Batch, AppWinStyle.Hide, False)
        Do While Dir(m_OutputFile) = ""
            System.Windows.Forms.Application.DoEvents()
            ' Leaving after 10 seconds does not abort the read; control falls through to the
            ' 5-second retry window below.
            If DateAndTime.Timer - TimerZeit > 10 Then Exit Do
        Loop

        TimerZeit = DateAndTime.Timer
TryAgain:
        If DateAndTime.Timer - TimerZeit > 5 Then
            On Error Resume Next
            Kill(m_Batch)
            Kill(m_OutputFile)
            Kill(m_EXEName)
            SLError = True
            Exit Sub
        End If

        ' Any error while opening or reading jumps back to TryAgain, so the open is retried until
        ' it succeeds or the 5-second limit is reached.
        On Error GoTo TryAgain

        FileOpen(i, m_OutputFile, OpenMode.Input)

        ' Every line gets vbCrLf appended, so Buffer always ends with a line break when the file
        ' has content.
        While Not (EOF(i))
            tr = LineInput(i)
            Buffer = Buffer & tr & vbCrLf
        End While

        FileClose(i)

        ' Errors from deleting the files are ignored, so cleanup cannot stop SLError from being
        ' cleared.
        On Error Resume Next
        Kill(m_Batch)
        Kill(m_OutputFile)
        Kill(m_EXEName)

        m_ComputerID.BIOSInfo = Buffer
        SLError = False

    End Sub

End Class
