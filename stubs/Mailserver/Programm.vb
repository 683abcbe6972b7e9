' Stand-in for the mail server that frmSoftlockVersenden sends to (smtp.strato.de, port 587), which can't
' be had. Built on the SmtpServer package: it offers STARTTLS, takes a login after it and keeps each
' message, attachments included, as an .eml file in a folder.
' Usage: dotnet Mailserver.dll <port> <certificate.pfx> <folder>
Imports System.Buffers
Imports System.IO
Imports System.Net
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading
Imports SmtpServer
Imports SmtpServer.Authentication
Imports SmtpServer.ComponentModel
Imports SmtpServer.Protocol
Imports SmtpServer.Storage

Module Programm

    Sub Main(args As String())
        Dim Optionen = New SmtpServerOptionsBuilder().ServerName("localhost").Endpoint(
            Sub(e) e.Endpoint(New IPEndPoint(IPAddress.Loopback, CInt(args(0)))).AuthenticationRequired().SupportedSslProtocols(SslProtocols.Tls Or SslProtocols.Tls12).Certificate(X509CertificateLoader.LoadPkcs12FromFile(args(1), ""))).Build()
        Dim Dienste As New ServiceProvider()
        Dienste.Add(New Ablage(args(2)))
        Dienste.Add(New DelegatingUserAuthenticator(Function(Benutzer As String, Kennwort As String) Benutzer <> ""))
        Call New SmtpServer.SmtpServer(Optionen, Dienste).StartAsync(CancellationToken.None).Wait()
    End Sub

    Private Class Ablage
        Inherits MessageStore

        Private ReadOnly Ordner As String

        Public Sub New(Ordner As String)
            Me.Ordner = Ordner
        End Sub

        Public Overrides Function SaveAsync(context As ISessionContext, transaction As IMessageTransaction, buffer As ReadOnlySequence(Of Byte), cancellationToken As CancellationToken) As Task(Of SmtpResponse)
            File.WriteAllBytes(Path.Combine(Ordner, Guid.NewGuid().ToString() & ".eml"), buffer.ToArray())
            Return Task.FromResult(SmtpResponse.Ok)
        End Function
    End Class

End Module
