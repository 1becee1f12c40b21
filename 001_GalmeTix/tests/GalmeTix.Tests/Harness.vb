Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs the program's forms as a user meets them: from a folder of their own, on a UI thread of their own, with the
' services that scripts/test.sh starts (token, certificate store, mail servers) and the update server stand-in.
Module Harness
    Public ReadOnly Root As String = FindRoot()
    Public ReadOnly Services As String = Path.Combine(Root, "build", "test-services")
    Public ReadOnly ProgramFolder As String = Path.Combine(Root, "001_GalmeTix", "src", "bin", "Debug", "net48")
    Public Const Pin As String = "1234"
    Public Const Key As String = "1234567890123456789"

    Private Function FindRoot() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(dir, "scripts", "make-token.sh"))
            dir = Path.GetDirectoryName(dir)
        Loop
        Return dir
    End Function

    ' A new program folder, with the signers in digisign\, made the current directory.
    Public Function NewAppFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "galmetix-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Process.Start("cp", "-r """ & Path.Combine(ProgramFolder, "digisign") & """ """ & dir & "/digisign""").WaitForExit()
        Environment.CurrentDirectory = dir
        ' as the README's start command: the signers, started by a path with backslashes, find their libraries
        Environment.SetEnvironmentVariable("MONO_PATH", Path.Combine(dir, "digisign"))
        isStopped = False
        isStoppedReason = ""
        isTrial = True
        isLog = False
        FileURL = ""
        Return dir
    End Function

    Private ReadOnly Jobs As New Concurrent.BlockingCollection(Of Action)
    Private UiThread As Thread

    ' Runs the action on the one UI thread of the tests, with new default instances of the forms.
    Public Sub RunUi(action As Action)
        If UiThread Is Nothing Then
            UiThread = New Thread(Sub()
                                      For Each job As Action In Jobs.GetConsumingEnumerable()
                                          job()
                                      Next
                                  End Sub) With {.IsBackground = True}
            UiThread.SetApartmentState(ApartmentState.STA)
            UiThread.Start()
        End If
        Dim failure As Exception = Nothing
        Dim done As New ManualResetEvent(False)
        Jobs.Add(Sub()
                     Try
                         Dim forms As Object = GalmeTix.My.MyProject.Forms
                         For Each field As FieldInfo In forms.GetType().GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).Where(Function(f) f.Name.StartsWith("m_"))
                             field.SetValue(forms, Nothing)
                         Next
                         action()
                     Catch ex As Exception
                         failure = ex
                     Finally
                         done.Set()
                     End Try
                 End Sub)
        done.WaitOne()
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ' Pumps the UI thread until the condition holds or the time is out.
    Public Function Pump(condition As Func(Of Boolean), Optional seconds As Integer = 30) As Boolean
        Dim until As DateTime = Now.AddSeconds(seconds)
        Do Until condition()
            If Now > until Then Return False
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return True
    End Function

    ' Runs the action, answering each message box that it opens with its default button; gives their texts.
    Public Function Answering(action As Action, Optional answer As Action(Of Form) = Nothing) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.Modal AndAlso f.GetType().Name = "MessageBoxForm" Then
                                           texts.Add(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                                           f.Close()
                                       ElseIf f.Modal AndAlso answer IsNot Nothing Then
                                           answer(f)
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
            Pump(Function() False, 1)
        Finally
            timer.Stop()
        End Try
        Return texts
    End Function

    ' Starts the main form as the program does, and waits until its Load has run.
    Public Function StartMain() As frmMain
        Dim main As frmMain = GalmeTix.My.MyProject.Forms.frmMain
        main.Show()
        Pump(Function() main.cmbKeyMode.Text <> "")
        Return main
    End Function

    ' Stops the worker and hides the tray icon; the form is not disposed, since that ends the program.
    Public Sub StopMain(main As frmMain)
        isStopped = True
        Pump(Function() Not main.BackgroundWorker1.IsBusy, 60)
        main.NotifyIcon1.Dispose()
        main.Hide()
    End Sub

    Public Function Settings(key As String) As String
        Return Decrypt(ReadFIni("SETTINGS", key, ""), UniqueNo)
    End Function
End Module

' The program's settings and data for a test: sections, file types, the store's certificate, test files.
Module Setup
    Public ReadOnly Mail As String = Path.Combine(Services, "mail")
    Public ReadOnly Mailbox As String = Path.Combine(Mail, "mail", "signer@localhost", "Maildir")

    Public Function StoreCertificate() As Security.Cryptography.X509Certificates.X509Certificate2
        Dim store As New Security.Cryptography.X509Certificates.X509Store(Security.Cryptography.X509Certificates.StoreLocation.CurrentUser)
        store.Open(Security.Cryptography.X509Certificates.OpenFlags.ReadOnly)
        Return store.Certificates(0)
    End Function

    Public Sub WriteSection(section As String, values As Dictionary(Of String, String))
        Dim defaults As New Dictionary(Of String, String) From {
            {"Provider Name", "SoftHSM"}, {"Container Name", "signer"}, {"Signing Mode", "Thumpprint"},
            {"Key Hash", StoreCertificate().Thumbprint}, {"PIN", Encrypt(Pin, passphase)},
            {"SMTP Server", "127.0.0.1"}, {"POP Server", "127.0.0.1"}, {"eMail", "signer@localhost"},
            {"Password", Encrypt("secret", passphase)}, {"Sending Port", "12525"}, {"Receiving Port", "11110"},
            {"Authentication", "0"}, {"POP SSL", "0"}, {"SMTP SSL", "0"}, {"Monitors Email", "monitor@localhost"}, {"Delete Files", "Y"}}
        For Each pair In values
            defaults(pair.Key) = pair.Value
        Next
        For Each pair In defaults
            writeIni(section, pair.Key, pair.Value)
        Next
    End Sub

    Public Sub EnableTypes(pdf As Boolean, json As Boolean, xml As Boolean)
        writeFIni("SETTINGS", "isPDF", Encrypt(If(pdf, "P", "N"), UniqueNo))
        writeFIni("SETTINGS", "isJson", Encrypt(If(json, "J", "N"), UniqueNo))
        writeFIni("SETTINGS", "isXML", Encrypt(If(xml, "X", "N"), UniqueNo))
    End Sub

    ' A one-page PDF with its cross-reference table.
    Public Sub MakePdf(fileName As String)
        Dim objects() As String = {
            "<< /Type /Catalog /Pages 2 0 R >>",
            "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
            "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Contents 4 0 R /Resources << >> >>",
            "<< /Length 0 >>" & vbLf & "stream" & vbLf & vbLf & "endstream"}
        Dim pdf As New Text.StringBuilder("%PDF-1.4" & vbLf)
        Dim offsets As New List(Of Integer)
        For i As Integer = 0 To objects.Length - 1
            offsets.Add(pdf.Length)
            pdf.Append(i + 1 & " 0 obj" & vbLf & objects(i) & vbLf & "endobj" & vbLf)
        Next
        Dim xref As Integer = pdf.Length
        pdf.Append("xref" & vbLf & "0 5" & vbLf & "0000000000 65535 f " & vbLf)
        For Each offset As Integer In offsets
            pdf.Append(offset.ToString("0000000000") & " 00000 n " & vbLf)
        Next
        pdf.Append("trailer" & vbLf & "<< /Size 5 /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
        File.WriteAllText(fileName, pdf.ToString())
    End Sub

    ' Delivers a mail with these attachments into the POP3 mailbox.
    Public Sub Deliver(from As String, subject As String, ParamArray attachments() As String)
        Dim pickup As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(pickup)
        Using message As New Net.Mail.MailMessage(from, "signer@localhost", subject, "Please sign")
            For Each attachment As String In attachments
                message.Attachments.Add(New Net.Mail.Attachment(attachment))
            Next
            Dim client As New Net.Mail.SmtpClient With {.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory, .PickupDirectoryLocation = pickup}
            client.Send(message)
        End Using
        For Each eml As String In Directory.GetFiles(pickup)
            File.Move(eml, Path.Combine(Mailbox, "new", Path.GetFileName(eml)))
        Next
    End Sub

    ' The mails that the SMTP receiver got since the test began.
    Public Function Received() As String()
        Return Directory.GetFiles(Path.Combine(Mail, "smtp", "new")).Select(Function(f) File.ReadAllText(f)).ToArray()
    End Function

    Public Sub EmptyMail()
        For Each folder As String In {Path.Combine(Mail, "smtp", "new"), Path.Combine(Mailbox, "new"), Path.Combine(Mailbox, "cur")}
            For Each f As String In Directory.GetFiles(folder)
                File.Delete(f)
            Next
        Next
    End Sub

    Public Function MailboxCount() As Integer
        Return Directory.GetFiles(Path.Combine(Mailbox, "new")).Length + Directory.GetFiles(Path.Combine(Mailbox, "cur")).Length
    End Function
End Module
