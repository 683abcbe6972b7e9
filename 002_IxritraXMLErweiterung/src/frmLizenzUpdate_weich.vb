''' <summary>
''' Modal notice showing the days since a given date and the days left before a cutoff. The clicked
''' button's DialogResult tells the caller to update online (OK) or ignore the notice (Ignore).
''' </summary>
Public Class frmLizenzUpdate_weich
    Public Sub New(ByVal LetzterTag As Date, ByVal AbbruchInTagen As Integer)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Dim t As Integer = Now.Subtract(LetzterTag).TotalDays
        ' TotalDays is rounded to whole days: 10.6 days with AbbruchInTagen 30 shows 11 and 19.
        lblInfo.Text = lblInfo.Text.Replace("%1", t).Replace("%2", AbbruchInTagen - t)
    End Sub

    Private Sub btnInternetUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInternetUpdate.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        Me.DialogResult = Windows.Forms.DialogResult.Ignore
    End Sub
End Class
