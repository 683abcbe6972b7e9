''' <summary>
''' Loads a licence file into one type_Buero record. ReadLIZFile points a clsPGCDecoder at the file,
''' reads the header, then takes every value with ReadField in a fixed order and stores it in
''' m_Buero, which the Buero property hands out. The read order is the file layout, so moving one
''' read shifts every later value into the wrong field.
''' </summary>
Friend Class clsLIZReader

  '---------------------------------------------------------------------------------------
  '-------------------------------- Private declarations --------------------------------
  '---------------------------------------------------------------------------------------

  Private m_Buero As type_Buero

  '---------------------------------------------------------------------------------------
  '-------------------------------- Public Declarations ---------------------------------
  '---------------------------------------------------------------------------------------

  Public Sub ReadLIZFile(ByRef LIZFile As String)
    Dim i As Short
    Dim j As Short
    Dim PGCDecoder As New clsPGCDecoder

    ' Any error during the reads or conversions jumps to ErrHandler and skips the remaining reads.
    On Error GoTo ErrHandler

    PGCDecoder.FileName = LIZFile
    ' The header comes before the first ReadField; the fixed part then takes 3 single values plus
    ' 64 triples, 195 reads in all.
    PGCDecoder.ReadFileHeader()
    With m_Buero
      .BueroName = PGCDecoder.ReadField
      .DateCreated = PGCDecoder.ReadField
      .Memo = PGCDecoder.ReadField
      For i = 1 To 32
        .Geo7(i).License = PGCDecoder.ReadField
        .Geo7(i).Deadline = PGCDecoder.ReadField
        .Geo7(i).Flag = PGCDecoder.ReadField
      Next i
      For i = 1 To 16
        .GEORG(i).License = PGCDecoder.ReadField
        .GEORG(i).Deadline = PGCDecoder.ReadField
        .GEORG(i).Flag = PGCDecoder.ReadField
      Next i
      For i = 1 To 16 'Just a little bit of reserve
        .Reserve(i).License = PGCDecoder.ReadField
        .Reserve(i).Deadline = PGCDecoder.ReadField
        .Reserve(i).Flag = PGCDecoder.ReadField
      Next i
      ' The count is itself a field; it sizes the array and sets how many 41-read records follow.
      .ComputerCount = PGCDecoder.ReadField
      ' A count of 0 gives an empty array, and the loop below does not run.
      ReDim .Computer(.ComputerCount - 1)
      For i = 0 To .ComputerCount - 1
        With .Computer(i)
          .ComputerName = PGCDecoder.ReadField
          .BIOSInfo = PGCDecoder.ReadField
          .BIOSIDs = PGCDecoder.ReadField
          .OEMID = PGCDecoder.ReadField
          .CPULevel = PGCDecoder.ReadField
          .CPUMask = PGCDecoder.ReadField
          .CPURevision = PGCDecoder.ReadField
          .CPUType = PGCDecoder.ReadField
          .Platform = PGCDecoder.ReadField
          .BuildNumber = PGCDecoder.ReadField
          .CSDVersion = PGCDecoder.ReadField
          .MajorVersion = PGCDecoder.ReadField
          .MinorVersion = PGCDecoder.ReadField
          .OEMKey = PGCDecoder.ReadField
          .ProduktName = PGCDecoder.ReadField
          .Owner = PGCDecoder.ReadField
          .Company = PGCDecoder.ReadField
          .VolumeName = PGCDecoder.ReadField
          .SerielNumber = PGCDecoder.ReadField
          .FileSystem_Renamed = PGCDecoder.ReadField
          .FileSystemFlags = PGCDecoder.ReadField
          .Geo7 = PGCDecoder.ReadField
          .GEORG = PGCDecoder.ReadField
          For j = 1 To 16
            ' Any nonzero value is stored as True.
            .Reserve(j) = PGCDecoder.ReadField <> 0
          Next j
          .DateCreated = PGCDecoder.ReadField
          .Memo = PGCDecoder.ReadField
        End With
      Next i
    End With
    PGCDecoder.CloseFile()
    Exit Sub

ErrHandler:
    ' The error is shown and not raised again; m_Buero keeps the values read before the failure.
    MsgBox("Fehler " & Err.Number & vbCr & Err.Description, vbExclamation, "IXRITRA Softlock Fehler")

  End Sub

  '---------------------------------------------------------------------------------------
  '-------------------------------- Friend Properties -----------------------------------
  '---------------------------------------------------------------------------------------

  Friend ReadOnly Property Buero() As type_Buero
    Get
      ' Returns m_Buero as the last ReadLIZFile call left it, or default values if none ran.
      Buero = m_Buero
    End Get
  End Property

End Class
