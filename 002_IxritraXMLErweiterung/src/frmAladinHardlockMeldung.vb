' Runs an external tool from the startup folder, waits for it, and e-mails the file it leaves
' behind to a fixed support address over authenticated SMTP with TLS. The office name given to the
' constructor is the only caller-supplied data; it ends up in the mail subject and body. The istRS
' property separately reports whether the running executable has one particular file name.
Imports System.IO
Imports System.Net.Mail
Imports System.Net
Imports System.Text

Public Class frmAladinHardlockMeldung
    Private _Büroname As String = ""
    ''' <summary>
    ''' The office name is stored before InitializeComponent and is read only when the mail subject
    ''' and body are built.
    ''' </summary>
    Public Sub New(Büroname As String)
        _Büroname = Büroname
        InitializeComponent()

    End Sub
    Public ReadOnly Property istRS() As Boolean
        Get
            Dim exename As String = System.IO.Path.GetFileName(Application.ExecutablePath)
            ' The path is reduced to its file name and both sides are lowercased, so any casing of
            ' that exact file name returns True.
            If exename.ToLower = "Georg RS.exe".ToLower Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Private Sub btnBeenden_Click(sender As Object, e As EventArgs) Handles btnBeenden.Click
        Me.Close()
    End Sub

    Private Sub btnLizenzVorbereiten_Click(sender As Object, e As EventArgs)
        Dim anw As String = System.IO.Path.Combine(Application.StartupPath, "Softlockmaker.exe")
        Dim prc As Process = Process.Start(anw, "ohneMeldung")
        ' Waiting for exit ensures the tool has finished writing Softlock.gid before the existence
        ' check below; the UI thread is blocked until then.
        prc.WaitForExit()

        Dim fi As String = System.IO.Path.Combine(Application.StartupPath, "Softlock.gid")

        ' If the tool produced no file, nothing is sent and the user sees no message.
        If System.IO.File.Exists(fi) Then
            Dim wen_send As New MailMessage
            wen_send.BodyEncoding = System.Text.Encoding.Default

            Try
                wen_send.From = New System.Net.Mail.MailAddress("lizenzsupport@lizenz.example")
            Catch ex As Exception
                wen_send.From = New System.Net.Mail.MailAddress("lizenzsupport@lizenz.example")
            End Try

            wen_send.To.Add("lizenzsupport@lizenz.example")
            wen_send.Subject = "automatischer Softlock für Aladdin ablösung Büro: " & _Büroname
            wen_send.Body = "automatischer Softlock für Aladdin ablösung Büro: " & _Büroname
            wen_send.Attachments.Add(New Attachment(fi))

            ' Send blocks and throws on connection or authentication failure, and nothing in this
            ' handler catches that.
            Dim smtp As New SmtpClient("smtp.strato.de", 587)

            smtp.Credentials = New NetworkCredential("lizenzsupport@lizenz.example", "<SMTP_PASSWORD>")
            smtp.EnableSsl = True
            smtp.Send(wen_send)
        End If
    End Sub

    Private Sub frmAladinHardlockMeldung_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
