''' <summary>
''' Shared licensing declarations: bit-flag enums for license kinds and per-product modules, plus
''' structures that describe a computer by its hardware, OS and volume data, and an office by its
''' computers and module licenses. The structures' arrays start as Nothing, so Initialize must run
''' before they are indexed. ReDim with a module constant as the upper bound yields one element more
''' than the constant, e.g. 33 entries (0 to 32) for Geo7. SLAppPath and SLError are module-wide
''' state that any code in the project can read and write.
''' </summary>
Module basSoftlock

    Public SLAppPath As String
    Public SLError As Boolean

    Public Enum enm_CPU As Integer
        PROCESSOR_INTEL_386 = 386
        PROCESSOR_INTEL_486 = 486
        PROCESSOR_INTEL_PENTIUM = 586
        PROCESSOR_MIPS_R4000 = 4000
        PROCESSOR_ALPHA_21064 = 21064
    End Enum

    Public Enum enm_PlatForm As Integer
        enm_PlatForm_Win9x = &H1
        enm_PlatForm_WinNT = &H2
    End Enum

    Public Const c_BIOSInfoFile As String = "GW6SL.dll"

    Public Enum enm_License As Integer
        ''' <summary>
        ''' Values are single bits, so None (0) means no bit is set, and Full and Demo can each be
        ''' tested with And.
        ''' </summary>
        enm_License_None = 0
        enm_License_Full = &H1
        enm_License_Demo = &H2
    End Enum

    Public Enum enm_Reserve As Integer
        enm_Reserve_GEOITR = &H1
    End Enum

    Public Const c_Geo7Moduls As Short = 32

    ''' <summary>
    ''' Each member is a distinct power of two, so several modules combine with Or into one Integer,
    ''' e.g. Geo7Grundlizenz Or Geo7Plot gives 3.
    ''' </summary>
    Public Enum enm_Geo7 As Integer
        Geo7Grundlizenz = &H1
        Geo7Plot = &H2
        Geo7Ataus = &H4
        Geo7Autograf = &H8
        Geo7EDBS = &H10
        Geo7GEOgraf = &H20
        Geo7AutoCAD = &H40
        Geo7KAFKA = &H80
    End Enum

    Public Const c_GEORGModuls As Short = 16

    Public Enum enm_GEORG As Integer
        GeorgGrundlizenz = &H1
        GeorgG_V = &H2
        GeorgTIM = &H4
        GeorgGRZGFZ = &H8
        GeorgGT = &H10
    End Enum

    Public Const c_Reserve As Short = 16

    ''' <summary>
    ''' One licence slot holding its kind, an expiry date and a string flag.
    ''' </summary>
    Public Structure type_Modul
        Dim License As enm_License
        Dim Deadline As Date
        Dim Flag As String
    End Structure


    Public Structure type_Computer
        Dim ComputerName As String
        Dim BIOSInfo As String
        Dim BIOSIDs As String
        Dim OEMID As Integer
        Dim CPUType As enm_CPU
        Dim CPUMask As Integer
        Dim CPULevel As Short
        Dim CPURevision As Short
        Dim Platform As enm_PlatForm
        Dim BuildNumber As Integer
        Dim MajorVersion As Integer
        Dim MinorVersion As Integer
        Dim CSDVersion As String
        Dim OEMKey As String
        Dim ProduktName As String
        Dim Owner As String
        Dim Company As String
        Dim VolumeName As String
        Dim SerielNumber As Integer
        Dim FileSystem_Renamed As String
        Dim FileSystemFlags As Integer
        Dim Geo7 As Boolean
        Dim GEORG As Boolean
        ''' <summary>
        ''' VBFixedArray(16) declares bounds 0 to 16, the same 17 elements that Initialize
        ''' allocates.
        ''' </summary>
        <VBFixedArray(CInt(c_Reserve))> Dim Reserve() As Boolean
        Dim DateCreated As Date
        Dim Memo As String

        Public Sub Initialize()
            ReDim Reserve(CInt(c_Reserve))
        End Sub

    End Structure

    Public Structure type_Buero
        Dim BueroName As String 'Büro Nummer oder Firmenname oder Abteilung
        Dim Computer() As type_Computer
        Dim ComputerCount As Short
        <VBFixedArray(CInt(c_Geo7Moduls))> Dim Geo7() As type_Modul
        <VBFixedArray(CInt(c_GEORGModuls))> Dim GEORG() As type_Modul
        <VBFixedArray(CInt(c_Reserve))> Dim Reserve() As type_Modul

        Dim DateCreated As Date
        Dim Memo As String

        Public Sub Initialize()
            ReDim Geo7(CInt(c_Geo7Moduls))
            ReDim GEORG(CInt(c_GEORGModuls))
            ReDim Reserve(CInt(c_Reserve))
        End Sub

    End Structure

End Module
