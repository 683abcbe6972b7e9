Imports VB = Microsoft.VisualBasic

Module Module1

    Sub FehlerMsg(ByRef Text As String)
        MsgBox(Text, MsgBoxStyle.Critical, "Geo8.NET")
    End Sub

    Sub FehlerMeld(ByRef e As ErrObject, ByVal ort As String)
        Dim Text As String
        Text = "Fehler " & CStr(Err.Number) & vbCr & Err.Description & vbCr & vbCr & "Ort: " & ort
        FehlerMsg(Text)
	End Sub
	
	Function FileExist(ByVal dn As String) As Boolean
		Dim Testdatei As String
		
		On Error Resume Next
		Testdatei = VB.Dir(dn)
		If Err.Number Then
			Testdatei = ""
        End If
        FileExist = (Testdatei <> "")
    End Function

End Module
