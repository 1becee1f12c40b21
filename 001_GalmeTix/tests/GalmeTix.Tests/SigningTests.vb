Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml

' Test PDF, test jSon, test XML, key info, folder mode: on the certificate in the store and the token.
Public Class SigningTests
    ''' <summary>
    ''' Each test gets a new folder holding a copy of digisign, and that folder is the current
    ''' directory.
    ''' </summary>
    Private ReadOnly dir As String = NewAppFolder()

    Private Function PdfSig(file As String) As String
        ' Output is read to the end before waiting, so a full pipe cannot block the pdfsig
        ' process.
        Dim p As Process = Process.Start(New ProcessStartInfo("pdfsig", """" & file & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim output As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return output
    End Function

    ''' <summary>
    ''' These are the key settings the test buttons read, with the provider name "Mono".
    ''' </summary>
    Private Shared Sub FillKey(main As frmMain, mode As String, hash As String)
        main.txtProviderName.Text = "Mono"
        main.txtContainerName.Text = "signer"
        main.txtKeyPin.Text = Pin
        main.cmbKeyMode.Text = mode
        main.txtKeyHash.Text = hash
    End Sub

    <Fact>
    Public Sub TestPdf_SignsWithTheStoreCertificateFoundEachWay()
        Dim cert As X509Certificate2 = StoreCertificate()
        EnableTypes(True, False, False)
        MakePdf(Path.Combine(dir, "testdoc.pdf"))
        ' X-Value 200 sets the left edge of the signature box checked after the loop.
        writeFIni("SETTINGS", "X-Value", "200")
        RunUi(Sub()
                  Dim main As frmMain = StartMain()
                  ' The certificate is found by thumbprint, by serial number, and by the issuer's
                  ' simple name (GetNameInfo with forIssuer True).
                  For Each way In {({"Thumpprint", cert.Thumbprint}), ({"Serial No", cert.SerialNumber}), ({"Issuer", cert.GetNameInfo(X509NameType.SimpleName, True)})}
                      FillKey(main, way(0), way(1))
                      ' Each way must produce exactly one message box, the success text.
                      Assert.Equal({"File Successfully signed"}, Answering(Sub() main.btnTest.PerformClick()))
                      Dim report As String = PdfSig(Path.Combine(dir, "testdocSigned.pdf"))
                      Assert.Contains("Signature is Valid", report)
                      Assert.Contains("Signing Hash Algorithm: SHA-256", report)
                      ' The subject's simple name must appear in pdfsig's report.
                      Assert.Contains(cert.GetNameInfo(X509NameType.SimpleName, False), report)
                  Next
                  StopMain(main)
              End Sub)
        ' With ".0" stripped, the box spans from 200 to 350 and from 100 to 150, so it is 150 wide
        ' and 50 high, starting at X-Value 200.
        Assert.Contains("/Rect[200 100 350 150]", File.ReadAllText(Path.Combine(dir, "testdocSigned.pdf")).Replace(".0", ""))
        ' The Y coordinate used, 100, is written back to ObvoRa.ini.
        Assert.Equal("100", ReadFIni("SETTINGS", "Y-Value", ""))
    End Sub

    <Fact>
    Public Sub TestPdf_StopsWhenNoCertificateMatches()
        EnableTypes(True, False, False)
        MakePdf(Path.Combine(dir, "testdoc.pdf"))
        RunUi(Sub()
                  Dim main As frmMain = StartMain()
                  ' A thumbprint of 40 zeros has the right length but matches no certificate.
                  FillKey(main, "Thumpprint", New String("0"c, 40))
                  Assert.Equal({"Certificate Not Found!"}, Answering(Sub() main.btnTest.PerformClick()))
                  StopMain(main)
              End Sub)
        Assert.False(File.Exists(Path.Combine(dir, "testdocSigned.pdf")))
        ' The same message is kept in isStoppedReason.
        Assert.Equal("Certificate Not Found!", isStoppedReason)
    End Sub

    <Fact>
    Public Sub GetKeyInfo_WritesTheChosenCertificate()
        RunUi(Sub()
                  Dim main As frmMain = StartMain()
                  ' Accepting the certificate dialog writes the chosen certificate's thumbprint to
                  ' keyInfo.txt.
                  Answering(Sub() main.btnGetKeyInfo.PerformClick(), Sub(dialog) CType(dialog.AcceptButton, Button).PerformClick())
                  Assert.Contains(StoreCertificate().Thumbprint, File.ReadAllText(Path.Combine(dir, "keyInfo.txt")))
                  File.Delete(Path.Combine(dir, "keyInfo.txt"))
                  ' Cancelling gives one message and writes no file.
                  Assert.Equal({"Certificate not found"}, Answering(Sub() main.btnGetKeyInfo.PerformClick(), Sub(dialog) CType(dialog.CancelButton, Button).PerformClick()))
                  StopMain(main)
              End Sub)
        Assert.False(File.Exists(Path.Combine(dir, "keyInfo.txt")))
    End Sub

    ' Starts the program with a section, stops its worker, licenses the form with a key of the right form, and clicks.
    Private Function ClickTest(button As Func(Of frmMain, Button), Optional key As String = Key) As List(Of String)
        Dim messages As List(Of String) = Nothing
        WriteSection("CO1", New Dictionary(Of String, String))
        RunUi(Sub()
                  Dim main As frmMain = StartMain()
                  ' The worker is stopped before the configuration panel opens, so only the
                  ' clicked button signs.
                  isStopped = True
                  main.ConfigureToolStripMenuItem.PerformClick()
                  ' The key is set after Load and configuration have run.
                  main.lblKey.Text = key
                  messages = Answering(Sub() button(main).PerformClick())
                  StopMain(main)
              End Sub)
        Return messages
    End Function

    <Fact>
    Public Sub TestJson_SignsTestDocThroughDigisign()
        EnableTypes(False, True, False)
        File.WriteAllText(Path.Combine(dir, "testDoc.json"), "{""doc"":1}")
        Assert.Equal({"jSon Signing Completed successfully!"}, ClickTest(Function(main) main.btnTestjSon))
        Dim signed As String = File.ReadAllText(Path.Combine(dir, "testDocSigned.json"))
        ' The original object is kept, and the signature follows as further members.
        Assert.StartsWith("{""doc"":1,", signed)
        Assert.Contains("""startSignature"":", signed)
    End Sub

    <Fact>
    Public Sub TestJson_IsRefusedInATrial()
        EnableTypes(False, True, False)
        File.WriteAllText(Path.Combine(dir, "testDoc.json"), "{""doc"":1}")
        ' With the key "Trial" there is no message box and no signed file, only code 95 in the
        ' log.
        Assert.Empty(ClickTest(Function(main) main.btnTestjSon, "Trial"))
        Assert.False(File.Exists(Path.Combine(dir, "testDocSigned.json")))
        Assert.Contains("95 :Unauthorised PK", File.ReadAllText(Path.Combine(dir, "ObvoRa.log")))
    End Sub

    <Fact>
    Public Sub TestJson_FailsWhenTheSignerEndsWithoutAnswer()
        EnableTypes(False, True, False)
        File.WriteAllText(Path.Combine(dir, "testDoc.json"), "{""doc"":1}")
        File.Delete(Path.Combine(dir, "digisign", "CAdESSigner.dll")) ' digisign.exe then stops before it prints a line
        ' When the signer ends without an answer, there is neither a message box nor a signed
        ' file.
        Assert.Empty(ClickTest(Function(main) main.btnTestjSon))
        Assert.False(File.Exists(Path.Combine(dir, "testDocSigned.json")))
    End Sub

    <Fact>
    Public Sub TestXml_SignsTestDocThroughDigisignXml()
        EnableTypes(False, False, True)
        File.WriteAllText(Path.Combine(dir, "testDoc.xml"), "<doc><id>1</id></doc>")
        Assert.Equal({"XML Signing Completed successfully!"}, ClickTest(Function(main) main.btnTestXML))
        Dim signed As New Xml.XmlDocument With {.PreserveWhitespace = True}
        signed.Load(Path.Combine(dir, "testDocSigned.xml"))
        Dim signature As New SignedXml(signed)
        ' The first XML-DSig Signature element is loaded and checked against the key it carries.
        signature.LoadXml(signed.GetElementsByTagName("Signature", SignedXml.XmlDsigNamespaceUrl)(0))
        Assert.True(signature.CheckSignature())
        ' Signing leaves the document's own content unchanged.
        Assert.Equal("1", signed.SelectSingleNode("/doc/id").InnerText)
    End Sub

    <Fact>
    Public Sub TestXml_LogsWhatTheSignerAnswersAndWhenItCannotStart()
        EnableTypes(False, False, True)
        File.WriteAllText(Path.Combine(dir, "testDoc.xml"), "<doc/>")
        ' The wrong PIN makes the signer answer "93: Not found usb token", which goes to the log.
        WriteSection("CO1", New Dictionary(Of String, String) From {{"PIN", Encrypt("0000", passphase)}})
        RunUi(Sub()
                  Dim main As frmMain = StartMain()
                  isStopped = True
                  main.ConfigureToolStripMenuItem.PerformClick()
                  main.lblKey.Text = Key
                  Assert.Empty(Answering(Sub() main.btnTestXML.PerformClick()))
                  ' With the executable removed, the second click cannot start the signer and logs
                  ' an exception instead.
                  File.Delete(Path.Combine(dir, "digisign", "digisignXML.exe"))
                  Assert.Empty(Answering(Sub() main.btnTestXML.PerformClick()))
                  StopMain(main)
              End Sub)
        Dim log As String = File.ReadAllText(Path.Combine(dir, "ObvoRa.log"))
        Assert.Contains("93: Not found usb token", log)
        Assert.Contains("Exception", log)
        Assert.False(File.Exists(Path.Combine(dir, "testDocSigned.xml")))
    End Sub

    ' Folder Mode needs a licence: the mode comes from the program's own generatemode, and the trial flag is off.
    Private Sub RunFolderMode(pin As String, expectedRecords As Integer)
        ' The trailing "/" matters because the file paths below are built by plain concatenation.
        Dim folder As String = Path.Combine(dir, "in") & "/"
        WriteSection("CO1", New Dictionary(Of String, String) From {{"Folder", folder}, {"PIN", Encrypt(pin, passphase)}})
        ' Folder Mode runs only with isTrial off.
        isTrial = False
        RunUi(Sub()
                  ' The mode is generated on the same default instance that StartMain then shows,
                  ' and lblMode must show it.
                  GalmeTix.My.MyProject.Forms.frmMain.generatemode("Folder Mode")
                  Dim main As frmMain = StartMain()
                  Assert.Equal("Folder Mode", main.lblMode.Text)
                  main.lblKey.Text = Key
                  Dim status As New Concurrent.ConcurrentQueue(Of String) ' the worker may set the label itself
                  AddHandler main.lblProcess.TextChanged, Sub() status.Enqueue(main.lblProcess.Text)
                  Directory.CreateDirectory(folder)
                  MakePdf(folder & "a.pdf")
                  File.WriteAllText(folder & "b.json", "{""b"":2}")
                  File.WriteAllText(folder & "c.xml", "<c/>")
                  ' Signing is done when the folder holds no files and ObvoRa.fbt has the expected
                  ' number of records.
                  Assert.True(Pump(Function() Directory.GetFiles(folder).Length = 0 AndAlso Count(Path.Combine(dir, "ObvoRa.fbt")) = expectedRecords, 60), main.lblProcess.Text)
                  Assert.Contains("Reading Folder of " & folder, status)
                  StopMain(main)
              End Sub)
    End Sub

    ''' <summary>
    ''' Gives -1 while the file is missing or unreadable, so Pump keeps waiting rather than failing.
    ''' </summary>
    Private Shared Function Count(records As String) As Integer
        Dim rs As New ADODB.Recordset
        Try
            rs.Open(records)
        Catch ex As Exception
            Return -1 ' not there yet, or being written
        End Try
        Dim n As Integer = 0
        Do Until rs.EOF
            n += 1
            rs.MoveNext()
        Loop
        Return n
    End Function

    Private Function Results() As Dictionary(Of String, String)
        Dim rs As New ADODB.Recordset
        rs.Open(Path.Combine(dir, "ObvoRa.fbt"))
        Dim found As New Dictionary(Of String, String)
        Do Until rs.EOF
            ' The map is keyed by the received name, and here each name has no trailing semicolon.
            found(rs.Fields("RCVFileNames").Value) = rs.Fields("ResultCode").Value
            rs.MoveNext()
        Loop
        Return found
    End Function

    <Fact>
    Public Sub FolderMode_SignsEachFileIntoTheSignedFolder()
        ' With the right PIN, each of the three files yields one record.
        RunFolderMode(Pin, 3)
        Dim signed As String = Path.Combine(dir, "in", "Signed")
        Assert.Contains("Signature is Valid", PdfSig(Path.Combine(signed, "aSigned.pdf")))
        Assert.Contains("""startSignature""", File.ReadAllText(Path.Combine(signed, "bSigned.json")))
        Assert.Contains("<Signature", File.ReadAllText(Path.Combine(signed, "cSigned.xml")))
        ' Every file's result code is "0".
        Assert.Equal(New Dictionary(Of String, String) From {{"a.pdf", "0"}, {"b.json", "0"}, {"c.xml", "0"}}, Results())
    End Sub

    <Fact>
    Public Sub FolderMode_RecordsAFailureWithAWrongPin()
        ' A wrong PIN still leaves three records, and the JSON file's record carries code "2" with
        ' no signed copy.
        RunFolderMode("0000", 3)
        Assert.False(File.Exists(Path.Combine(dir, "in", "Signed", "bSigned.json")))
        Assert.Equal("2", Results()("b.json"))
    End Sub
End Class
