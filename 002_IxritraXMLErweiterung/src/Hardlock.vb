Option Compare Text

''' <summary>
''' Wraps the native dongle API in HLVDD.DLL. Bits of hls steer it: bit 1 turns all dongle calls on,
''' bit 2 chooses a hard abort over a test-mode warning, and bit 2048 records that the debug
''' user-count box was already shown. m_HLStatus holds the outcome: -1 means not checked yet, 1
''' means abort, 2 means OK, 3 means a failure in test mode and 4 means the dongle check was
''' skipped.
''' </summary>
Class Hardlock

  'Hardlock-Module
  Private Declare Function HL_ACCINF Lib "HLVDD.DLL" Alias "HL_ACCINF" () As Short
  Private Declare Function HL_AVAIL Lib "HLVDD.DLL" Alias "HL_AVAIL" () As Short
  Private Declare Function HL_MEMINF Lib "HLVDD.DLL" Alias "HL_MEMINF" () As Short
  Private Declare Function HL_LOGOUT Lib "HLVDD.DLL" Alias "HL_LOGOUT" () As Short
  ''' <summary>
  ''' The DLL writes into a caller-supplied string, so Test sizes the buffer to 128 characters with
  ''' Space(128) before the call; an unsized buffer gives the DLL nothing to fill.
  ''' </summary>
  Private Declare Function HL_READBL Lib "HLVDD.DLL" Alias "HL_READBL" (ByRef EEprom As String) As Short
  Private Declare Function HL_SSUBINF Lib "HLVDD.DLL" Alias "HL_SSUBINF" (ByVal ApplID As Integer, ByVal SMode As Short) As Short
  ''' <summary>
  ''' The second argument picks the access mode. check and login first pass HL_NETZ (2) and retry
  ''' with 1 only when that returns status 7 (no module) or 15 (bad search environment).
  ''' </summary>
  Private Declare Function HL_SUBLOG Lib "HLVDD.DLL" Alias "HL_SUBLOG" (ByVal Modad As Short, ByVal remote As Short, ByRef id1 As String, ByRef id2 As String, ByVal ApplID As Integer) As Short

  Private Const HL_STATUS_OK As Short = 0
  Private Const HL_STATUS_NA As Short = 9
  Private Const HL_NETZ As Short = 2

  Private m_AppId As Integer
  Private m_Bueroname As String
  ''' <summary>
  ''' Bit flags as described on the class; Class_Initialize_Renamed starts them at 3, which is bit 1
  ''' plus bit 2.
  ''' </summary>
  Private m_hls As Short
    Private m_HLStatus As Short
    ''' <summary>
    ''' Set through Softlock by the caller before any check; when True, checkHardlock skips Test
    ''' entirely.
    ''' </summary>
    Private m_Softlock As Boolean

  ''' <summary>
  ''' The bit test here reads the hls parameter, while Test reads the instance's hls and AppId
  ''' properties, so both must agree for the check to mean anything. The result is False only when
  ''' bit 1 is set, softlock is off and Test leaves HLStatus at 1. Any runtime error, like normal
  ''' completion, reaches FehlerHandler and returns True.
  ''' </summary>
  Public Function checkHardlock(ByVal hls As Short, ByVal AppId As Short, ByVal BenutzerZul As Short) As Boolean
    ' Zugriff auf Hardlock testen ....
    On Error GoTo FehlerHandler
    If (hls And 1) = 1 And Not m_Softlock Then
      Test(BenutzerZul)
      If HLStatus = 1 Then
        'Programm droht abgebrochen zu werden
        ' Ohne Meldung aus dem Menü aussteigen ..
        ' testen ob Doppelstart, Info bzw. Alarmaufruf trotzdem erwünscht oder 'geduldet' oder Exitus
        ' =3 Testmodus, =5 ==> Import ohne Alarm und Abbruch

        Return False
      End If
    End If
FehlerHandler:
    Return True
  End Function

  Public Property AppId() As Integer
    Get
      AppId = m_AppId
    End Get
    Set(ByVal Wert As Integer)
      ' Negative ids are ignored and the previous value stays; Test and Logout treat 0 as "no
      ' dongle check".
      If Wert >= 0 Then m_AppId = Wert
    End Set
  End Property

  Public Property BueroName() As String
    Get
      BueroName = m_Bueroname
    End Get
    Set(ByVal Wert As String)
      m_Bueroname = Wert
    End Set
  End Property

  Public ReadOnly Property HLStatus() As Short
    Get
      HLStatus = m_HLStatus
    End Get
  End Property

  ''' <summary>
  ''' Write-only; clsHardlockMan sets it right after construction, before login or check runs.
  ''' </summary>
  Friend WriteOnly Property Softlock() As Boolean
    Set(ByVal value As Boolean)
      m_Softlock = value
    End Set
  End Property

  Public Property hls() As Short
    Get
      hls = m_hls
    End Get
    Set(ByVal Wert As Short)
      m_hls = Wert
    End Set
  End Property

  ''' <summary>
  ''' This interactive test reports its progress in the form's title bar and puts the old title back
  ''' at the end. It logs out first, so the login loop starts without a leftover session. On success
  ''' it enables the button, runs Test, logs out and confirms; on failure it disables the button and
  ''' shows the status number in the title.
  ''' </summary>
  Public Sub check(ByRef b As Button, ByRef f As Form, ByVal BenutzerZul As Short)
    Dim Status As Short
    Dim Applid As Short
    Dim id1 As String
    Dim id2 As String

    Dim alt_f As String

    alt_f = f.Text
    f.Text = "Hardlock Logout 1"
    f.Refresh()
    Logout()

    'Testen ob im Büro überhaupt eine Lizenz vorhanden ist
    Applid = Int(Math.Cos(1.25) * 125.361 + Math.Abs(Math.Sin(3.551))) * 44.718
    id1 = "<REF-KEY>"
    id2 = "<VER-KEY>"
    Dim tryCounter As Integer = 0
    Do
      tryCounter += 1
      ' The loop repeats only on status 2 (ALREADY_INIT in Statustext). Each such pass logs out
      ' before the next try, so a stale session is released.
      Status = HL_SUBLOG(Applid, HL_NETZ, id1, id2, AppId)
      If Status = 7 Or Status = 15 Then Status = HL_SUBLOG(Applid, 1, id1, id2, AppId)
      f.Text = "Login " & tryCounter
      f.Refresh()
      System.Windows.Forms.Application.DoEvents()

      ' Serverzeitüberschreitung abfangen;;;
      If Status = 2 Then Logout()
      'Wenn nur ein Loginversuch nötig war, kommt alles in Ordnung
      'Falls beim 3. oder 4. mal eingeloggt worden ist, kommt alles in Ordnung

      If tryCounter > 1000 Then
        Status = -1000
        Exit Do
      End If

    Loop While Status = 2

    If Status = HL_STATUS_OK Then
      Status = HL_ACCINF()
      b.Enabled = True
      f.Text = "Hardlock Testen"
      f.Refresh()
      Test(BenutzerZul)
      f.Text = "Hardlock Logout 2"
      f.Refresh()
      Logout()
      f.Text = "Test komplett"
      f.Refresh()
      Beep()
      MsgBox("Hardlock Test erfolgreich!", MsgBoxStyle.OkOnly, "Hardlock testen")
    Else
      f.Text = "Status " & Status
      Beep()
      b.Enabled = False
      MsgBox("Hardlock wurde nicht gefunden!", MsgBoxStyle.Exclamation, "Hardlock testen")
    End If
    ' Restores the title saved in alt_f on both the success and the failure path.
    f.Text = alt_f
  End Sub

  ''' <summary>
  ''' Like check, but with no initial logout, no retry cap and no UI beyond message boxes. The
  ''' outcome is recorded only in m_HLStatus: 2 on success, 4 when the guard is not met, and
  ''' otherwise whatever Programmabbruch sets (1 or 3).
  ''' </summary>
  Public Sub login()
    Dim Status As Short
    Dim Applid As Short

    Dim id1 As String
    Dim id2 As String

    MiMsg("Login 1")
    If AppId > 0 And (hls And 1) = 1 Then
      Applid = Int(Math.Cos(1.25) * 125.361 + Math.Abs(Math.Sin(3.551))) * 44.718
      id1 = "<REF-KEY>"
      id2 = "<VER-KEY>"

      Do
        Status = HL_SUBLOG(Applid, HL_NETZ, id1, id2, AppId)
        ' Status 7 or 15 from the network attempt triggers a second, local attempt with mode 1
        ' before the status is judged.
        If Status = 7 Or Status = 15 Then Status = HL_SUBLOG(Applid, 1, id1, id2, AppId)

        MiMsg("Login 2: " & CStr(Status))

        ' Serverzeitüberschreitung abfangen;;;
        If Status = 2 Then Logout()
      Loop While Status = 2

      'Wenn nur ein Loginversuch nötig war, kommt alles in Ordnung
      'Falls beim 3. oder 4. mal eingeloggt worden ist, kommt alles in Ordnung

      If Status = HL_STATUS_OK Then
        Status = HL_ACCINF()
        ' 2 is the value clsHardlockMan accepts, along with 3 and 4, before it goes on to call
        ' Test.
        m_HLStatus = 2

      ElseIf Status = 14 Then ' 32-Bit Treiber laden
        'Folgende Dateien werden benötigt: HLDRV32.EXE, HLSETUP.EXE sowie verschiedene Hilfsdateien (*.TXT)
        Programmabbruch("Bei Windows NT/2000/XP laden Sie sich bitte die HlDrv32.exe von www.vendor.example herunter und führen diese an Ihrer Arbeitsstation aus." _
                        & Chr(13) & Chr(13) & "Fehlertext: " & Statustext(Status))
      Else
        Programmabbruch("Kein Geo8 Hardlock gefunden!" & Chr(13) & "Bitte Hardlock und Treiber am Server prüfen." & _
                       Chr(13) & Chr(13) & "Details:" _
                       & Chr(13) & "Fehlertext: " & Statustext(Status) & Chr(13) & _
                       "Büroname aus Parameter-Datenbank: " & Chr(34) & BueroName & Chr(34))
      End If
    Else
      ' 4 marks that no dongle login was attempted; clsHardlockMan still counts this as a
      ' go-ahead.
      m_HLStatus = 4
    End If
  End Sub

  ''' <summary>
  ''' The DLL is called only when bit 1 of hls is set, so with the check switched off no HLVDD.DLL
  ''' load is attempted. Exit Sub keeps a successful call from falling into the handler.
  ''' </summary>
  Public Sub Logout()
    On Error GoTo Meldung
    If (hls And 1) = 1 Then
      HL_LOGOUT()
    End If
    Exit Sub
Meldung:
    ' Error 53 is VB's "file not found", which shows up when the DLL cannot be loaded, so the user
    ' gets install instructions instead of the raw error.
    If Err.Number = 53 Then
      Dim Meldung As String
      Meldung = "HLVDD.dll nicht vorhanden." & Chr(13) & "Wurde das IXRITRA Preset 6.x installiert?" & Chr(13) & "Abhilfe für Windows NT/2000/XP: Installieren Sie" & _
        " HlDrv32.exe. Diese Datei finden Sie auf " & Chr(39) & "www.vendor.example/download.htm" & Chr(39) & "."
      FehlerMsg(Meldung)
    Else
      FehlerMeld(Err, "Hardlock_Logout (Befehl HL_LOGOUT)")
    End If
  End Sub

  ''' <summary>
  ''' The body is empty, so every "Login n" and "Test n" trace call made through it has no visible
  ''' effect.
  ''' </summary>
  Private Sub MiMsg(ByRef m As String)
  End Sub

  'schaut nach, ob Demo eingestellt ist
  Private Function p_istDemo(ByRef dn As String) As Boolean
    On Error GoTo Fehler
    Return False

    Exit Function
Fehler:
    FehlerMeld(Err, "Hardlock.p_istDemo:" & Erl())
  End Function

  ''' <summary>
  ''' Always beeps first. With bit 2 set it shows a critical box, sets status 1 and logs out, which
  ''' makes checkHardlock return False. Without bit 2 it only warns that aborting is disabled, sets
  ''' status 3 and keeps the session open.
  ''' </summary>
  Private Sub Programmabbruch(ByVal Meldung As String)
    Dim Datnam As String = String.Empty
    Beep()
    If (hls And 2) = 2 Then 'Dann mit Alarm und Programmabbruch!
      If p_istDemo(Datnam) Then
        MsgBox("Parameter-Datei bitte erneut als Demo freischalten lassen!" & Chr(13) & Chr(13) &
               "Bitte senden Sie die Datei '" & Datnam & "' per Email an support@vendor.example", MsgBoxStyle.Critical, "Geo8.NET")
      Else
        MsgBox(Meldung, MsgBoxStyle.Critical, "Hardlock")
      End If
      m_HLStatus = 1
      Logout()
    Else
      MsgBox(Meldung & Chr(13) & Chr(13) & _
        "Programmabbruch wurde deaktiviert!", MsgBoxStyle.Exclamation, "Hardlock (Testmodus)")
      m_HLStatus = 3
    End If
  End Sub

  Public Sub Halt()
    Logout()
  End Sub

  ''' <summary>
  ''' Turns API status codes into German help text; 256 and 257 come from a separate code range. For
  ''' example, code 13 has no case and yields "Kein Fehlertext verfügbar. (Status 13)".
  ''' </summary>
  Private Function Statustext(ByVal Status As Short) As String
    Select Case Status
      Case 1
        Statustext = "Die API-Struktur ist nicht initialisiert. Die Funktion kann nicht ausgeführt werden. " & _
          "Es muß zuerst ein erfolgreicher HL_Login(...) durchgeführt werden." & _
          Chr(13) & "(Status 1/NOT_INIT)"
      Case 2
        Statustext = "Die API-Struktur ist bereits initialisiert. " & _
          "Es wurde versucht, die Struktur ein zweites Mal zu initialisieren, ohne diese vorher freizugeben." & _
          Chr(13) & "(Status 2/ALREADY_INIT)"
      Case 3
        Statustext = "Unbekannte Modul-ID. Diese ID wird von der API nicht unterstützt. In der Regel liegt ein Programmierfehler (falscher Pointer) vor." & _
          Chr(13) & "(Status 3/UNKNOWN_DONGLE)"
      Case 4
        Statustext = "Unbekannte API-Funktionsnummer. Es wurde eine falsche Funktionsnummer übergeben. In der Regel liegt ein Programmierfehler (falscher Pointer) vor." & _
          Chr(13) & "(Status 4/UNKNOWN_FUNC)"
      Case 7
        Statustext = "Kein Modul angeschlossen. Bei Netzwerkbetrieb kann auch folgende Ursache vorliegen: " & _
          "Timeout, die Station mit HL-Server kann über das Netz nicht erreicht werden." & _
          Chr(13) & "(Status 7/NO_DONGLE)"
      Case 8
        Statustext = "Fehler im Netzwerkbetrieb (" & Chr(34) & "remote" & Chr(34) & "), wenn beispielsweise kein Protokoll (wie IPX oder NetBios) am lokalen Client-System geladen ist." & _
          Chr(13) & "(Status 8/NETWORK_ERROR)"
      Case 9
        Statustext = "Der gesetzte Zugriffsmodus ist ungültig (z.B. ACCESS = 0). In der Regel liegt ein Programmierfehler (falscher Pointer) vor." & _
          Chr(13) & "(Status 9/NO_ACCESS)"
      Case 10
        Statustext = "Bei Aufruf einer Funktoon wurde ein falscher oder ungültiger Parameter angegeben." & _
          Chr(13) & "(Status 10/INVALID_PARAM)"
      Case 11
        Statustext = "Bei der Kommunikation wurde festgestellt, daß HL-Server oder ein installierter Hardlock Treiber nicht " & _
          "mit der verwendeten API-Version kompatibel ist." & _
          Chr(13) & "(Status 11/VERSION_MISMATCH)"
      Case 12
        Statustext = "Bei einer Routine, die versucht Speicher zu allokieren, ist ein Fehler aufgetreten." & _
          Chr(13) & "(Status 12/DOS_ALLOC_ERROR)"
      Case 14
        Statustext = "Ein benötigter Treiber kann nicht geöffnet werden. Meist ist der Treiber nicht installiert." & _
          Chr(13) & "(Status 14/CANNOT_OPEN_DRIVER)"
      Case 15
        Statustext = "Die gesetzte Umgebungsvariable zur Suchreihenfolge der API enthält nur fehlerhafte Einträge." & Chr(13) & _
        "(Status 15/INVALID_ENV)"
      ' SoftRED Status codes
      Case 256
        Statustext = "Dieser Fehlercode ergibt sich, wenn der bzw. die HL-Server keinen freien Login-Tabellenplatz zur " & _
          "Verfügung haben und sich eine Station einloggen möchte." & Chr(13) & _
          "(Status 256/TOO_MANY_USERS)"
      Case 257
        Statustext = "[Schalten Sie den Drucker ein, schalten Sie ihn online oder entfernen Sie den Drucker " & _
          "von der Schnittstelle.]" & Chr(13) & _
          "(Status 257/SELECT_DOWN)"
      Case Else
        Statustext = "Kein Fehlertext verfügbar. (Status " & CStr(Status) & ")"
    End Select

  End Function

  ''' <summary>
  ''' Runs HL_AVAIL, then HL_MEMINF, then reads the 128-character memory block and the current user
  ''' count. It checks the office name and the user limit against that data, and each failure goes
  ''' through Programmabbruch. Status 9 from HL_MEMINF leads to a logout, a new login and a
  ''' recursive Test.
  ''' </summary>
  Public Sub Test(ByVal BenutzerZul As Short)
    Dim Status As Short
    Dim EEprom As String
    Dim Anzahl As Short
    Dim Buroraw As String
    Dim Buroname As String
    Dim anz As String
    Dim BuronameHardlock As Short

    If AppId > 0 And (hls And 1) = 1 Then
      Status = HL_AVAIL()
      MiMsg("Test 1: " & CStr(Status))
      If Status = HL_STATUS_OK Then
        Status = HL_MEMINF()
        MiMsg("Test 2: " & CStr(Status))
        If Status = HL_STATUS_OK Then
          EEprom = Space(128)
          HL_READBL(EEprom)
          Anzahl = HL_SSUBINF(AppId, 1)
          ' A count of -1 is treated as one user, so the message text and the limit comparison
          ' below always see a count of at least 1 in that case.
          If Anzahl = -1 Then Anzahl = 1

          'An welcher Stelle das Büro steht wird aus der Applikationsnummer ermittelt.
          Buroraw = Mid(EEprom, 33, 48)
          Buroname = Replace(Buroraw, vbNullChar, "")
          Buroname = Trim(Buroname)
          'Ermittelt an welcher Stelle das Büro im Hardlock steht
          BuronameHardlock = Val(Mid(EEprom, AppId, 1))

          ' Set before the checks, so a Programmabbruch call that follows overwrites it with 1 or
          ' 3.
          m_HLStatus = 2 'Alles läuft rund und bestens - fast jedenfalls

          ' Option Compare Text makes this comparison ignore case. A 60-character database name is
          ' cut to its first 48 characters; an empty name read from the dongle always fails.
          If Left(BueroName, 48) <> Buroname Or Buroname = "" Then
            Programmabbruch("Büroname im Hardlock stimmt nicht mit Einstellung" & Chr(13) & _
             "in Datenbank überein." & Chr(13) & _
             "Wenden Sie sich an IXRITRA (Fax 01234-567890), um " & Chr(13) & _
             "einen neuen HL-Server anzufordern." & Chr(13) & Chr(13) & _
             "Hardlock: " & Chr(39) & Buroname & Chr(39) & Chr(13) & _
             "Datenbank: " & Chr(39) & Left(BueroName, 48) & Chr(39))
          End If

          ' Shown only when aborting is off and bit 2048 is still clear. Setting 2048 afterwards
          ' limits the box to once per instance, because the flag lives in m_hls.
          If (hls And 2) <> 2 And (hls And 2048) = 0 Then ' Nicht meckern, wenn Anzahl Benutzer überschritten wurde
            Dim zu As String

            Beep()
            zu = "sind "
            If Anzahl = 1 Then zu = "ist "
            MsgBox("Jetzt " & zu & CStr(Anzahl) & " Benutzer eingeloggt. Es können max. " & CStr(BenutzerZul) & " eingeloggt sein." & Chr(13) & Chr(13) & _
            "Name im Hardlock: " & Buroname & Chr(13) & "Programmnummer ist " & CStr(AppId), MsgBoxStyle.Information, "Hardlock (Debug Modus)")
            hls = hls Or 2048
          End If

          ' Only enforced when bit 2 is set. With 3 users logged in and BenutzerZul = 2, the
          ' "exceeded" text is shown; with BenutzerZul = 0, any count of 1 or more gets the "no
          ' licence" text.
          If Anzahl > BenutzerZul And (hls And 2) = 2 Then
            If BenutzerZul > 0 Then
              anz = "Die zulässige Benutzeranzahl (" & CStr(BenutzerZul) & ") wurde überschritten!" & Chr(13) & _
                    "Bitte Benutzer freigeben oder weitere Lizenzen erwerben."
            Else
              anz = "Sie haben keine Lizenz für dieses Modul erworben." & Chr(13) & _
                "Wenden Sie sich an IXRITRA, um Lizenzen zu erwerben."
            End If
            Programmabbruch(anz)
          End If

        ElseIf Status = 9 Then
          'Wenn ein Access-Denied Fehler kommt, ist das Programmende bereits eingeleitet. HL-Funktionen können nicht mehr
          'aufgerufen werden. Damit die vermeintliche Sperre in Windows komplett aufgehoben wird muss der Access wieder
          'zugelassen und der Hardlock Logout 2-mal ausgeführt werden.
          ' Zugriff auf den Hardlock erhalten? Dann ein zweiter Versuch .. zuweisen zu HL_Accinf
          If HL_ACCINF() = 2 Then
            Beep()
            MsgBox("Kein Zugriff auf Hardlock mehr möglich!" & Chr(13) & _
                   "neuer Login ...", MsgBoxStyle.OkOnly, "Hardlock")
            ' Logout / erneut Einloggen und nochmals testen
            Logout()
            login()
            Test(BenutzerZul)
          End If
        Else
          Programmabbruch("Es ist ein Fehler aufgetreten." & Chr(13) & Chr(13) & _
                                    "Details:" & Chr(13) & "Fehlertext zum Rückgabewert von HL_MEMINF(): " _
                                      & Statustext(Status))

        End If
      Else
        ' Reached when HL_AVAIL fails, so the shown status comes from HL_AVAIL and not from
        ' HL_MEMINF.
        Programmabbruch("Kein Geo8 Hardlock gefunden!" & Chr(13) & "Bitte Hardlock und Treiber am Server prüfen." & _
                       Chr(13) & Chr(13) & "Details:" _
                       & Chr(13) & "Fehlertext: " & Statustext(Status))
      End If
    End If
  End Sub

  ''' <summary>
  ''' Defaults: AppId 0 keeps Test and login from touching the DLL until a real id is set. hls 3
  ''' turns the dongle check and hard abort on, and HLStatus -1 means not checked yet.
  ''' </summary>
  Private Sub Class_Initialize_Renamed()
    m_AppId = 0
    m_Bueroname = ""
    m_hls = 3
    m_HLStatus = -1
  End Sub

  Public Sub New()
    MyBase.New()
    Class_Initialize_Renamed()
  End Sub

End Class
