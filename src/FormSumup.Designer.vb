<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormSumup
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSumup))
        Me.ButtonBezahlen = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.PictureBoxQRCodePaymentLink = New System.Windows.Forms.PictureBox()
        Me.Label1QRCodeLink = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.PictureBoxQRCode = New System.Windows.Forms.PictureBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBoxMandant = New System.Windows.Forms.TextBox()
        Me.UcMqttSubscriber1 = New IntraSell_MQTT.ucMqttSubscriber()
        Me.LabelStatus = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TextBoxMandant1 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TextBoxAffiliateKey = New System.Windows.Forms.TextBox()
        Me.ButtonIntraSell2Sumup = New System.Windows.Forms.Button()
        Me.CheckBoxSDKIntegration = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.ButtonClientEinrichten = New System.Windows.Forms.Button()
        Me.CheckBoxAktivieren = New System.Windows.Forms.CheckBox()
        Me.TextBoxClientId = New System.Windows.Forms.TextBox()
        Me.TextBoxClientSecret = New System.Windows.Forms.TextBox()
        Me.CheckBoxTestModus = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ButtonTestLink = New System.Windows.Forms.Button()
        Me.ButtonTestSDK = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LabelStatus1 = New System.Windows.Forms.Label()
        Me.ButtonTest = New System.Windows.Forms.Button()
        Me.TextBoxAmount = New System.Windows.Forms.TextBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.LabelHilfe = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.PictureBoxQRCodePaymentLink, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxQRCode, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonBezahlen
        '
        Me.ButtonBezahlen.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBezahlen.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ButtonBezahlen.Enabled = False
        Me.ButtonBezahlen.Image = My.Resources.Resources.sumup
        Me.ButtonBezahlen.Location = New System.Drawing.Point(8, 6)
        Me.ButtonBezahlen.Name = "ButtonBezahlen"
        Me.ButtonBezahlen.Size = New System.Drawing.Size(527, 93)
        Me.ButtonBezahlen.TabIndex = 1
        Me.ButtonBezahlen.Text = "Bezahlen mit Sumup"
        Me.ButtonBezahlen.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ButtonBezahlen.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(551, 603)
        Me.TabControl1.TabIndex = 2
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.PictureBoxQRCodePaymentLink)
        Me.TabPage1.Controls.Add(Me.Label1QRCodeLink)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.PictureBoxQRCode)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.TextBoxMandant)
        Me.TabPage1.Controls.Add(Me.UcMqttSubscriber1)
        Me.TabPage1.Controls.Add(Me.LabelStatus)
        Me.TabPage1.Controls.Add(Me.ButtonBezahlen)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(543, 577)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Bezahlen mit Sumup"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(235, 236)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(225, 13)
        Me.Label9.TabIndex = 20
        Me.Label9.Text = "QR Code für Handy mit Sumup Merchant App:"
        '
        'PictureBoxQRCodePaymentLink
        '
        Me.PictureBoxQRCodePaymentLink.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PictureBoxQRCodePaymentLink.Location = New System.Drawing.Point(238, 252)
        Me.PictureBoxQRCodePaymentLink.Name = "PictureBoxQRCodePaymentLink"
        Me.PictureBoxQRCodePaymentLink.Size = New System.Drawing.Size(296, 296)
        Me.PictureBoxQRCodePaymentLink.TabIndex = 19
        Me.PictureBoxQRCodePaymentLink.TabStop = False
        Me.PictureBoxQRCodePaymentLink.Visible = False
        '
        'Label1QRCodeLink
        '
        Me.Label1QRCodeLink.AutoSize = True
        Me.Label1QRCodeLink.Location = New System.Drawing.Point(11, 415)
        Me.Label1QRCodeLink.Name = "Label1QRCodeLink"
        Me.Label1QRCodeLink.Size = New System.Drawing.Size(290, 13)
        Me.Label1QRCodeLink.TabIndex = 9
        Me.Label1QRCodeLink.Text = "https://talsavik.net/sumup/WaitPayment.aspx?mandant=Test"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(11, 236)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(142, 13)
        Me.Label10.TabIndex = 8
        Me.Label10.Text = "QR Code für die Handy App:"
        '
        'PictureBoxQRCode
        '
        Me.PictureBoxQRCode.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PictureBoxQRCode.Location = New System.Drawing.Point(14, 252)
        Me.PictureBoxQRCode.Name = "PictureBoxQRCode"
        Me.PictureBoxQRCode.Size = New System.Drawing.Size(160, 160)
        Me.PictureBoxQRCode.TabIndex = 7
        Me.PictureBoxQRCode.TabStop = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(11, 168)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(105, 13)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Mandant (Weborder)"
        '
        'TextBoxMandant
        '
        Me.TextBoxMandant.Location = New System.Drawing.Point(133, 165)
        Me.TextBoxMandant.Name = "TextBoxMandant"
        Me.TextBoxMandant.Size = New System.Drawing.Size(402, 20)
        Me.TextBoxMandant.TabIndex = 5
        '
        'UcMqttSubscriber1
        '
        Me.UcMqttSubscriber1.Location = New System.Drawing.Point(11, 130)
        Me.UcMqttSubscriber1.Name = "UcMqttSubscriber1"
        Me.UcMqttSubscriber1.Size = New System.Drawing.Size(486, 29)
        Me.UcMqttSubscriber1.TabIndex = 4
        '
        'LabelStatus
        '
        Me.LabelStatus.AutoSize = True
        Me.LabelStatus.Location = New System.Drawing.Point(8, 102)
        Me.LabelStatus.Name = "LabelStatus"
        Me.LabelStatus.Size = New System.Drawing.Size(37, 13)
        Me.LabelStatus.TabIndex = 3
        Me.LabelStatus.Text = "Status"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox2)
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(543, 577)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Einstellungen"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.TextBoxMandant1)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.TextBoxAffiliateKey)
        Me.GroupBox2.Controls.Add(Me.ButtonIntraSell2Sumup)
        Me.GroupBox2.Controls.Add(Me.CheckBoxSDKIntegration)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.ButtonSave)
        Me.GroupBox2.Controls.Add(Me.ButtonClientEinrichten)
        Me.GroupBox2.Controls.Add(Me.CheckBoxAktivieren)
        Me.GroupBox2.Controls.Add(Me.TextBoxClientId)
        Me.GroupBox2.Controls.Add(Me.TextBoxClientSecret)
        Me.GroupBox2.Controls.Add(Me.CheckBoxTestModus)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.TextBox3)
        Me.GroupBox2.Location = New System.Drawing.Point(19, 21)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(490, 427)
        Me.GroupBox2.TabIndex = 15
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Einstellungen && Installation"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 220)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(49, 13)
        Me.Label8.TabIndex = 17
        Me.Label8.Text = "Mandant"
        '
        'TextBoxMandant1
        '
        Me.TextBoxMandant1.Location = New System.Drawing.Point(98, 217)
        Me.TextBoxMandant1.Name = "TextBoxMandant1"
        Me.TextBoxMandant1.Size = New System.Drawing.Size(245, 20)
        Me.TextBoxMandant1.TabIndex = 16
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(95, 266)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(260, 13)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "Pflicht wenn SDK / URL Integration für App talsavik.net"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 246)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(83, 13)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "AFFILIATE KEY"
        '
        'TextBoxAffiliateKey
        '
        Me.TextBoxAffiliateKey.Location = New System.Drawing.Point(98, 243)
        Me.TextBoxAffiliateKey.Name = "TextBoxAffiliateKey"
        Me.TextBoxAffiliateKey.Size = New System.Drawing.Size(245, 20)
        Me.TextBoxAffiliateKey.TabIndex = 13
        '
        'ButtonIntraSell2Sumup
        '
        Me.ButtonIntraSell2Sumup.Location = New System.Drawing.Point(98, 377)
        Me.ButtonIntraSell2Sumup.Name = "ButtonIntraSell2Sumup"
        Me.ButtonIntraSell2Sumup.Size = New System.Drawing.Size(245, 42)
        Me.ButtonIntraSell2Sumup.TabIndex = 12
        Me.ButtonIntraSell2Sumup.Text = "IntraSell 2 Sumup Installieren"
        Me.ButtonIntraSell2Sumup.UseVisualStyleBackColor = True
        '
        'CheckBoxSDKIntegration
        '
        Me.CheckBoxSDKIntegration.AutoSize = True
        Me.CheckBoxSDKIntegration.Location = New System.Drawing.Point(98, 299)
        Me.CheckBoxSDKIntegration.Name = "CheckBoxSDKIntegration"
        Me.CheckBoxSDKIntegration.Size = New System.Drawing.Size(342, 17)
        Me.CheckBoxSDKIntegration.TabIndex = 11
        Me.CheckBoxSDKIntegration.Text = "SDK Integration aktivieren (MQTT + IntraSell Mobile/WaitPayment)"
        Me.CheckBoxSDKIntegration.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 79)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "CLIENT ID"
        '
        'ButtonSave
        '
        Me.ButtonSave.Location = New System.Drawing.Point(98, 329)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(245, 42)
        Me.ButtonSave.TabIndex = 0
        Me.ButtonSave.Text = "Einstellungen speichern"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'ButtonClientEinrichten
        '
        Me.ButtonClientEinrichten.Location = New System.Drawing.Point(98, 19)
        Me.ButtonClientEinrichten.Name = "ButtonClientEinrichten"
        Me.ButtonClientEinrichten.Size = New System.Drawing.Size(245, 42)
        Me.ButtonClientEinrichten.TabIndex = 9
        Me.ButtonClientEinrichten.Text = "Sumup Client Einrichten"
        Me.ButtonClientEinrichten.UseVisualStyleBackColor = True
        '
        'CheckBoxAktivieren
        '
        Me.CheckBoxAktivieren.AutoSize = True
        Me.CheckBoxAktivieren.Location = New System.Drawing.Point(98, 154)
        Me.CheckBoxAktivieren.Name = "CheckBoxAktivieren"
        Me.CheckBoxAktivieren.Size = New System.Drawing.Size(189, 17)
        Me.CheckBoxAktivieren.TabIndex = 10
        Me.CheckBoxAktivieren.Text = "SUMUP Kommunikation aktivieren"
        Me.CheckBoxAktivieren.UseVisualStyleBackColor = True
        '
        'TextBoxClientId
        '
        Me.TextBoxClientId.Location = New System.Drawing.Point(98, 76)
        Me.TextBoxClientId.Name = "TextBoxClientId"
        Me.TextBoxClientId.Size = New System.Drawing.Size(245, 20)
        Me.TextBoxClientId.TabIndex = 1
        '
        'TextBoxClientSecret
        '
        Me.TextBoxClientSecret.Location = New System.Drawing.Point(98, 102)
        Me.TextBoxClientSecret.Name = "TextBoxClientSecret"
        Me.TextBoxClientSecret.Size = New System.Drawing.Size(245, 20)
        Me.TextBoxClientSecret.TabIndex = 3
        '
        'CheckBoxTestModus
        '
        Me.CheckBoxTestModus.AutoSize = True
        Me.CheckBoxTestModus.Location = New System.Drawing.Point(98, 177)
        Me.CheckBoxTestModus.Name = "CheckBoxTestModus"
        Me.CheckBoxTestModus.Size = New System.Drawing.Size(131, 17)
        Me.CheckBoxTestModus.TabIndex = 8
        Me.CheckBoxTestModus.Text = "Test Modus aktivieren"
        Me.CheckBoxTestModus.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 105)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(91, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "CLIENT SECRET"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Enabled = False
        Me.Label3.Location = New System.Drawing.Point(6, 131)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Redirect URL"
        '
        'TextBox3
        '
        Me.TextBox3.Enabled = False
        Me.TextBox3.Location = New System.Drawing.Point(98, 128)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(245, 20)
        Me.TextBox3.TabIndex = 5
        Me.TextBox3.Text = "https://www.talsavik.net/sumup"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ButtonTestLink)
        Me.GroupBox1.Controls.Add(Me.ButtonTestSDK)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.LabelStatus1)
        Me.GroupBox1.Controls.Add(Me.ButtonTest)
        Me.GroupBox1.Controls.Add(Me.TextBoxAmount)
        Me.GroupBox1.Location = New System.Drawing.Point(18, 454)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(491, 115)
        Me.GroupBox1.TabIndex = 14
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Test Zahlung"
        '
        'ButtonTestLink
        '
        Me.ButtonTestLink.Location = New System.Drawing.Point(362, 19)
        Me.ButtonTestLink.Name = "ButtonTestLink"
        Me.ButtonTestLink.Size = New System.Drawing.Size(120, 43)
        Me.ButtonTestLink.TabIndex = 15
        Me.ButtonTestLink.Text = "Test mit Web Link"
        Me.ButtonTestLink.UseVisualStyleBackColor = True
        '
        'ButtonTestSDK
        '
        Me.ButtonTestSDK.Location = New System.Drawing.Point(256, 19)
        Me.ButtonTestSDK.Name = "ButtonTestSDK"
        Me.ButtonTestSDK.Size = New System.Drawing.Size(100, 43)
        Me.ButtonTestSDK.TabIndex = 14
        Me.ButtonTestSDK.Text = "Test mit SDK"
        Me.ButtonTestSDK.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 22)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(41, 13)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Betrag:"
        '
        'LabelStatus1
        '
        Me.LabelStatus1.AutoSize = True
        Me.LabelStatus1.Location = New System.Drawing.Point(12, 67)
        Me.LabelStatus1.Name = "LabelStatus1"
        Me.LabelStatus1.Size = New System.Drawing.Size(37, 13)
        Me.LabelStatus1.TabIndex = 11
        Me.LabelStatus1.Text = "Status"
        '
        'ButtonTest
        '
        Me.ButtonTest.AllowDrop = True
        Me.ButtonTest.Location = New System.Drawing.Point(155, 19)
        Me.ButtonTest.Name = "ButtonTest"
        Me.ButtonTest.Size = New System.Drawing.Size(95, 43)
        Me.ButtonTest.TabIndex = 7
        Me.ButtonTest.Text = "Test"
        Me.ButtonTest.UseVisualStyleBackColor = True
        '
        'TextBoxAmount
        '
        Me.TextBoxAmount.Location = New System.Drawing.Point(99, 19)
        Me.TextBoxAmount.Name = "TextBoxAmount"
        Me.TextBoxAmount.Size = New System.Drawing.Size(50, 20)
        Me.TextBoxAmount.TabIndex = 12
        Me.TextBoxAmount.Text = "5,50"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.LabelHilfe)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(543, 577)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Hilfe"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'LabelHilfe
        '
        Me.LabelHilfe.AutoSize = True
        Me.LabelHilfe.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHilfe.Location = New System.Drawing.Point(3, 3)
        Me.LabelHilfe.Name = "LabelHilfe"
        Me.LabelHilfe.Size = New System.Drawing.Size(458, 169)
        Me.LabelHilfe.TabIndex = 13
        Me.LabelHilfe.Text = resources.GetString("LabelHilfe.Text")
        '
        'FormSumup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(551, 603)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "FormSumup"
        Me.Text = "Sumup Vers. 24.02.2025"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.PictureBoxQRCodePaymentLink, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxQRCode, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ButtonBezahlen As Button
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Public WithEvents Label3 As Label
    Friend WithEvents TextBox3 As TextBox
    Public WithEvents Label2 As Label
    Friend WithEvents TextBoxClientSecret As TextBox
    Public WithEvents Label1 As Label
    Friend WithEvents TextBoxClientId As TextBox
    Friend WithEvents ButtonSave As Button
    Friend WithEvents ButtonTest As Button
    Friend WithEvents CheckBoxTestModus As CheckBox
    Friend WithEvents ButtonClientEinrichten As Button
    Public WithEvents LabelStatus As Label
    Friend WithEvents CheckBoxAktivieren As CheckBox
    Public WithEvents LabelStatus1 As Label
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents LabelHilfe As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents TextBoxAmount As TextBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents CheckBoxSDKIntegration As CheckBox
    Friend WithEvents ButtonIntraSell2Sumup As Button
    Friend WithEvents UcMqttSubscriber1 As IntraSell_MQTT.ucMqttSubscriber
    Public WithEvents Label5 As Label
    Friend WithEvents TextBoxMandant As TextBox
    Friend WithEvents ButtonTestSDK As Button
    Friend WithEvents ButtonTestLink As Button
    Public WithEvents Label6 As Label
    Friend WithEvents TextBoxAffiliateKey As TextBox
    Public WithEvents Label7 As Label
    Public WithEvents Label8 As Label
    Friend WithEvents TextBoxMandant1 As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents PictureBoxQRCode As PictureBox
    Friend WithEvents Label1QRCodeLink As Label
    Friend WithEvents PictureBoxQRCodePaymentLink As PictureBox
    Friend WithEvents Label9 As Label
    Friend WithEvents UcSumupHilfe1 As ucSumupHilfe
End Class
