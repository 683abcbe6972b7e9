Option Strict Off
Option Explicit On

<System.Runtime.InteropServices.ProgId("clsLizenzMan_NET.clsLizenzMan")> _
Public Class Geo7XD2clsLizenzMan
    ''' <summary>
    ''' Path of the Jet database that Start opens; it must be set through dnLizenz before Start is
    ''' called.
    ''' </summary>
    Dim m_dnLizenz As String
    ''' <summary>
    ''' One character per module, where position n belongs to module n and an odd character code
    ''' means licensed; p_ladeLizenzen fills it and empties it again when the checksum does not
    ''' match.
    ''' </summary>
    Dim m_w0 As String
    ''' <summary>
    ''' Entries of the form "Bez=value" separated by "|", searched by p_Eintrag.
    ''' </summary>
    Dim m_w1 As String
    ''' <summary>
    ''' Opened only by Start; getZPar, setZPar and p_ladeLizenzen use it directly and need Start to
    ''' have run first.
    ''' </summary>
    Dim cnDB As System.Data.OleDb.OleDbConnection

    ''' <summary>
    ''' Number of module positions loaded, which is 0 before loading or after a failed checksum.
    ''' </summary>
    Function AnzM() As Integer
        AnzM = Len(m_w0)
    End Function

    Public ReadOnly Property Bueroname() As String
        Get
            ' getZPar returns vbNullChar when no row exists, which is how a missing "B" row is
            ' told apart from an empty value.
            Dim wk As String
            wk = Me.getZPar("B")
            If wk = vbNullChar Then
                ' Falls back to a plain "Büroname" row and stores an enciphered copy under "B", so
                ' later reads take the deciphering branch; with neither row the result stays
                ' vbNullChar.
                wk = Me.getZPar("Büroname")
                If wk <> vbNullChar Then
                    Call Me.setZPar("B", p_chiff(wk, "<OFFICE_NAME_KEY>"))
                End If
            Else
                wk = p_dechiff(wk, "<OFFICE_NAME_KEY>")
            End If
            Bueroname = wk
        End Get
    End Property

    WriteOnly Property immerScharf() As Boolean
        Set(ByVal Value As Boolean)
        End Set
    End Property

    WriteOnly Property dnLizenz() As String
        Set(ByVal Value As String)
            m_dnLizenz = Value
        End Set
    End Property

    Private ReadOnly Property p_scharf() As Boolean
        Get
            p_scharf = True
        End Get
    End Property

    Function Eintrag(ByVal Bez As String) As String
        'Gibt den Lizenzeintrag zurück,
        '  denn ein interner kann nicht auf Demo scharfgestellt werden
        If Not p_scharf And Bez = "HL" Then
            If p_Eintrag(Bez) = "an!" Then
                Eintrag = "an!"
            Else
                Eintrag = "aus"
            End If
        Else
            ' p_Eintrag returns an empty string when Bez is not present.
            Eintrag = p_Eintrag(Bez)
        End If
    End Function

    ''' <summary>
    ''' Splits m_w1 at "|" and returns the text after the first "=" of the first item whose name
    ''' equals Bez, so a value may itself contain "="; items without "=" are skipped. Example: m_w1
    ''' "HL=an!|X=7" with Bez "X" gives "7".
    ''' </summary>
    Private Function p_Eintrag(ByVal Bez As String) As String
        Dim r As String
        Dim Len_Item As Integer
        Dim i As Integer
        Dim j As String
        Dim Items() As String
        r = String.Empty
        Items = Split(m_w1 + "|", "|")
        For i = LBound(Items) To UBound(Items)
            Len_Item = InStr(Items(i), "=")
            If Len_Item > 0 Then
                j = Left(Items(i), Len_Item - 1)
                If j = Bez Then
                    r = Mid(Items(i), Len_Item + 1)
                    Exit For
                End If
            End If
        Next
        p_Eintrag = r

    End Function

    ''' <summary>
    ''' Rebuilds m_w0 and m_w1 from the "Zeile" rows that speichereLizenzen wrote; the deciphered
    ''' text is expected as w0|checksum|w1.
    ''' </summary>
    Private Sub p_ladeLizenzen()
        Dim i As Integer, j As Integer, Zeiger As Integer
        Dim sw As String = String.Empty, k As Integer, Summe As Integer
        Zeiger = -1
        m_w0 = ""
        m_w1 = ""


        Dim sSQL As String
        Dim rs As System.Data.OleDb.OleDbDataReader
        Dim cmd As System.Data.OleDb.OleDbCommand = cnDB.CreateCommand

        'W0 einlesen: Zeile 00
        sSQL = "SELECT PAR FROM FREIEPAR WHERE BEZ LIKE 'Zeile %' ORDER BY BEZ"
        cmd.CommandText = sSQL
        rs = cmd.ExecuteReader
        While rs.Read
            sw = sw & rs("Par")
        End While
        rs.Close()
        cmd.Dispose()
        cmd = Nothing

        ' The key is the current office name, so rows written under a different name do not
        ' decipher.
        sw = p_dechiff(sw, Bueroname)
        i = InStr(sw, "|")
        If i > 0 Then
            m_w0 = Left(sw, i - 1)
            sw = Mid(sw, i + 1)

            i = InStr(sw, "|")
            If i > 0 Then
                Zeiger = Val(Left(sw, i - 1))
                m_w1 = Mid(sw, i + 1)
            Else
                ' Without a second "|" the rest is only the checksum and m_w1 stays empty.
                Zeiger = Val(sw)
            End If
        End If
        ' The checksum is the count of odd characters in w0. Example: w0 "BAC" has codes 66, 65
        ' and 67, so Summe is 2 and the stored value must be 2, otherwise nothing is licensed.
        Summe = 0
        For i = 1 To Len(m_w0)
            If Asc(Mid(m_w0, i, 1)) Mod 2 = 1 Then
                Summe = Summe + 1
            End If
        Next
        If Zeiger <> Summe Then
            Zeiger = -1
            m_w1 = ""
            m_w0 = ""
        End If

    End Sub

    Function ModulLizenziert(ByVal ModulNr As Short) As Boolean
        Dim Ptr As String, wk As String
        On Error GoTo L0
        If ModulNr > 0 Then
            ' Mid returns everything from position ModulNr and Asc reads its first character; a
            ' number beyond the length of m_w0 gives "".
            Ptr = Mid(m_w0, ModulNr)
            If Ptr = "" Then
                ModulLizenziert = False
            Else
                ModulLizenziert = (Asc(Ptr) Mod 2 = 1)
                If ModulLizenziert Then
                    'Demolimit
                    wk = Me.Eintrag("D" & CStr(ModulNr))
                    ' A "D<n>" entry that parses as a date limits a licensed module up to and
                    ' including that day; Format and CDate drop the time of Now, so the comparison
                    ' is by day only.
                    If IsDate(wk) Then
                        ModulLizenziert = (CDate(Format(Now, "dd.MM.yyyy")) <= CDate(wk))
                    End If
                End If
            End If
        Else
            ModulLizenziert = False
        End If
        Exit Function
L0:
        ' Any error is reported and the module counts as unlicensed.
        FehlerMeld(Err, "Geo7XD2.ML(" & CStr(ModulNr) & ")")
        ModulLizenziert = False
    End Function

    Function Modul_DemoLimit(ByVal ModulNr As Short) As Date
        Dim Ptr As String, wk As String
        ' Nothing here is the default Date, which is returned when the module is unlicensed or has
        ' no limit; on error Now is returned instead.
        Modul_DemoLimit = Nothing
        On Error GoTo L0
        If ModulNr > 0 Then
            Ptr = Mid(m_w0, ModulNr)
            If Ptr <> "" Then
                If Asc(Ptr) Mod 2 = 1 Then
                    'Demolimit
                    wk = Me.Eintrag("D" & CStr(ModulNr))
                    If IsDate(wk) Then Modul_DemoLimit = CDate(wk)
                End If
            End If
        End If
        Exit Function
L0:
        FehlerMeld(Err, "Geo7XD2.ML(" & CStr(ModulNr) & ")")
        Modul_DemoLimit = Now
    End Function

    ''' <summary>
    ''' Inverse of p_chiff, using the same reversed key: only text wrapped in "§§" is deciphered,
    ''' anything else returns "". An exception inside returns whatever res held at that point.
    ''' </summary>
    Private Function p_dechiff(ByVal e As String, ByVal PW As String) As String
        Dim res As String = String.Empty
        Dim k As Integer, i As Integer, j As Integer, p As Integer
        Dim ts As String = String.Empty, pws As String = String.Empty
        Dim s64 As String = String.Empty
        Try
            Dim hx As String
            For k = 1 To Len(PW)
                pws = Mid(PW, k, 1) & pws
            Next
            If Left(e, 2) = "§§" And Right(e, 2) = "§§" Then
                ' "1" does not occur in s64, so p_chiff can use it to mark a doubled "0", which is
                ' expanded again here before mapping.
                e = Replace(Mid(e, 3, Len(e) - 4), "1", "00")
                hx = "0123456789ABCDEF"
                s64 = "GEOS0FTVeRM@$ZUN"
                For k = 1 To Len(e)
                    ' The position of each character in s64 selects the hex digit at the same
                    ' position, and each pair of hex digits is turned back into one character
                    ' code.
                    p = InStr(1, s64, Mid(e, k, 1))
                    ts = ts & Mid(hx, p, 1)
                Next
                res = ""
                For k = 1 To Len(ts) Step 2
                    p = Val("&H" & Mid(ts, k, 2))
                    res = res & Chr(p)
                Next
                e = res
                ' The key is applied in blocks of its own length, restarting at its first
                ' character in each block; XOR with the same sequence undoes p_chiff.
                For i = 1 To Len(e) Step Len(pws)
                    p = i
                    j = i + Len(pws) - 1
                    If j > Len(e) Then j = Len(e)
                    k = 0
                    For p = i To j
                        k = k + 1
                        Mid(res, p, 1) = Chr(Asc(Mid(res, p, 1)) Xor Asc(Mid(pws, k, 1)))
                    Next
                Next
            End If
        Catch ex As Exception

        End Try
        p_dechiff = res
    End Function

    Function getZPar(ByVal Bez As String) As String
        Dim sSQL As String
        Dim rs As System.Data.OleDb.OleDbDataReader
        Dim cmd As System.Data.OleDb.OleDbCommand = cnDB.CreateCommand
        sSQL = "SELECT PAR FROM FREIEPAR WHERE BEZ=?"
        cmd.CommandText = sSQL
        cmd.Parameters.AddWithValue("BEZ", If(Bez, ""))
        rs = cmd.ExecuteReader
        ' Stays vbNullChar when no row matches; if several rows share Bez, the last one read wins.
        getZPar = vbNullChar
        While rs.Read
            getZPar = rs("Par")
        End While
        rs.Close()
        cmd.Dispose()
        cmd = Nothing
    End Function

    Sub setZPar(ByVal Bez As String, ByVal Par As String)
        With cnDB
            With cnDB.CreateCommand
                ' vbNullChar deletes the row; any other value is written as an update, with an
                ' insert when no row was changed.
                If Par = vbNullChar Then
                    .CommandText = "DELETE FROM FREIEPAR WHERE BEZ=?"
                    .Parameters.AddWithValue("BEZ", If(Bez, ""))
                    .ExecuteNonQuery()
                Else
                    .CommandText = "UPDATE FREIEPAR SET PAR=? WHERE BEZ=?"
                    .Parameters.AddWithValue("PAR", If(Par, ""))
                    .Parameters.AddWithValue("BEZ", If(Bez, ""))
                    Dim Anz As Object = .ExecuteNonQuery
                    ' OleDb "?" parameters are positional, so the list is cleared and refilled in
                    ' the column order of the INSERT.
                    If Anz = 0 Then 'kein UPDATE passiert
                        .CommandText = "INSERT INTO FREIEPAR(BEZ,PAR) VALUES(?,?)"
                        .Parameters.Clear()
                        .Parameters.AddWithValue("BEZ", If(Bez, ""))
                        .Parameters.AddWithValue("PAR", If(Par, ""))
                        .ExecuteNonQuery()
                    End If
                End If
                .Dispose()
            End With
        End With
    End Sub


    ''' <summary>
    ''' Empty values are not written, and the "|Bez=value" layout is what p_Eintrag parses back.
    ''' </summary>
    Sub speichereEintrag(ByRef ml As String, ByVal Bez As String, ByVal Inhalt As String)
        If Inhalt <> "" Then ml = ml & "|" & Bez & "=" & Inhalt
    End Sub

    ''' <summary>
    ''' The text of ml before the first "|" is a ";" list of licensed module numbers. The rest,
    ''' starting at that "|", is appended unchanged, so it must begin with a checksum equal to the
    ''' count of listed numbers from 1 to MaxAnzL.
    ''' </summary>
    Sub speichereLizenzen(ByVal Bueroname As String, ByVal ml As String, ByVal MaxAnzL As Short)
        Dim i As Short, z As Short
        Dim k As Integer, n As Integer
        Dim s As String = String.Empty
        Dim u As String = String.Empty
        If cnDB Is Nothing Then Exit Sub
        If Bueroname = "" Then Exit Sub

        k = InStr(ml, "|")
        If k > 0 Then
            'w1 in w0 mixen
            u = ";" & Left(ml, k - 1) & ";"
            Randomize(DateAndTime.Timer)
            For n = 1 To MaxAnzL
                ' i ends in 1..25 and is forced even, 32 is added when z is odd, and 1 is
                ' subtracted for listed modules; since 64 is even, Chr(i + 64) is odd exactly for
                ' listed modules. Example: n = 3 listed, i = 7 becomes 8, z = 4 keeps 8, then 7,
                ' giving "G" (71, odd).
                i = Int(Rnd(1) * 25) + 1
                z = Int(Rnd(1) * 25) + 1
                If i Mod 2 = 1 Then i = i + 1
                If z Mod 2 = 1 Then i = i + 32
                If InStr(u, ";" & CStr(n) & ";") Then i = i - 1
                s = s & Chr(i + 64)
            Next
            s = s & Mid(ml, k)
            s = p_chiff(s, Bueroname)

            With cnDB.CreateCommand
                ' Old chunks are deleted first so that leftovers from a longer earlier text are
                ' not concatenated on load.
                .CommandText = "DELETE FROM FREIEPAR WHERE BEZ LIKE 'Zeile %'"
                .ExecuteNonQuery()
                .Dispose()
            End With
            i = 0
            ' Stores the cipher text in 200-character rows named "Zeile 001", "Zeile 002" and so
            ' on, which p_ladeLizenzen joins in name order.
            For n = 1 To Len(s) Step 200
                i = i + 1
                u = Mid(s, n, 200)
                Me.setZPar("Zeile " & Format(i, "000"), u)
            Next
            ' "B" is written last and holds the office name that p_ladeLizenzen later uses as the
            ' key, so it must equal the Bueroname used above.
            Me.setZPar("B", Me.p_chiff(Bueroname, "<OFFICE_NAME_KEY>")) 'am Schluß - scharfstellen
        End If

    End Sub


    ''' <summary>
    ''' Reverses the key, XORs the text block by block, writes each code as two hex digits, replaces
    ''' each hex digit with the character at the same position in s64, shortens "00" to "1" and
    ''' wraps the result in "§§".
    ''' </summary>
    Private Function p_chiff(ByVal e As String, ByVal PW As String) As String
        Dim res As String = String.Empty
        Dim wr As String = String.Empty
        Dim cs As String = String.Empty
        Dim k As Integer, i As Integer, j As Integer, p As Integer
        Dim ts As String = String.Empty, pws As String = String.Empty
        Dim s64 As String = String.Empty

        For k = 1 To Len(PW)
            pws = Mid(PW, k, 1) & pws
        Next
        res = e
        For i = 1 To Len(e) Step Len(pws)
            p = i
            j = i + Len(pws) - 1
            If j > Len(e) Then j = Len(e)
            k = 0
            For p = i To j
                k = k + 1
                Mid(res, p, 1) = Chr(Asc(Mid(res, p, 1)) Xor Asc(Mid(pws, k, 1)))
            Next
        Next
        For k = 1 To Len(res)
            ' Right pads to two digits, for example code 10 gives Hex "A" and then "0A".
            wr = wr & Right("00" & Hex(Asc(Mid(res, k, 1))), 2)
        Next


        ts = "0123456789ABCDEF"
        s64 = "GEOS0FTVeRM@$ZUN"
        For k = 1 To Len(wr)
            p = InStr(1, ts, Mid(wr, k, 1))
            cs = cs & Mid(s64, p, 1)
        Next
        cs = Replace(cs, "00", "1")
        p_chiff = "§§" & cs & "§§"

    End Function


    Function Start(ByVal code As String) As Integer
        On Error GoTo L0
        ' Only this exact code opens the database and loads the licenses; any other code returns 0
        ' and leaves cnDB as Nothing.
        If code = "<START_CODE>" Then
            cnDB = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & m_dnLizenz & ";Jet OLEDB:Database PAssword=<DB_PASSWORD>;")
            cnDB.Open()
            p_ladeLizenzen()
            Start = 89000
        End If
        Exit Function
L0:
        ' On an error the message is reported and the function returns 0.
        FehlerMeld(Err, "LM.Start")
    End Function

    Private Sub Class_Terminate_Renamed()
        ' Ignores errors such as cnDB being Nothing when Start never ran.
        On Error Resume Next
        cnDB.Close()
    End Sub
End Class
