' Dialog that creates a softlock ID for the office, writes it to a file and mails that file to
' support. Clicking the button checks that an identification is entered and a network is up. It
' then generates the ID through XMLErweiterung for product GEO8 and writes Softlock.gid to the
' working directory. SendMail reads that same relative file back and sends it. The dialog result
' becomes OK only when sending succeeds; the constructor's manual flag changes only the dialog
' texts.
Imports System.Net.Mail
Imports System.IO
Imports System.Text

Public Class frmSoftlockVersenden
    Private _Büroname As String = ""

    Private Sub cmdSoftlock_Click(sender As Object, e As EventArgs) Handles cmdSoftlock.Click

        ' Whitespace-only input counts as empty; the Load handler pre-fills the machine name, so
        ' this normally passes unless the user clears it.
        If txtIdentifikation.Text.Trim = String.Empty Then
            MsgBox("Bitte geben Sie eine Identifikationsmöglichkeit an (z.B. ihr Name oder Name des PCs).", MsgBoxStyle.Information, String.Empty)
            Return
        End If

        ' GetIsNetworkAvailable only reports that some network interface is up, not that the mail
        ' server is reachable; that failure surfaces later in SendMail.
        If Me.Internetverbindung = False Then
            MsgBox("Internetverbindung konnte nicht hergestellt werden!" & vbNewLine & vbNewLine &
                   "Bitte erstellen Sie den Softlock ggf. manuell über die 'Softlockmaker.exe'.",
                                        MsgBoxStyle.Exclamation, String.Empty)
            Return
        End If

        Try
            Dim newXML As New XMLErweiterung
            newXML.Produkt = XMLErweiterung.eProdukt.GEO8
            Dim softlock As String = newXML.SoftlockId()
            Dim pc As String = My.Computer.Name.ToUpper

            ' The first generated ID is recorded as the creation-time device ID; an existing value
            ' is left unchanged on later runs.
            If newXML.DeviceID_bei_Softlockerstellung = String.Empty Then
                newXML.DeviceID_bei_Softlockerstellung = softlock
            End If

            ' The path is relative, so it resolves against the current working directory, the same
            ' place SendMail reads from. Contents are two lines: the ID, then the upper-cased PC
            ' name, e.g. "<id>\r\nPC01".
            System.IO.File.WriteAllText("Softlock.gid", softlock & vbNewLine & pc)

        Catch ex As Exception
            MsgBox("Fehler beim Generieren des Softlocks!" & vbNewLine & vbNewLine &
                   "Fehler: " & ex.Message & vbNewLine & vbNewLine &
                   "Bitte erstellen Sie den Softlock ggf. manuell über die 'Softlockmaker.exe'.",
                                        MsgBoxStyle.Exclamation, String.Empty)
            Return
        End Try

        ' Setting DialogResult closes a modally shown dialog; if sending fails, the dialog stays
        ' open so the user can retry.
        If SendMail() Then DialogResult = DialogResult.OK
    End Sub

    Private ReadOnly Property Internetverbindung() As Boolean
        Get
            Try
                ' Any exception from the query is treated as having no connection.
                Return System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable()
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    Private Function SendMail() As Boolean
        Try

            ' The bytes are loaded into memory, so the attachment does not hold the file open; the
            ' attachment keeps the name Softlock.gid.
            Dim WenMem As MemoryStream = New MemoryStream(File.ReadAllBytes("Softlock.gid"))

            Dim wen_send As New MailMessage
            wen_send.BodyEncoding = System.Text.Encoding.Default

            Try
                ' An empty or malformed address makes MailAddress throw, and the fixed support
                ' address is used as sender instead.
                wen_send.From = New System.Net.Mail.MailAddress(txtEMail.Text.Trim)
            Catch ex As Exception
                wen_send.From = New System.Net.Mail.MailAddress("support@lizenz.example")
            End Try

            wen_send.To.Add("support@lizenz.example")
            wen_send.Subject = "Softlock für " & _Büroname & " angefordert"
            wen_send.Body = "Identifikation: " & Me.txtIdentifikation.Text

            wen_send.Attachments.Add(New Attachment(WenMem, "Softlock.gid"))

            Dim smtp As New SmtpClient("smtp.strato.de", 587)

            smtp.Credentials = New Net.NetworkCredential("lizenzsupport@lizenz.example", "<SMTP_PASSWORD>")
            smtp.EnableSsl = True
            smtp.Send(wen_send)

            Return True

        Catch ex As Exception
            MsgBox("Fehler beim Versenden der EMail!" & vbNewLine & vbNewLine _
                   & "Fehler: " & ex.Message & vbNewLine & vbNewLine _
                   & "Bitte schicken Sie die Datei '" & IO.Path.Combine(My.Application.Info.DirectoryPath, "Softlock.gid") & "' ggf. manuell an support@lizenz.example",
                        MsgBoxStyle.Exclamation, String.Empty)
        End Try
        Return False
    End Function

    Private Sub frmSoftlockVersenden_Load(sender As Object, e As EventArgs) Handles Me.Load
        txtIdentifikation.Text = My.Computer.Name
    End Sub

    Public Sub New(Büroname As String, manueller_Aufruf As Boolean)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _Büroname = Büroname
        ' Manual mode only retitles the heading, the description and the ignore button; the flow
        ' is otherwise the same.
        If manueller_Aufruf Then
            lbÜberschrift.Text = "Neuen Softlock-Key erstellen"
            lbBeschreibung.Text = "Über diesen Dialog kann automatisch ein neuer Softlock-Key erzeugt und an IXRITRA versendet werden." & vbNewLine & vbNewLine &
                "Bitte geben Sie eine Identifikationsmöglichkeit (z.B. ihr Name oder Name des PCs) an:"
            cmdIgnorieren.Text = "Abbrechen"
        End If

    End Sub
End Class
