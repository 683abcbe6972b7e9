''' <summary>
''' Reads a binary file field by field. The FileName setter opens the file, ReadFileHeader checks
''' it, ReadField is called repeatedly for the values, and CloseFile releases the handle, in that
''' order. ReadFileHeader feeds every byte before the trailing checksum field through clsCRC32 and
''' compares the result with the stored value; on a mismatch Valid becomes False and the header
''' fields stay unread. Every field is followed by a length integer, and NextPos skips that many
''' bytes plus the integer itself to reach the next field. ReadField branches on a type tag: tag "8"
''' holds a length-prefixed string decoded by clsCRC32, tag "7" is returned as read, and any other
''' value is divided by MultiX and multiplied by the sine of the current position. After each field
''' it peeks at the next integer and sets m_Empty when that equals the computed checksum.
''' </summary>
Class clsPGCDecoder
    ' Dateirumpf (Header)
  Private m_DateCreated As Date
  Private m_Version As Single
  Private m_MultiX As Double
  Private m_MaxStep As Integer

  Private m_FileIndex As Integer
  Private m_FilePos As Integer
  Private m_Empty As Boolean
  Private m_CRC As Integer
  Private m_Valid As Boolean
  Private m_CRC32 As New clsCRC32

  Public Sub CloseFile()
    FileClose(m_FileIndex)
  End Sub

  Public WriteOnly Property FileName() As String
    Set(ByVal Value As String)
      m_FileIndex = FreeFile()
      FileOpen(m_FileIndex, Value, OpenMode.Binary)
      m_FilePos = 1
    End Set
  End Property

  Public ReadOnly Property Valid() As Boolean
    Get
      Return m_Valid
    End Get
  End Property

  Public ReadOnly Property DateCreated() As Date
    Get
      Return m_DateCreated
    End Get
  End Property

  Public Sub ReadFileHeader()
    Dim OldFilePos As Integer
    Dim ReadCRC As Integer, CurrentByte As Byte

    m_CRC = 0
    For OldFilePos = 1 To LOF(m_FileIndex) - LenB(ReadCRC)
      FileGet(m_FileIndex, CurrentByte, OldFilePos)
      m_CRC32.UpdateCRC32(m_CRC, CurrentByte)
    Next
    FileGet(m_FileIndex, ReadCRC, OldFilePos)

    If ReadCRC <> m_CRC Then
      m_Valid = False
      Exit Sub
    Else
      m_Valid = True
    End If

    FileGet(m_FileIndex, m_Version, m_FilePos) : NextPos()
    FileGet(m_FileIndex, m_DateCreated, m_FilePos) : NextPos()
    FileGet(m_FileIndex, m_MaxStep, m_FilePos) : NextPos()
    FileGet(m_FileIndex, m_MultiX, m_FilePos) : NextPos()
  End Sub

  Public Function ReadField() As Object
    Dim str_Buf As String, ReadSize As Integer
    Dim FieldType As String = String.Empty, ReadBuf As Object, Empty3 As Integer, LenEnd As Boolean
    ReadBuf = Nothing
    FileGet(m_FileIndex, FieldType, m_FilePos, False) : NextPos()
    Select Case FieldType
      Case CStr(8)
        FileGet(m_FileIndex, ReadSize, m_FilePos) : NextPos()
        str_Buf = New String(ChrW(0), ReadSize)
        FileGet(m_FileIndex, str_Buf, m_FilePos, False)
        ReadBuf = m_CRC32.DecodeString(str_Buf)
      Case CStr(7)
        FileGetObject(m_FileIndex, m_FilePos, ReadBuf)
      Case Else
        FileGetObject(m_FileIndex, m_FilePos, ReadBuf)
        ReadBuf = (ReadBuf / m_MultiX) * Math.Sin(m_FilePos)
    End Select
    NextPos()

    ReadField = ReadBuf
    FileGet(m_FileIndex, Empty3, m_FilePos + Len(Empty3) - 1)

    LenEnd = Empty3 = m_CRC
    If LenEnd Then
      m_Empty = True
    End If
  End Function

  Private Sub NextPos()
    m_FilePos = Seek(m_FileIndex)

    Dim ReadSize As Integer
    FileGet(m_FileIndex, ReadSize, m_FilePos)
    m_FilePos = m_FilePos + ReadSize + LenB(ReadSize)
  End Sub

  Function LenB(ByVal ObjStr As String) As Integer
    If Len(ObjStr) = 0 Then
      ' Return 0 if the string has a length of 0.
      LenB = 0
    Else
      ' Calculate the length of the string.
      LenB = System.Text.Encoding.Unicode.GetByteCount(ObjStr)
    End If
  End Function

  Private Function LenB(ByVal Obj As Object) As Integer
    Dim ObjLen As Integer

    ' Calculate the length of the object passed in. It also
    ' handles the case if a string was passed in.
    If Obj Is Nothing Then
      ObjLen = 0
    Else
      Try
        ObjLen = Len(Obj)
      Catch
        Try
          ObjLen = Runtime.InteropServices.Marshal.SizeOf(Obj)
        Catch
          ObjLen = -1
        End Try
      End Try
    End If
    Return ObjLen
  End Function
End Class
