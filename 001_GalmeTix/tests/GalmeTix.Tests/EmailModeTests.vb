' Email mode against the POP3 and SMTP servers on 127.0.0.1, start and stop.
Public Class EmailModeTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own program folder as the
    ''' current directory.
    ''' </summary>
    Private ReadOnly dir As String = NewAppFolder()

    Public Sub New()
        ' Emptying the mail folders first lets Received and MailboxCount see only this test's
        ' mail.
        EmptyMail()
        MakePdf(Path.Combine(dir, "a.pdf"))
        File.WriteAllText(Path.Combine(dir, "b.json"), "{""b"":1}")
        File.WriteAllText(Path.Combine(dir, "c.xml"), "<c><d>1</d></c>")
    End Sub

    ' Starts the program with the allowed senders' list, licensed by a key of the right form, and runs the check.
    Private Sub RunSigner(check As Action(Of frmMain))
        writeFIni("SETTINGS", "CREATE LOG", "Y")
        RunUi(Sub()
                  ' The list is generated on the same default frmMain instance that StartMain then
                  ' shows.
                  GalmeTix.My.MyProject.Forms.frmMain.generateEmaiList()
                  Dim main As frmMain = StartMain()
                  main.lblKey.Text = Key
                  Try
                      check(main)
                  Finally
                      ' The Finally block stops the worker even when the check throws, so no
                      ' worker carries over into the next test's form.
                      StopMain(main)
                  End Try
              End Sub)
    End Sub

    Private Function Attached(name As String) As String
        Return Path.Combine(dir, name)
    End Function

    <Fact>
    Public Sub Email_SignsEachAttachmentAndMailsThemBack()
        WriteSection("CO1", New Dictionary(Of String, String))
        EnableTypes(True, True, True)
        RunSigner(Sub(main)
                      Deliver("admin@mail.example", "Order 7", Attached("a.pdf"), Attached("b.json"), Attached("c.xml"))
                      ' The wait, of up to 90 seconds, ends only when a reply has arrived and the
                      ' mailbox has been emptied. The label text becomes the failure message.
                      Assert.True(Pump(Function() Received().Length > 0 AndAlso MailboxCount() = 0, 90), main.lblProcess.Text)
                  End Sub)
        Dim reply As String = Received().Single()
        Assert.Contains("To: admin@mail.example", reply)
        ' The reply subject is "Re:" followed directly by the original subject, with no space.
        Assert.Contains("Subject: Re:Order 7", reply)
        For Each name As String In {"aSigned.pdf", "bSigned.json", "cSigned.xml"}
            Assert.Contains("filename=" & name, reply)
        Next
        Dim rs As New ADODB.Recordset
        rs.Open(Path.Combine(dir, "ObvoRa.fbt"))
        Assert.Equal("admin@mail.example", rs.Fields("eMail").Value)
        ' The received names are stored joined, each followed by a semicolon.
        Assert.Equal("a.pdf;b.json;c.xml;", rs.Fields("RCVFileNames").Value)
        Assert.Equal("0", rs.Fields("ResultCode").Value)
        ' The work folder is gone because WriteSection's defaults set Delete Files to Y.
        Assert.False(Directory.Exists(rs.Fields("FolderName").Value))
    End Sub

    <Fact>
    Public Sub Email_RefusesASenderNotInTheList()
        WriteSection("CO1", New Dictionary(Of String, String))
        EnableTypes(True, True, True)
        RunSigner(Sub(main)
                      Deliver("stranger@mail.example", "Order 8", Attached("b.json"))
                      Assert.True(Pump(Function() Received().Length > 0 AndAlso MailboxCount() = 0, 60), main.lblProcess.Text)
                  End Sub)
        Dim refusal As String = Received().Single()
        Assert.Contains("To: stranger@mail.example", refusal)
        ' The refusal is copied to the Monitors Email address from WriteSection's defaults.
        Assert.Contains("Cc: monitor@localhost", refusal)
        Assert.Contains("is rejected by the recepient", refusal)
        ' No results file is written for a refused sender.
        Assert.False(File.Exists(Path.Combine(dir, "ObvoRa.fbt")))
    End Sub

    <Fact>
    Public Sub Email_SkipsATypeThatIsNotEnabled()
        WriteSection("CO1", New Dictionary(Of String, String))
        ' Only JSON is enabled, so the PDF attachment should come back unsigned.
        EnableTypes(False, True, False)
        RunSigner(Sub(main)
                      Deliver("admin@mail.example", "Order 9", Attached("a.pdf"), Attached("b.json"))
                      Assert.True(Pump(Function() Received().Length > 0 AndAlso MailboxCount() = 0, 60), main.lblProcess.Text)
                  End Sub)
        Dim reply As String = Received().Single()
        Assert.Contains("filename=bSigned.json", reply)
        Assert.DoesNotContain("Signed.pdf", reply)
    End Sub

    ' The established connections to the POP3 server's port, 11110.
    Private Shared Function OpenPopConnections() As Integer
        ' Column 2 of each /proc/net/tcp row is the local address and port in hex, and state 01 in
        ' column 3 means established.
        Return {"/proc/net/tcp", "/proc/net/tcp6"}.SelectMany(Function(table) File.ReadAllLines(table)).Select(Function(line) line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)).Count(Function(columns) columns(2).EndsWith(":2B66") AndAlso columns(3) = "01")
    End Function

    <Fact>
    Public Sub Email_ShowsAFailedLoginAndGoesOn()
        ' The password is encrypted with passphase, as the form reads it, but does not match the
        ' server's.
        WriteSection("CO1", New Dictionary(Of String, String) From {{"Password", Encrypt("wrong", passphase)}})
        EnableTypes(True, True, True)
        RunSigner(Sub(main)
                      Dim shown As New List(Of String)
                      AddHandler main.lblProcess.TextChanged, Sub() shown.Add(main.lblProcess.Text)
                      Deliver("admin@mail.example", "Order 10", Attached("b.json"))
                      ' Two "Authentication failed." messages show that the worker tried again
                      ' after the first failure.
                      Assert.True(Pump(Function() shown.Where(Function(text) text = "Authentication failed.").Count() >= 2, 60), main.lblProcess.Text)
                      Assert.True(OpenPopConnections() <= 1) ' each failed login closes its connection
                      ' The login failure leaves the worker running and the mail unread in the
                      ' mailbox.
                      Assert.True(main.BackgroundWorker1.IsBusy)
                      Assert.Equal(1, MailboxCount())
                  End Sub)
    End Sub

    <Fact>
    Public Sub Tray_StopsAndStartsTheWorker()
        WriteSection("CO1", New Dictionary(Of String, String))
        RunSigner(Sub(main)
                      Assert.True(main.BackgroundWorker1.IsBusy)
                      ' The first click stops the worker, and the menu item then offers Start.
                      main.StartToolStripMenuItem.PerformClick()
                      Assert.True(Pump(Function() Not main.BackgroundWorker1.IsBusy))
                      Assert.Equal("Start", main.StartToolStripMenuItem.Text)
                      Assert.True(Pump(Function() main.lblProcess.Text.StartsWith("Thank you for giving me some rest")))
                      main.StartToolStripMenuItem.PerformClick()
                      ' The second click restarts the worker at once.
                      Assert.True(main.BackgroundWorker1.IsBusy)
                      Assert.Equal("Stop", main.StartToolStripMenuItem.Text)
                  End Sub)
    End Sub
End Class
