Imports System.ServiceProcess
Imports Ixritra.XML.Erweiterung

''' <summary>
''' The "IXRITRA Hardlock" service that BrariVik installs: it starts the USB hardlock watcher, which serves
''' the hardlock to the clients on the network and announces its address to them by broadcast.
''' </summary>
Public Class Dienst
    Inherits ServiceBase

    Public Shared Sub Main()
        ServiceBase.Run(New Dienst With {.ServiceName = "IXRITRA Hardlock"})
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        XMLErweiterung.IxritraUsbHardlockSuchenUndStarten(GEO8Erzwingen:=True, mitDienstVerzögerung:=True)
    End Sub

    Protected Overrides Sub OnStop()
        If XMLErweiterung.GsUsbHl IsNot Nothing Then XMLErweiterung.GsUsbHl.Stop()
    End Sub

End Class
