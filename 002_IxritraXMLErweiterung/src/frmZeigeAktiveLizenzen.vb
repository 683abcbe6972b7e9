''' <summary>
''' Shows which computers currently hold a GEO license on the USB hardlock. The constructor keeps
''' the watcher it is given and starts a timer. Each tick rebuilds the label from the watcher's
''' login list, and the close button closes the form.
''' </summary>
Friend Class frmZeigeAktiveLizenzen

    Private Wächter As USBHardlockWaechter
    Private SN As String = ""

    Public Sub New(ByRef Wächter As USBHardlockWaechter)


        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Try
            Me.Wächter = Wächter
            tmrLizenzAktiv.Start()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "USB Hardlock", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Fügen Sie jede Initialisierung nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Private Sub tmrLizenzAktiv_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrLizenzAktiv.Tick
        If Not Wächter Is Nothing Then
            Dim Anmeldungen As List(Of Anmeldung) = Wächter.getHardlockLogins(eSoftware.GEO)

            'aktualisiere alle 1000ms
            If Anmeldungen.Count > 0 Then
                Dim Line As String = ""
                For Each Anmeldung As Anmeldung In Anmeldungen
                    ' Each login becomes one line with its date and computer name, and the label
                    ' is replaced rather than appended to on every tick.
                    Line = Line & Anmeldung.Datum.ToString & " " & Anmeldung.Computername & vbCrLf
                Next
                lblAktiv.Text = Line
            Else
                lblAktiv.Text = "keine Lizenzen in Benutzung"
            End If
        Else
            ' A missing watcher shows the same text as an empty login list.
            lblAktiv.Text = "keine Lizenzen in Benutzung"

        End If

    End Sub

    Private Sub btnSchließen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSchließen.Click
        Me.Close()
    End Sub

End Class
