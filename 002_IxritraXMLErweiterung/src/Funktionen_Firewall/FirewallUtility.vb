Namespace Funktionen_Firewall

    ''' <summary>
    ''' Opens a TCP port in the Windows firewall (Vista and later) through its COM interface. Where there
    ''' is no Windows firewall, CreateObject throws and the caller carries on.
    ''' </summary>
    Public Class FirewallUtility

        Public Shared Sub AddPortExceptionToVistaFirewall(ByVal Name As String, ByVal Port As Integer)
            Dim Regel As Object = CreateObject("HNetCfg.FWRule")
            Regel.Name = Name
            Regel.Protocol = 6 'TCP
            Regel.LocalPorts = Port.ToString()
            Regel.Action = 1 'allow
            Regel.Enabled = True
            CreateObject("HNetCfg.FwPolicy2").Rules.Add(Regel)
        End Sub

    End Class

End Namespace
