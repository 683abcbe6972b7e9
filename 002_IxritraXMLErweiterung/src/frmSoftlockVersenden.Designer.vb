<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSoftlockVersenden
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSoftlockVersenden))
        Me.lbBeschreibung = New System.Windows.Forms.Label()
        Me.lbÜberschrift = New System.Windows.Forms.Label()
        Me.txtIdentifikation = New System.Windows.Forms.TextBox()
        Me.cmdIgnorieren = New System.Windows.Forms.Button()
        Me.cmdSoftlock = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtEMail = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'lbBeschreibung
        '
        Me.lbBeschreibung.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbBeschreibung.Location = New System.Drawing.Point(12, 47)
        Me.lbBeschreibung.Name = "lbBeschreibung"
        Me.lbBeschreibung.Size = New System.Drawing.Size(560, 60)
        Me.lbBeschreibung.TabIndex = 0
        Me.lbBeschreibung.Text = resources.GetString("lbBeschreibung.Text")
        '
        'lbÜberschrift
        '
        Me.lbÜberschrift.AutoSize = True
        Me.lbÜberschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbÜberschrift.Location = New System.Drawing.Point(12, 9)
        Me.lbÜberschrift.Name = "lbÜberschrift"
        Me.lbÜberschrift.Size = New System.Drawing.Size(388, 29)
        Me.lbÜberschrift.TabIndex = 1
        Me.lbÜberschrift.Text = "Neuer Softlock-Key erforderlich!"
        '
        'txtIdentifikation
        '
        Me.txtIdentifikation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtIdentifikation.Location = New System.Drawing.Point(15, 110)
        Me.txtIdentifikation.Name = "txtIdentifikation"
        Me.txtIdentifikation.Size = New System.Drawing.Size(423, 20)
        Me.txtIdentifikation.TabIndex = 2
        '
        'cmdIgnorieren
        '
        Me.cmdIgnorieren.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdIgnorieren.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdIgnorieren.Location = New System.Drawing.Point(444, 203)
        Me.cmdIgnorieren.Name = "cmdIgnorieren"
        Me.cmdIgnorieren.Size = New System.Drawing.Size(128, 35)
        Me.cmdIgnorieren.TabIndex = 11
        Me.cmdIgnorieren.Text = "Ignorieren"
        Me.cmdIgnorieren.UseVisualStyleBackColor = True
        '
        'cmdSoftlock
        '
        Me.cmdSoftlock.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSoftlock.Location = New System.Drawing.Point(152, 203)
        Me.cmdSoftlock.Name = "cmdSoftlock"
        Me.cmdSoftlock.Size = New System.Drawing.Size(286, 35)
        Me.cmdSoftlock.TabIndex = 10
        Me.cmdSoftlock.Text = "Softlock generieren + an IXRITRA senden"
        Me.cmdSoftlock.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.Location = New System.Drawing.Point(12, 148)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(560, 16)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Ihre EMail-Adresse:"
        '
        'txtEMail
        '
        Me.txtEMail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEMail.Location = New System.Drawing.Point(15, 167)
        Me.txtEMail.Name = "txtEMail"
        Me.txtEMail.Size = New System.Drawing.Size(423, 20)
        Me.txtEMail.TabIndex = 6
        '
        'frmSoftlockVersenden
        '
        Me.AcceptButton = Me.cmdSoftlock
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdIgnorieren
        Me.ClientSize = New System.Drawing.Size(584, 250)
        Me.Controls.Add(Me.txtEMail)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmdSoftlock)
        Me.Controls.Add(Me.cmdIgnorieren)
        Me.Controls.Add(Me.txtIdentifikation)
        Me.Controls.Add(Me.lbÜberschrift)
        Me.Controls.Add(Me.lbBeschreibung)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(600, 288)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(600, 288)
        Me.Name = "frmSoftlockVersenden"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Softlock generieren & Lizenz anfordern"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbBeschreibung As System.Windows.Forms.Label
    Friend WithEvents lbÜberschrift As System.Windows.Forms.Label
    Friend WithEvents txtIdentifikation As System.Windows.Forms.TextBox
    Friend WithEvents cmdIgnorieren As System.Windows.Forms.Button
    Friend WithEvents cmdSoftlock As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtEMail As System.Windows.Forms.TextBox
End Class
