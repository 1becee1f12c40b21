' Start, configure, file types, log, escape.
Public Class StartTests
    <Fact>
    Public Sub FirstStart_OpensTheConfigurationInEmailModeAsTrial()
        Dim dir As String = NewAppFolder()
        RunUi(Sub()
                  Dim main As frmMain = StartMain()
                  Assert.Equal("Version 1.0.0.0", main.lblVersion.Text)
                  Assert.Equal("Email Mode", main.lblMode.Text)
                  Assert.Equal("Trial", main.lblKey.Text)
                  Assert.True(main.pnlConfig.Visible)
                  Assert.Equal(FormWindowState.Normal, main.WindowState)
                  Assert.True(main.GroupBox1.Enabled)
                  Assert.False(main.GroupBox3.Enabled)
                  Assert.False(main.BackgroundWorker1.IsBusy)
                  Assert.True(main.NotifyIcon1.Visible)
                  ' The menu texts are compared with the ampersand access-key markers removed, so
                  ' "&Stop" and "Stop" both match. The order of the four items is part of the
                  ' check.
                  Assert.Equal({"Configure", "Show", "Stop", "Exit"}, main.ContextMenuStrip1.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text.Replace("&", "")).ToArray())
                  ' A first start must leave both flags at "N": isPDF in the settings, and CREATE
                  ' LOG in the ini, which keeps logging off until it is set to "Y".
                  Assert.Equal("N", Settings("isPDF"))
                  Assert.Equal("N", ReadFIni("SETTINGS", "CREATE LOG", ""))
                  ' With isPDF at "N" the PDF test button stays disabled;
                  ' FileTypes_AreSavedAndEnableTheTestButtons checks the case where the flag is
                  ' "P".
                  Assert.False(main.btnTest.Enabled)
                  StopMain(main)
              End Sub)
    End Sub

    ''' <summary>
    ''' Calls the form's protected OnKeyDown through reflection, so a shortcut goes through the
    ''' form's own key handling without a real keyboard or focus. NonPublic Or Instance also finds
    ''' the OnKeyDown that Control declares, and the call dispatches to the form's override when
    ''' there is one. Ctrl+K arrives as KeyCode K with Control set.
    ''' </summary>
    Private Shared Sub Press(form As Form, keys As Keys)
        form.GetType().GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, {New KeyEventArgs(keys)})
    End Sub

    <Fact>
    Public Sub Configure_ChecksTheFieldsSendsATestMailAndStoresTheSection()
        NewAppFolder()
        EmptyMail()
        RunUi(Sub()
                  Dim main As frmMain = StartMain()
                  ' Saving with every field blank must give exactly one message, since Single
                  ' throws on zero or several. The loop then requires that one text to name all
                  ' twelve fields.
                  Dim errors As List(Of String) = Answering(Sub() main.btnSave.PerformClick())
                  For Each field As String In {"Section Name", "Provider name", "Container Name", "Key has", "Key pin", "SMTP Server", "POP Server", "Email Id", "Password", "Sending Port", "Receving Port", "Monitors emailid"}
                      Assert.Contains(field & " cannot be blank!", errors.Single())
                  Next
                  ' A failed check must not create the ini file at all.
                  Assert.False(File.Exists("GalmeTix.ini"))

                  main.cmbSecName.Text = "CO1"
                  main.txtProviderName.Text = "SoftHSM"
                  main.txtContainerName.Text = "signer"
                  main.txtKeyHash.Text = "00AA"
                  main.txtKeyPin.Text = Pin
                  main.txtSMTPServer.Text = "127.0.0.1"
                  main.txtPOPServer.Text = "127.0.0.1"
                  main.txtEmailID.Text = "signer@localhost"
                  main.txtPassword.Text = "secret"
                  main.txtSendingPort.Text = "12525"
                  main.txtReceivingPort.Text = "11110"
                  main.txtMonitorEmail.Text = "monitor@localhost"
                  ' With every field filled, saving must raise no message. Received().Single()
                  ' then requires that exactly one mail arrived, and that mail must be the test
                  ' mail.
                  Assert.Empty(Answering(Sub() main.btnSave.PerformClick()))
                  Assert.Equal("OK", main.btnSave.Text)
                  Assert.Contains("Subject: Test email from ObvoRa Signer", Received().Single())
                  Assert.Equal("SoftHSM", ReadIni("CO1", "Provider Name", ""))
                  Assert.Equal("N", ReadIni("CO1", "Delete Files", ""))
                  ' The PIN is stored encrypted: the raw ini value differs from Pin but decrypts
                  ' back to it with passphase. The password is checked the same way on the next
                  ' line.
                  Assert.NotEqual(Pin, ReadIni("CO1", "PIN", ""))
                  Assert.Equal(Pin, Decrypt(ReadIni("CO1", "PIN", ""), passphase))
                  Assert.Equal("secret", Decrypt(ReadIni("CO1", "Password", ""), passphase))

                  ' Reopening the configuration must load section CO1 back into the form, with PIN
                  ' and password decrypted into their text boxes.
                  main.ConfigureToolStripMenuItem.PerformClick()
                  Assert.Equal("CO1", main.cmbSecName.Text)
                  Assert.Equal("SoftHSM", main.txtProviderName.Text)
                  Assert.Equal(Pin, main.txtKeyPin.Text)
                  Assert.Equal("secret", main.txtPassword.Text)
                  Assert.Equal("12525", main.txtSendingPort.Text)
                  StopMain(main)
              End Sub)
    End Sub

    <Fact>
    Public Sub Configure_ReportsAMailThatCannotBeSent()
        NewAppFolder()
        ' The section is written with sending port 1, and the same port is typed below, so the
        ' test mail has nowhere to go and sending fails.
        WriteSection("CO1", New Dictionary(Of String, String) From {{"Sending Port", "1"}})
        RunUi(Sub()
                  Dim main As frmMain = StartMain()
                  isStopped = True
                  main.ConfigureToolStripMenuItem.PerformClick()
                  main.txtSendingPort.Text = "1"
                  main.txtReceivingPort.Text = "11110"
                  ' The failure must come back as a single message starting with this text. The
                  ' button keeps "&Save" instead of turning to "OK" as it does after a successful
                  ' save.
                  Assert.StartsWith("Unble to configure email", Answering(Sub() main.btnSave.PerformClick()).Single())
                  Assert.Equal("&Save", main.btnSave.Text)
                  StopMain(main)
              End Sub)
    End Sub

    <Fact>
    Public Sub FileTypes_AreSavedAndEnableTheTestButtons()
        NewAppFolder()
        RunUi(Sub()
                  Dim main As frmMain = StartMain()
                  ' Ctrl+K opens frmKeys. The second lambda gets the form that opens and drives
                  ' it, ticking PDF and JSON before saving.
                  Answering(Sub() Press(main, Keys.Control Or Keys.K),
                            Sub(form)
                                Dim dialog As frmKeys = form
                                dialog.chkPDF.Checked = True
                                dialog.chkjSon.Checked = True
                                Press(dialog, Keys.Space)
                                dialog.btnSave.PerformClick()
                                dialog.btnSave.PerformClick()
                            End Sub)
                  ' Once the dialog is gone, the main form must be enabled again.
                  Assert.True(main.Enabled)
                  StopMain(main)
              End Sub)
        ' Each file type is stored as a letter flag: a ticked box stores its own letter (P for
        ' PDF, J for JSON), and an unticked one stores N.
        Assert.Equal("P", Settings("isPDF"))
        Assert.Equal("J", Settings("isJson"))
        Assert.Equal("N", Settings("isXML"))
        ' A second start reads the stored flags back: the PDF and JSON buttons follow P and J, and
        ' the XML button stays off for N.
        RunUi(Sub()
                  Dim main As frmMain = StartMain()
                  Assert.True(main.btnTest.Enabled)
                  Assert.True(main.btnTestjSon.Enabled)
                  Assert.False(main.btnTestXML.Enabled)
                  Answering(Sub() Press(main, Keys.Control Or Keys.K),
                            Sub(form)
                                Dim dialog As frmKeys = form
                                dialog.chkjSon.Checked = False ' with the mouse: no key pressed
                                dialog.btnSave.PerformClick()
                                dialog.btnSave.PerformClick()
                            End Sub)
                  StopMain(main)
              End Sub)
        ' Unticking JSON alone must turn its flag back to N.
        Assert.Equal("N", Settings("isJson"))
    End Sub

    <Fact>
    Public Sub Log_WritesEachStepWhenCreateLogIsY()
        NewAppFolder()
        ' CREATE LOG is set to Y and a CO1 section with no keys is written before start, so the
        ' log must record the mail reading for that section.
        writeFIni("SETTINGS", "CREATE LOG", "Y")
        WriteSection("CO1", New Dictionary(Of String, String))
        RunUi(Sub()
                  Dim main As frmMain = StartMain()
                  Assert.True(isLog)
                  ' Pump gets a condition and its True result is asserted, so the test waits until
                  ' the line appears instead of reading the file once. Reading it once could
                  ' happen before the line is written.
                  Assert.True(Pump(Function() File.Exists("ObvoRa.log") AndAlso File.ReadAllText("ObvoRa.log").Contains("Read Email - Section :CO1")))
                  StopMain(main)
              End Sub)
        ' After the form is stopped, the same log must also hold the " Starting" entry.
        Assert.Contains(" Starting", File.ReadAllText("ObvoRa.log"))
    End Sub

    <Fact>
    Public Sub Escape_HidesThePanels()
        NewAppFolder()
        RunUi(Sub()
                  Dim main As frmMain = StartMain()
                  ' Show opens the read-emails panel. Escape must then hide both that panel and
                  ' the configuration panel.
                  main.ShowToolStripMenuItem.PerformClick()
                  Assert.True(main.PanelReadEmails.Visible)
                  Press(main, Keys.Escape)
                  Assert.False(main.PanelReadEmails.Visible)
                  Assert.False(main.pnlConfig.Visible)
                  StopMain(main)
              End Sub)
    End Sub
End Class
