''' <summary>Connecting and the login dialog.</summary>
Public Class ConnectTests

    <Fact>
    Public Sub MissingIniGivesFalseAfterAMessage()
        Using dialogs = ClosingDialogs()
            ' A missing INI shows one message box, never the login dialog, and returns False.
            Assert.False(New imp_exp().getCRMService(Captions, "/nowhere/soltevik.ini"))
            Assert.Equal({"message"}, dialogs.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub StoredSettingsConnectWithoutADialog()
        ' Stored Windows-login settings with a server connect directly, so no form opens.
        StoreWindowsLogin()
        Using dialogs = ClosingDialogs()
            Assert.True(New imp_exp().getCRMService(Captions, IniPath))
            Assert.Empty(dialogs.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub FailingSettingsOpenTheDialogUntilItConnects()
        ' Office 365 with an empty server cannot connect, so getCRMService must open the login
        ' dialog.
        Settings.conType = ConnectionType.Online365
        Settings.server = ""
        Dim attempts As Integer = 0
        Using dialogs As New Dialogs(
            Sub(form)
                Dim login = TryCast(form, LoginForm1)
                If login Is Nothing Then
                    form.Close()
                    Return
                End If
                attempts += 1
                login.ComboBox1.SelectedIndex = ConnectionType.OnPremisesIFD
                ' The first attempt gives a server without a scheme. Seen shows it fails with a
                ' message and reopens the dialog, and the second URL connects.
                login.txtboxServer.Text = If(attempts = 1, "crm.test/no-scheme", "https://crm.test/org")
                login.txtboxUserName.Text = "anne"
                login.txtboxPsw.Text = "pw-1"
                login.OK.PerformClick()
            End Sub)
            Assert.True(New imp_exp().getCRMService(Captions, IniPath))
            Assert.Equal({"login", "message", "login"}, dialogs.Seen)
        End Using
        ' The values from the successful dialog are saved to Settings.
        Assert.Equal("https://crm.test/org", Settings.server)
        Assert.Equal(CInt(ConnectionType.OnPremisesIFD), Settings.conType)
    End Sub

    <Fact>
    Public Sub ForcedDialogCancelledGivesFalse()
        StoreWindowsLogin()
        Using dialogs = ClosingDialogs()
            ' The forced flag opens the dialog despite good stored settings, and closing it counts
            ' as a cancel, giving False.
            Assert.False(New imp_exp().getCRMService(Helpers.forceDlgFlag & "|" & Captions, IniPath))
            Assert.Equal({"login"}, dialogs.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub LoginDialogCaptionsBoxesAndOk()
        ' The settings are cleared so the form starts on Office 365 with empty boxes.
        Settings.conType = ConnectionType.Online365
        Settings.server = ""
        Settings.username = ""
        Settings.domain = ""
        Dim forced As Boolean
        Using form As New LoginForm1(Helpers.splitLngStr(Captions, forced))
            form.Show()
            Assert.Equal("Title", form.Text)
            Assert.Equal("Url", form.labelUrl.Text)
            Assert.Equal("Cancel", form.Cancel.Text)
            ' The combo box holds the third, fifth, sixth and seventh captions, in ConnectionType
            ' order.
            Assert.Equal({"Office 365", "On premises", "Windows", "IFD"}, form.ComboBox1.Items.Cast(Of String)())
            Assert.Equal("*"c, form.txtboxPsw.PasswordChar)

            ' Office 365 uses user and password but not domain. OK stays disabled until server,
            ' user and password are all filled.
            Assert.True(form.txtboxPsw.Enabled)
            Assert.False(form.txtboxDom.Enabled)
            form.txtboxServer.Text = "https://crm.test/org"
            form.txtboxUserName.Text = "anne"
            form.txtboxPsw.Text = ""
            Assert.False(form.OK.Enabled)
            form.txtboxPsw.Text = "S3cret-pw"
            Assert.True(form.OK.Enabled)

            ' Windows login disables user and password, so the server alone enables OK.
            form.ComboBox1.SelectedIndex = ConnectionType.OnPremisesWin
            Assert.False(form.txtboxUserName.Enabled)
            Assert.False(form.txtboxPsw.Enabled)
            Assert.True(form.OK.Enabled)

            ' On premises enables the domain box and needs it filled before OK is enabled.
            form.ComboBox1.SelectedIndex = ConnectionType.OnPremises
            Assert.True(form.txtboxDom.Enabled)
            Assert.False(form.textboxDeviceID.Enabled)
            Assert.False(form.OK.Enabled)
            form.txtboxDom.Text = "CORP"
            Assert.True(form.OK.Enabled)
            form.OK.PerformClick()
            Assert.False(form.userCancel)
        End Using

        ' Reload proves the values were written to the saved settings, not just held in memory.
        Settings.Reload()
        Assert.Equal(CInt(ConnectionType.OnPremises), Settings.conType)
        Assert.Equal("CORP", Settings.domain)
        Assert.Equal("anne", Settings.username)
        ' The password stays only in the shared LoginForm1.password. user.config contains the
        ' domain but not the password.
        Assert.Equal("S3cret-pw", LoginForm1.password)
        Dim saved = Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "user.config", SearchOption.AllDirectories).Select(AddressOf File.ReadAllText)
        Assert.Contains(saved, Function(text) text.Contains("CORP"))
        Assert.DoesNotContain(saved, Function(text) text.Contains("S3cret-pw"))
    End Sub

End Class
