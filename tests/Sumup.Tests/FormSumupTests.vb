Imports IntraSell_DLL

''' <summary>
''' Each test calls Fresh first, which disposes any open forms, deletes settings.txt, vars.txt and
''' Sumup.log, and clears the provider registry. It then opens FormSumup through OpenForm, which
''' closes any message box that Load shows.
''' </summary>
Public Class FormSumupTests
    <Fact>
    Public Sub J1_HilfeTabShowsTheHelpText()
        Fresh()
        Using form As FormSumup = OpenForm()
            Dim tabs As TabControl = Find(Of TabControl)(form, "TabControl1")
            ' The tabs must be in this order, since later tests use index 1 for Einstellungen and
            ' index 2 for Hilfe.
            Assert.Equal({"Bezahlen mit Sumup", "Einstellungen", "Hilfe"}, tabs.TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToArray())
            Dim help As Label = Find(Of Label)(tabs.TabPages(2), "LabelHilfe")
            Assert.Contains("CLIENT ID", help.Text)
        End Using
    End Sub

    <Fact>
    Public Sub J2_LoadShowsStoredSettingsAndRegistersTheChosenProvider()
        ' These pairs are written to settings.txt before the form opens, so Load has stored values
        ' to read.
        Fresh("SUMUP.CLIENT_ID", "id1", "SUMUP.CLIENT_SECRET", "secret1", "SUMUP.TEST_MODE", "True",
              "SUMUP.SDK_INTEGRATION", "False", "SUMUP.AFFILIATE_KEY", "aff1", "SUMUP.MANDANT", "m1")
        Using form As FormSumup = OpenForm()
            Assert.Equal("id1", Find(Of TextBox)(form, "TextBoxClientId").Text)
            Assert.Equal("secret1", Find(Of TextBox)(form, "TextBoxClientSecret").Text)
            Assert.True(Find(Of CheckBox)(form, "CheckBoxTestModus").Checked)
            Assert.Equal("aff1", Find(Of TextBox)(form, "TextBoxAffiliateKey").Text)
            Assert.Equal("m1", Find(Of TextBox)(form, "TextBoxMandant").Text)
            ' Both mandant boxes show the one stored SUMUP.MANDANT.
            Assert.Equal("m1", Find(Of TextBox)(form, "TextBoxMandant1").Text)
            ' The QR link carries the stored mandant as its query value.
            Assert.EndsWith("WaitPayment.aspx?mandant=m1", Find(Of Label)(form, "Label1QRCodeLink").Text)
            Assert.NotNull(Find(Of PictureBox)(form, "PictureBoxQRCode").BackgroundImage)
            ' With SUMUP.SDK_INTEGRATION "False", the plain Sumup provider is registered; Single
            ' also fails if Load registered more than one provider.
            Assert.IsType(Of Global.Sumup.Sumup)(PaymentProviderRegistry.Providers.Single())
            ' Fresh deleted the log, so this text shows that Load started a log under the name
            ' Sumup.log.
            Assert.Contains("Log started", File.ReadAllText(Path.Combine(Folder, "Sumup.log")))
        End Using

        ' Opening the form again registers another provider, and without this Clear the Single
        ' below would find two.
        PaymentProviderRegistry.Providers.Clear()
        ' Only this key changes; the other settings stored by Fresh stay in place for the second
        ' opening.
        Call New ClassSettings().Write("SUMUP.SDK_INTEGRATION", "True")
        Using form As FormSumup = OpenForm()
            Assert.IsType(Of SumupSDKIntegration)(PaymentProviderRegistry.Providers.Single())
            Assert.NotNull(Find(Of PictureBox)(form, "PictureBoxQRCodePaymentLink").BackgroundImage)
        End Using
    End Sub

    <Fact>
    Public Sub J3_SavedSettingsAreStoredAndShownOnReopen()
        Fresh()
        Using form As FormSumup = OpenForm()
            Find(Of TabControl)(form, "TabControl1").SelectedIndex = 1
            Find(Of TextBox)(form, "TextBoxClientId").Text = "id2"
            Find(Of TextBox)(form, "TextBoxClientSecret").Text = "secret2"
            Find(Of CheckBox)(form, "CheckBoxSDKIntegration").Checked = True
            Find(Of TextBox)(form, "TextBoxAffiliateKey").Text = "aff2"
            Find(Of TextBox)(form, "TextBoxMandant1").Text = "m2"
            ' The caption of the one confirmation box that saving shows must be "Ok".
            Dim dialogs As List(Of String) = ClosingDialogs(form, Sub() Find(Of Button)(form, "ButtonSave").PerformClick())
            Assert.Equal({"Ok"}, dialogs)
        End Using
        Assert.Equal("id2", Stored("SUMUP.CLIENT_ID"))
        ' The test-mode box was never checked after Fresh, so saving stores "False".
        Assert.Equal("False", Stored("SUMUP.TEST_MODE"))
        Assert.Equal("True", Stored("SUMUP.SDK_INTEGRATION"))
        ' The value typed into TextBoxMandant1 is what saving stores, and on reopening it appears
        ' in TextBoxMandant.
        Assert.Equal("m2", Stored("SUMUP.MANDANT"))

        Using form As FormSumup = OpenForm()
            Assert.Equal("id2", Find(Of TextBox)(form, "TextBoxClientId").Text)
            Assert.Equal("secret2", Find(Of TextBox)(form, "TextBoxClientSecret").Text)
            Assert.True(Find(Of CheckBox)(form, "CheckBoxSDKIntegration").Checked)
            Assert.Equal("aff2", Find(Of TextBox)(form, "TextBoxAffiliateKey").Text)
            Assert.Equal("m2", Find(Of TextBox)(form, "TextBoxMandant").Text)
        End Using
    End Sub

    <Fact>
    Public Sub J4_TestModeAutostartAndPayTabMandantAreStoredAtOnce()
        Fresh()
        Using form As FormSumup = OpenForm()
            Find(Of CheckBox)(form, "CheckBoxTestModus").Checked = True
            ' Checking the box stores the setting at once, without ButtonSave.
            Assert.Equal("True", Stored("SUMUP.TEST_MODE"))
            Find(Of CheckBox)(form, "CheckBoxAktivieren").Checked = True
            ' Autostart goes to the host variable in vars.txt, not to settings. Because the
            ' default here is "False", reading "True" proves that the write happened.
            Assert.Equal("True", FunctionsVars.VarValue_Default("SUMUP autostart", "False"))
            Dim mandant As TextBox = Find(Of TextBox)(form, "TextBoxMandant")
            mandant.Text = "m4"
            ' The form is never focused, so Validated is raised by calling the protected
            ' Control.OnValidated through reflection.
            GetType(Control).GetMethod("OnValidated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(mandant, {EventArgs.Empty})
            Assert.Equal("m4", Stored("SUMUP.MANDANT"))
        End Using
    End Sub

    <Fact>
    Public Sub StoredTestModeThatIsNoBooleanReachesHandleAppErrorAndTheWindowStillOpens()
        ' "vielleicht" cannot be parsed as a Boolean, so reading the test mode fails during Load.
        Fresh("SUMUP.CLIENT_ID", "id1", "SUMUP.TEST_MODE", "vielleicht")
        Dim dialogs As New List(Of String)
        Using form As FormSumup = OpenForm(dialogs)
            ' Exactly one box appears, captioned "Fehler", the caption that HandleAppError gives
            ' its message box.
            Assert.Equal({"Fehler"}, dialogs)
            Assert.True(form.Visible)
            ' The client id still reaches its box even though reading the test mode failed.
            Assert.Equal("id1", Find(Of TextBox)(form, "TextBoxClientId").Text)
            ' HandleAppError writes "Error: " followed by the message to the log.
            Assert.Contains("Error: ", File.ReadAllText(Path.Combine(Folder, "Sumup.log")))
        End Using
    End Sub
End Class
