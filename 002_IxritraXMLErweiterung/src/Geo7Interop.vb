Imports System.Runtime.InteropServices
Imports System
Imports System.Runtime.Remoting.Messaging

<ProgId("Geo7Interop_NET.Geo7Interop")>
Public Class Geo7Interop


Private g_HLMan As clsHardlockMan
		
		Sub New()

			
		End Sub

        Function InitGeo7(ByRef dn As String) As Boolean
            If dn = "LOGOUT" Then
                g_HLMan.Logout()
                Return False
            End If
		
        Dim zw As String

        On Error GoTo Fehler
		
		Dim m_Lm As New Geo7XD2clsLizenzMan
		Dim f As Boolean
			
		Dim b As Boolean = FileExist(dn)
		If b Then
			m_Lm.dnLizenz = dn
            f = m_Lm.Start("Jonas") = 89000
            If f Then
                f = p_initLizenzC_DemoLimit(m_Lm)

                If f Then
                    If f Then
                        If (m_Lm.Eintrag("HL") <> "aus") Then
                            g_HLMan = New clsHardlockMan()
                            g_HLMan.init(m_Lm.Bueroname)

                            Dim cLiz As Short = CType(Val(m_Lm.Eintrag("LIZ")), Short)
                            zw = m_Lm.Eintrag("hls")
                            If zw = "" Then zw = "3"
                            Dim cHlS As Short = CType(Val(zw), Short)
                            If cLiz > 0 Then
                                f = g_HLMan.login(9, cLiz, cHlS)
                            Else
                                f = False
                                Dim Text As String = "Lizenz.mdb nicht in Ordnung: Keine Lizenzen" & vbCr & vbCr & "Bitte Live Update 4 ausführen und Lizenz.mdb an support@hersteller.example mailen." & vbCr & "Besuchen Sie bitte unsere WebSite www.hersteller.example für weitere Hinweise."
                                FehlerMsg(Text)
                            End If
                        End If
                    End If
                End If
            End If
		Else
			Dim Text As String = "erforderliche Datei nicht vorhanden:" & vbCr & dn
			FehlerMsg(Text)
		End If
		Return f
Fehler: 
        FehlerMeld(Err, "IL")
				
		Return False
	End Function
	
	Private Function p_initLizenzC_DemoLimit(ByRef lm As Geo7XD2clsLizenzMan) As Boolean
		Dim ss As String
		Dim l As String
		Dim dt As Date
		Dim i As Short
		
		l = lm.Eintrag("DL")
		If l <> vbNullChar And l <> "" Then
			If IsDate(l) Then
				dt = CDate(l)
				
				ss = GetSetting("Windows", "Integrity", "Mode", "")
				
				If ss = Format(dt, "yyMMdd") And Now <= dt Then
					MsgBox("DEMOLIMIT IST ABGELAUFEN!!!", MsgBoxStyle.Critical, "ACHTUNG!")
					Return False
				ElseIf Now > dt Then 
					SaveSetting("Windows", "Integrity", "Mode", Format(dt, "yyMMdd"))
					MsgBox("Demolimit ist leider abgelaufen!", MsgBoxStyle.Critical, "Geo8.NET")
					Return False
				End If
				If Now >= Date.FromOADate(dt.ToOADate - 7) Then
					MsgBox("Demo läuft bald ab: " & Format(dt, "dd.MM.yyyy") & vbCr & vbCr & "Programm kann dann nicht mehr gestartet werden." & vbCr & "Weitere Informationen erhalten Sie von support@hersteller.example", MsgBoxStyle.Exclamation, "Geo8.NET")
				End If
			End If
		End If
		
		For i = 1 To 20
			l = lm.Eintrag("D" & CStr(i))
			If IsDate(l) Then
				If CDate(Format(Now, "dd.MM.yyyy")) > CDate(l) Then
				ElseIf CDate(Format(Now, "dd.MM.yyyy")) > Date.FromOADate(CDate(l).ToOADate - 7) Then 
					Dim Text As String = "Modul """ & Modulname(i) & """ läuft bald ab! (" & Format(CDate(l), "dd.MM.yyyy") & ")" & vbCr & "Bitte setzen Sie sich mit support@hersteller.example in Verbindung."
					FehlerMsg(Text)
				End If
            End If
        Next
        Return True
    End Function

    Private Function p_initLizenzD_UpdateLimitEx(ByRef lm As Geo7XD2clsLizenzMan) As Boolean
        Dim l As String
        Dim dt As New Date(2220, 10, 18)

        l = lm.Eintrag("UL")
        If Not IsDate(l) Then
			l = lm.getZPar("Limit")
		End If
		If l <> vbNullChar And l <> "" Then
			If IsDate(l) Then
				If CDate(l) < dt Then
                    MsgBox("Kein gültiger Wartungsvertrag und Garantiezeit abgelaufen. Keine Updates mehr möglich. Bitte wenden Sie sich an support@hersteller.example !", MsgBoxStyle.Critical, "Update-Limit")
					Return False
				End If
				
			End If
		End If
        Return True
    End Function
	
	
	Private Function Modulname(ByVal ModulNr As Short) As String
		Select Case ModulNr
			
			Case 1
				Modulname = "Geoint"
			Case 2
				Modulname = "Plot"
			Case 3
				Modulname = "EDBS"
            Case 4
                Modulname = "Leica"
            Case 5
                Modulname = "Zeiss"
            Case 6
                Modulname = "Geodimeter"
            Case 7
                Modulname = "Topcon"
            Case 8
                Modulname = "Sokkia"
            Case 9
                Modulname = "Geograf"
            Case 10
                Modulname = "DXF"
            Case 11
                Modulname = "Autograf"

            Case 12
                Modulname = "Kafka"
            Case 13
                Modulname = "Systra"
            Case 14
                Modulname = "GIAP"
            Case 15
                Modulname = "David"
            Case 16
                Modulname = "REB"
			Case 17
                Modulname = "HBV"
            Case 18
                Modulname = "Nikon"
            Case 19
                Modulname = "ATR"
            Case 20
                Modulname = "Outdoor"
            Case 21
                Modulname = "Leica LQP"
            Case Else
                Modulname = CStr(ModulNr)
        End Select
    End Function

End Class
