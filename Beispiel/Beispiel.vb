Imports Ixritra.XML.Erweiterung

''' <summary>
''' Does a host program's part: loads the licence as the maker's host programs do and prints what the
''' library answers. Usage: mono Beispiel.exe PARAMETERORDNER PROGRAMMORDNER LIZENZORDNER
''' </summary>
Module Beispiel

    Function Main(args As String()) As Integer
        Dim Wrapper As Geo8Lizenzwrapper
        Try
            Wrapper = New Geo8Lizenzwrapper(args(0), args(1), args(2))
        Catch ex As Exception
            Console.WriteLine("Geo8Lizenzwrapper.New: " & ex.Message)
            Return 1
        End Try
        Console.WriteLine("Hardlock_Login: " & Wrapper.Hardlock_Login())
        Console.WriteLine("ModulLizenziert(GEOINT): " & Wrapper.ModulLizenziert(Geo8Lizenzwrapper.eModul.GEOINT))
        Console.WriteLine("istLizenzBlackListed: " & Wrapper.istLizenzBlackListed())
        Wrapper.ZeigeAngemeldeteLizenzen()
        Console.WriteLine("ZeigeAngemeldeteLizenzen: geschlossen")
        Wrapper.Hardlock_Logout()
        Console.WriteLine("Hardlock_Logout: abgemeldet")
        Return 0
    End Function

End Module
