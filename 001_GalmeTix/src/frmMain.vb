Imports System.Text
Imports ADODB
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.ComponentModel
Imports System.Security.Cryptography.X509Certificates
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Imports System.Net
Imports OpenPop.Pop3
Imports System.Net.Mail
Imports System.Xml
Imports System.Security.Cryptography.Pkcs
Imports System.Security

''' <summary>
''' Runs a tray signing service. A background loop reads every section of GalmeTix.ini on each pass
''' and, in the configured mode, either pulls POP3 mail attachments or scans a folder. It signs PDFs
''' itself with a certificate from the current user's store and passes JSON and the other listed
''' formats to external digisign tools. Results are mailed back to the sender or written to a Signed
''' subfolder, and each message or file gets a record in the persisted store ObvoRa.fbt, which the
''' grid and CSV export read. Shared fields such as isStopped, isStoppedReason, mError and the
''' format flags tie the UI thread, the worker and the signing functions together, and the worker
''' updates the UI only through the Invoke-based helpers. A second worker downloads a new executable
''' when the server reports a different version, and DownloadComplete swaps it in and restarts.
''' </summary>
Public Class frmMain
    ''' <summary>
    ''' Collects error text for the message or file being processed. readEmail clears it for each
    ''' message, and signFile, SignWithThisCert, sendEmail and sendEmailtoMonitor append ';' plus
    ''' the exception text, so a record's Error field can hold several failures.
    ''' </summary>
    Public mError As String = ""
    ''' <summary>
    ''' Pipe-separated extensions the tool handles, and their positions matter. readEmail treats
    ''' index 0 as PDF, index 1 as JSON and any index above 1 as the group handed to SignXML, while
    ''' getSignedFileList turns each entry into a file search pattern.
    ''' </summary>
    Public fileExt As String = ".pdf|.json|.sb|.be|.beamd|.cgm|.igm|.gr|.rpl|.xml"
    ''' <summary>
    ''' Executable name used both as the download source file and in the rename swap in
    ''' DownloadComplete, so it has to match the running program's file name.
    ''' </summary>
    Public FName = "ObvoRa-Signer.exe"
    Public mURL = "http://" & FileURL & "/focus/ERP/ObvoRa/"
    Public mFileName As String = mURL & FName
    ''' <summary>
    ''' Download target path, set by chkUpdate just before BackgroundWorker2 starts.
    ''' </summary>
    Dim whereToSave As String
    ''' <summary>
    ''' Temporary name the new executable is written under until DownloadComplete renames it to
    ''' FName.
    ''' </summary>
    Dim CurFileName As String = "x7539358dsdfd8asg.ajy"
    ''' <summary>
    ''' Sender allow-list, opened from ObvoRaEmails.xml at load when that file exists; readEmail
    ''' filters it by sender address and active flag.
    ''' </summary>
    Public rsEmails As New ADODB.Recordset
    ''' <summary>
    ''' Start time that the worker compares against to put off the trial check until the program has
    ''' run for at least an hour.
    ''' </summary>
    Public ExeStartTime As DateTime = Now
    ''' <summary>
    ''' Format switches, each 'Y' or 'N' after load; together with the file extension they decide
    ''' which attachment types readEmail saves and signs, and which test buttons are enabled.
    ''' </summary>
    Public isPDF As String = ""
    Public isjSon As String = ""
    Public isXML As String = ""

    ''' <summary>
    ''' Order matters here: the format flags and log flag are settled first, then the update check
    ''' and the DLL update dialog run, and only then does the worker start, so the worker sees final
    ''' flag values. Missing format flags are created as 'N' encrypted with UniqueNo.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Shows all four version parts; chkUpdate builds the same 'major.minor.build.revision'
        ' text to compare with the server's reply.
        lblVersion.Text = "Version " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build & "." & My.Application.Info.Version.Revision

        If isTrial Then

            lblMode.Text = "Email Mode"
            lblKey.Text = "Trial"
        Else
            ' Outside trial the mode and company code are decrypted with UniqueNo. lblMode.Text
            ' later selects the worker's processing path, so it must equal one of the three mode
            ' strings exactly.
            lblMode.Text = Decrypt(ReadFIni("SETTINGS", "Mode", ""), UniqueNo)
            lblKey.Text = Decrypt(ReadFIni("SETTINGS", "Co_Code", ""), UniqueNo)
        End If

        If ReadFIni("SETTINGS", "isPDF", "") = "" Then
            writeFIni("SETTINGS", "isPDF", Encrypt("N", UniqueNo))
            isPDF = "N"
        Else
            isPDF = Decrypt(ReadFIni("SETTINGS", "isPDF", ""), UniqueNo)
            ' A stored 'P' counts the same as 'Y'; any other value, including 'N', leaves PDF
            ' signing off. The JSON and XML flags below follow the same rule with 'J' and 'X'.
            If isPDF = "P" Then
                isPDF = "Y"
            End If
        End If
        If isPDF = "Y" Then
            btnTest.Enabled = True
        Else
            btnTest.Enabled = False
        End If


        If ReadFIni("SETTINGS", "isJson", "") = "" Then
            writeFIni("SETTINGS", "isJson", Encrypt("N", UniqueNo))
            isjSon = "N"
        Else
            isjSon = Decrypt(ReadFIni("SETTINGS", "isJson", ""), UniqueNo)
            If isjSon = "J" Then
                isjSon = "Y"
            End If
        End If

        If isjSon = "Y" Then
            btnTestjSon.Enabled = True
        Else
            btnTestjSon.Enabled = False
        End If


        If ReadFIni("SETTINGS", "isXML", "") = "" Then
            writeFIni("SETTINGS", "isXML", Encrypt("N", UniqueNo))
            isXML = "N"
        Else
            isXML = Decrypt(ReadFIni("SETTINGS", "isXML", ""), UniqueNo)
            If isXML = "X" Then
                isXML = "Y"
            End If
        End If
        If isXML = "Y" Then
            btnTestXML.Enabled = True
        Else
            btnTestXML.Enabled = False
        End If

        ' Unlike the format flags, CREATE LOG is stored as plain text, and only an exact 'Y' turns
        ' logging on.
        Dim ret As String = ReadFIni("SETTINGS", "CREATE LOG", "")
        If ret = "" Then
            writeFIni("SETTINGS", "CREATE LOG", "N")
            ret = "N"
        End If
        isLog = (ret = "Y")

        ' Checks for a newer version before the worker starts; if one is found, the download runs
        ' on BackgroundWorker2 and may restart the program.
        chkUpdate()
        frmUpdateDll.ShowDialog()

        ' Defaults the signing mode to the first list entry; cmbSecName_SelectedIndexChanged
        ' overwrites it when a saved section is loaded.
        cmbKeyMode.Text = cmbKeyMode.Items(0).ToString


        ' When GalmeTix.ini exists the app goes straight to work; otherwise the configuration
        ' panel is shown so a first section can be saved.
        If File.Exists(Environment.CurrentDirectory & "\GalmeTix.ini") Then

            If File.Exists(Environment.CurrentDirectory & "\ObvoRaEmails.xml") Then
                rsEmails.Open(Environment.CurrentDirectory & "\ObvoRaEmails.xml")
            End If
            WriteLog("Starting", "")
            WorkerStart()
            loadGrid()
        Else
            pnlConfig.Visible = True
            btnExport.Visible = False
            btnSave.Visible = True
            Label11.Visible = True
            Dim mMode As String

            If isTrial Then
                mMode = "Email Mode"
            Else
                mMode = Decrypt(ReadFIni("SETTINGS", "Mode", ""), UniqueNo)
            End If
            ' Each mode enables only its own settings group and blanks the other transports'
            ' fields, so a save writes empty values for them. An unrecognised mode ends the
            ' program at once.
            If mMode = "Email Mode" Then
                GroupBox1.Enabled = True
                GroupBox2.Enabled = False
                txtFTPHost.Text = ""
                txtFtpUserID.Text = ""
                txtFTPPort.Text = ""
                txtFTPPort.Text = ""
                txtSendingPort.Text = ""
                txtReceivingPort.Text = ""
                isAuthentication.Checked = False
                isPopSSL.Checked = False
                isSMTPSSL.Checked = False
                GroupBox3.Enabled = False
                txtFolder.Text = ""
            ElseIf mMode = "FTP Mode" Then
                GroupBox1.Enabled = False
                txtSMTPServer.Text = ""
                txtPOPServer.Text = ""
                txtEmailID.Text = ""
                txtPassword.Text = ""
                txtEmailID.Text = ""
                GroupBox2.Enabled = True
                GroupBox3.Enabled = False
            ElseIf mMode = "Folder Mode" Then
                GroupBox1.Enabled = False
                txtFTPHost.Text = ""
                txtFtpUserID.Text = ""
                txtFTPPort.Text = ""
                txtFTPPort.Text = ""
                txtSendingPort.Text = ""
                txtReceivingPort.Text = ""
                isAuthentication.Checked = False
                isPopSSL.Checked = False
                isSMTPSSL.Checked = False
                GroupBox3.Enabled = False
                GroupBox2.Enabled = False
                txtSMTPServer.Text = ""
                txtPOPServer.Text = ""
                txtEmailID.Text = ""
                txtPassword.Text = ""
                txtEmailID.Text = ""
                GroupBox3.Enabled = True
            Else
                End
            End If
            Me.WindowState = FormWindowState.Normal

            If File.Exists(Environment.CurrentDirectory & "\GalmeTix.ini") Then
                Dim SectionName() As String = getSectionName(Environment.CurrentDirectory & "\GalmeTix.ini")

                cmbSecName.Items.Clear()

                If SectionName.Count > 0 Then
                    For i As Integer = 0 To SectionName.Count - 1
                        cmbSecName.Items.Add(SectionName(i))
                    Next

                    If cmbSecName.Items.Count > 0 Then
                        cmbSecName.Text = cmbSecName.Items(0).ToString
                    End If

                End If
            End If

        End If


    End Sub

    ''' <summary>
    ''' Two-state button. With the caption '&amp;Save' it validates and writes the section, then
    ''' changes to 'OK'; the next click only minimises. Validation runs first, then isEmailOK sends
    ''' a real test mail, and nothing is written unless both return empty text.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        If btnSave.Text = "&Save" Then

            Dim chk As String = isOK()
            If chk <> "" Then
                MsgBox("Please correct the following errors and save again" & vbCrLf & vbCrLf & chk)
            Else

                chk = isEmailOK()
                If chk = "" Then
                    ' Values go to the section named in cmbSecName, which is created if new. PIN
                    ' and passwords are encrypted with passphase, and
                    ' cmbSecName_SelectedIndexChanged and readEmail decrypt them with the same
                    ' key.
                    writeIni(cmbSecName.Text, "Provider Name", txtProviderName.Text)
                    writeIni(cmbSecName.Text, "Container Name", txtContainerName.Text)
                    writeIni(cmbSecName.Text, "Signing Mode", cmbKeyMode.Text)
                    writeIni(cmbSecName.Text, "Key Hash", txtKeyHash.Text)
                    writeIni(cmbSecName.Text, "PIN", Encrypt(txtKeyPin.Text, passphase))

                    ' Empty fields are still written as empty values, so saving in one mode clears
                    ' settings left over from another transport.
                    If txtSMTPServer.Text <> "" Then
                        writeIni(cmbSecName.Text, "SMTP Server", txtSMTPServer.Text)
                    Else
                        writeIni(cmbSecName.Text, "SMTP Server", "")
                    End If
                    If txtPOPServer.Text <> "" Then
                        writeIni(cmbSecName.Text, "POP Server", txtPOPServer.Text)
                    Else
                        writeIni(cmbSecName.Text, "POP Server", "")
                    End If
                    If txtEmailID.Text <> "" Then
                        writeIni(cmbSecName.Text, "eMail", txtEmailID.Text)
                    Else
                        writeIni(cmbSecName.Text, "eMail", "")
                    End If
                    If txtPassword.Text <> "" Then
                        writeIni(cmbSecName.Text, "Password", Encrypt(txtPassword.Text, passphase))
                    Else
                        writeIni(cmbSecName.Text, "Password", "")
                    End If

                    If txtSendingPort.Text <> "" Then
                        writeIni(cmbSecName.Text, "Sending Port", txtSendingPort.Text)
                    Else
                        writeIni(cmbSecName.Text, "Sending Port", "")
                    End If
                    If txtReceivingPort.Text <> "" Then
                        writeIni(cmbSecName.Text, "Receiving Port", txtReceivingPort.Text)
                    Else
                        writeIni(cmbSecName.Text, "Receiving Port", "")
                    End If
                    ' Check boxes are stored as '1' or '0'; readEmail converts these with CDbl, so
                    ' these exact digits are what it expects to find.
                    If isAuthentication.Checked Then
                        writeIni(cmbSecName.Text, "Authentication", "1")
                    Else
                        writeIni(cmbSecName.Text, "Authentication", "0")
                    End If
                    If isPopSSL.Checked Then
                        writeIni(cmbSecName.Text, "POP SSL", "1")
                    Else
                        writeIni(cmbSecName.Text, "POP SSL", "0")
                    End If
                    If isSMTPSSL.Checked Then
                        writeIni(cmbSecName.Text, "SMTP SSL", "1")
                    Else
                        writeIni(cmbSecName.Text, "SMTP SSL", "0")
                    End If


                    If txtFTPHost.Text <> "" Then
                        writeIni(cmbSecName.Text, "FTP Host", txtFTPHost.Text)
                    Else
                        writeIni(cmbSecName.Text, "FTP Host", "")
                    End If
                    If txtFtpUserID.Text <> "" Then
                        writeIni(cmbSecName.Text, "FTP User", txtFtpUserID.Text)
                    Else
                        writeIni(cmbSecName.Text, "FTP User", "")
                    End If
                    If txtFTPPassword.Text <> "" Then
                        writeIni(cmbSecName.Text, "FTP Password", Encrypt(txtFTPPassword.Text, passphase))
                    Else
                        writeIni(cmbSecName.Text, "FTP Password", "")
                    End If
                    If txtFTPPort.Text <> "" Then
                        writeIni(cmbSecName.Text, "FTP Port", txtFTPPort.Text)
                    Else
                        writeIni(cmbSecName.Text, "FTP Port", "")
                    End If

                    If txtFolder.Text <> "" Then
                        writeIni(cmbSecName.Text, "Folder", txtFolder.Text)
                    Else
                        writeIni(cmbSecName.Text, "Folder", "")
                    End If

                    ' Delete Files is seeded with 'N' only when absent, so a value already edited
                    ' in the file survives later saves.
                    If ReadIni(cmbSecName.Text, "Delete Files", "") = "" Then
                        writeIni(cmbSecName.Text, "Delete Files", "N")
                    End If

                    writeIni(cmbSecName.Text, "Monitors Email", txtMonitorEmail.Text)

                    ' Switching the caption makes the next click minimise instead of saving again.
                    btnSave.Text = "OK"
                Else
                    MsgBox("Unble to configure email" & vbCrLf & vbCrLf & chk)
                End If
            End If

        Else
            Me.WindowState = FormWindowState.Minimized
        End If
    End Sub


    ''' <summary>
    ''' Returns all validation problems, one per line, or an empty string when the form is valid.
    ''' Key fields are always required, and transport fields are checked only for the active mode,
    ''' which trial forces to Email Mode. Example: a folder setting naming a missing directory
    ''' yields one line quoting that path.
    ''' </summary>
    Function isOK() As String
        Dim ret As String = ""

        If cmbSecName.Text = "" Then
            ret = ret & "Section Name cannot be blank!" & vbCrLf
        End If
        If txtProviderName.Text = "" Then
            ret = ret & "Provider name cannot be blank!" & vbCrLf
        End If
        If txtContainerName.Text = "" Then
            ret = ret & "Container Name cannot be blank!" & vbCrLf
        End If
        If txtKeyHash.Text = "" Then
            ret = ret & "Key has cannot be blank!" & vbCrLf
        End If

        If txtKeyPin.Text = "" Then
            ret = ret & "Key pin cannot be blank!" & vbCrLf
        End If

        Dim mMode As String = ""

        If isTrial Then
            mMode = "Email Mode"

        Else
            mMode = Decrypt(ReadFIni("SETTINGS", "Mode", ""), UniqueNo)
        End If
        If mMode = "Email Mode" Then
            If txtSMTPServer.Text = "" Then
                ret = ret & "SMTP Server cannot be blank!" & vbCrLf
            End If
            If txtPOPServer.Text = "" Then
                ret = ret & "POP Server cannot be blank!" & vbCrLf
            End If
            If txtEmailID.Text = "" Then
                ret = ret & "Email Id cannot be blank!" & vbCrLf
            End If
            If txtPassword.Text = "" Then
                ret = ret & "Password cannot be blank!" & vbCrLf
            End If
            If txtSendingPort.Text = "" Then
                ret = ret & "Sending Port cannot be blank!" & vbCrLf
            End If
            If txtReceivingPort.Text = "" Then
                ret = ret & "Receving Port cannot be blank!" & vbCrLf
            End If

        ElseIf mMode = "FTP Mode" Then
            If txtFTPHost.Text = "" Then
                ret = ret & "FTP Host cannot be blank!" & vbCrLf
            End If
            If txtFTPPassword.Text = "" Then
                ret = ret & "FTP Password cannot be blank!" & vbCrLf
            End If
            If txtFtpUserID.Text = "" Then
                ret = ret & "FTP User ID cannot be blank!" & vbCrLf
            End If
            If txtFTPPort.Text = "" Then
                ret = ret & "FTP Port cannot be blank!" & vbCrLf
            End If
        ElseIf mMode = "Folder Mode" Then
            If txtFolder.Text = "" Then
                ret = ret & "Folder cannot be blank!" & vbCrLf
            Else
                ' In Folder Mode the entered folder must already exist to pass validation.
                If Not Directory.Exists(txtFolder.Text) Then
                    ret = ret & "Folder " & txtFolder.Text & "Does not exists!" & vbCrLf
                End If
            End If

        End If

        If txtMonitorEmail.Text = "" Then
            ret = ret & "Monitors emailid cannot be blank!" & vbCrLf
        End If

        Return ret

    End Function

    ''' <summary>
    ''' Proves the mail settings by sending a test message from the entered address to itself.
    ''' Returns '' on success or when no address is entered, otherwise the exception message, which
    ''' btnSave_Click shows. A non-numeric sending port fails at the Port assignment and is reported
    ''' the same way.
    ''' </summary>
    Function isEmailOK()
        Try

            If txtEmailID.Text <> "" Then
                Dim m As MailMessage = New MailMessage()
                Dim mBody As String = "<font face=arial size=-1 color=Green>" & "Dear User," & "<p>" & "Your email id " & txtEmailID.Text & " is configured." & "<p>Regards,<br>Administrator" & "</font>"
                m.IsBodyHtml = True
                m.Subject = "Test email from ObvoRa Signer"
                m.From = New MailAddress(txtEmailID.Text, "")
                m.To.Add(New MailAddress(txtEmailID.Text))
                m.Body = mBody
                Dim smtp As SmtpClient = New SmtpClient()
                smtp.Host = Trim(txtSMTPServer.Text)
                smtp.Port = txtSendingPort.Text
                If isSMTPSSL.Checked Then
                    smtp.EnableSsl = True
                Else
                    smtp.EnableSsl = False
                End If
                Dim NetworkCred As System.Net.NetworkCredential = New System.Net.NetworkCredential(Trim(txtEmailID.Text), Trim(txtPassword.Text))
                ' Turning off default Windows credentials makes the SMTP login use the entered
                ' address and password.
                smtp.UseDefaultCredentials = False
                smtp.DeliveryMethod = SmtpDeliveryMethod.Network
                smtp.Credentials = NetworkCred
                smtp.Send(m)
                m.Dispose()
                Return ""
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' A section counts as configured only when it has a Provider Name; otherwise every field is
    ''' cleared. Text fields are trimmed except the FTP and folder values, and the PIN and passwords
    ''' are decrypted with passphase only when non-empty.
    ''' </summary>
    Private Sub cmbSecName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSecName.SelectedIndexChanged
        If Trim(ReadIni(cmbSecName.Text, "Provider Name", "")) <> "" Then

            txtProviderName.Text = Trim(ReadIni(cmbSecName.Text, "Provider Name", ""))
            txtContainerName.Text = Trim(ReadIni(cmbSecName.Text, "Container Name", ""))
            ' A missing Signing Mode falls back to 'Thumpprint', the spelling signFile compares
            ' against.
            Dim mode As String = Trim(ReadIni(cmbSecName.Text, "Signing Mode", "Thumpprint"))
            cmbKeyMode.Text = mode
            txtKeyHash.Text = Trim(ReadIni(cmbSecName.Text, "Key Hash", ""))
            If Trim(ReadIni(cmbSecName.Text, "PIN", "")) <> "" Then
                txtKeyPin.Text = Decrypt(Trim(ReadIni(cmbSecName.Text, "PIN", "")), passphase)
            End If

            txtSMTPServer.Text = Trim(ReadIni(cmbSecName.Text, "SMTP Server", ""))
            txtPOPServer.Text = Trim(ReadIni(cmbSecName.Text, "POP Server", ""))
            txtEmailID.Text = Trim(ReadIni(cmbSecName.Text, "eMail", ""))
            Dim pwd As String = Trim(ReadIni(cmbSecName.Text, "Password", ""))
            If pwd <> "" Then
                txtPassword.Text = Decrypt(pwd, passphase)
            Else
                txtPassword.Text = ""
            End If

            txtSendingPort.Text = Trim(ReadIni(cmbSecName.Text, "Sending Port", ""))
            txtReceivingPort.Text = Trim(ReadIni(cmbSecName.Text, "Receiving Port", ""))
            txtMonitorEmail.Text = Trim(ReadIni(cmbSecName.Text, "Monitors Email", ""))
            Dim Authen As String = Trim(ReadIni(cmbSecName.Text, "Authentication", ""))
            Dim popSSL As String = Trim(ReadIni(cmbSecName.Text, "POP SSL", ""))
            Dim SMTPSSL As String = Trim(ReadIni(cmbSecName.Text, "SMTP SSL", ""))

            ' A flag reads as unchecked for '' or '0' and as checked for any other text.
            If Authen = "" Or Authen = "0" Then
                isAuthentication.Checked = False
            Else
                isAuthentication.Checked = True
            End If
            If popSSL = "" Or popSSL = "0" Then
                isPopSSL.Checked = False
            Else
                isPopSSL.Checked = True
            End If
            If SMTPSSL = "" Or SMTPSSL = "0" Then
                isSMTPSSL.Checked = False
            Else
                isSMTPSSL.Checked = True
            End If

            txtFTPHost.Text = ReadIni(cmbSecName.Text, "FTP Host", "")
            txtFtpUserID.Text = ReadIni(cmbSecName.Text, "FTP User", "")
            Dim pass As String = ReadIni(cmbSecName.Text, "FTP Password", "")
            If pass <> "" Then
                txtFTPPassword.Text = Decrypt(pass, passphase)
            Else
                txtFTPPassword.Text = ""
            End If
            txtFTPPort.Text = ReadIni(cmbSecName.Text, "FTP Port", "")
            txtFolder.Text = ReadIni(cmbSecName.Text, "Folder", "")
        Else
            txtProviderName.Text = ""
            txtContainerName.Text = ""
            txtKeyHash.Text = ""
            txtKeyPin.Text = ""
            txtSMTPServer.Text = ""
            txtPOPServer.Text = ""
            txtEmailID.Text = ""
            txtPassword.Text = ""
            txtSendingPort.Text = ""
            txtReceivingPort.Text = ""
            txtMonitorEmail.Text = ""
            isAuthentication.Checked = False
            isPopSSL.Checked = False
            isSMTPSSL.Checked = False
            txtFTPHost.Text = ""
            txtFTPPassword.Text = ""
            txtFTPPort.Text = ""
            txtFtpUserID.Text = ""
            txtFolder.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Starts the polling loop. RunWorkerAsync throws if the worker is already running, so callers
    ''' depend on it being idle.
    ''' </summary>
    Public Sub WorkerStart()
        BackgroundWorker1.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Disposing the form raises frmMain_Disposed, which ends the process.
    ''' </summary>
    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click

        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Requests cancellation, which the download loop in BackgroundWorker2_DoWork watches on this
    ''' worker. It then removes the tray icon so it does not linger, and End stops the whole
    ''' process, including the polling loop.
    ''' </summary>
    Private Sub frmMain_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If Not disposing AndAlso Not IsDisposed Then Return

        If BackgroundWorker1.IsBusy Then
            BackgroundWorker1.CancelAsync()
        End If
        NotifyIcon1.Dispose()


        End
    End Sub

    ''' <summary>
    ''' Shows the configuration panel in the same layout load uses when GalmeTix.ini is missing,
    ''' then lists the file's sections and selects the first. That selection fires
    ''' cmbSecName_SelectedIndexChanged, which fills the fields.
    ''' </summary>
    Private Sub ConfigureToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConfigureToolStripMenuItem.Click


        pnlConfig.Visible = True
        btnExport.Visible = False
        btnSave.Visible = True
        Label11.Visible = True
        Dim mMode As String = ""

        If isTrial Then
            mMode = "Email Mode"
        Else
            mMode = Decrypt(ReadFIni("SETTINGS", "Mode", ""), UniqueNo)
        End If
        If mMode = "Email Mode" Then
            GroupBox1.Enabled = True
            GroupBox2.Enabled = False
            txtFTPHost.Text = ""
            txtFtpUserID.Text = ""
            txtFTPPort.Text = ""
            txtFTPPort.Text = ""
            txtSendingPort.Text = ""
            txtReceivingPort.Text = ""
            isAuthentication.Checked = False
            isPopSSL.Checked = False
            isSMTPSSL.Checked = False
            GroupBox3.Enabled = False
            txtFolder.Text = ""
        ElseIf mMode = "FTP Mode" Then
            GroupBox1.Enabled = False
            txtSMTPServer.Text = ""
            txtPOPServer.Text = ""
            txtEmailID.Text = ""
            txtPassword.Text = ""
            txtEmailID.Text = ""
            GroupBox2.Enabled = True
            GroupBox3.Enabled = False
        ElseIf mMode = "Folder Mode" Then
            GroupBox1.Enabled = False
            txtFTPHost.Text = ""
            txtFtpUserID.Text = ""
            txtFTPPort.Text = ""
            txtFTPPort.Text = ""
            txtSendingPort.Text = ""
            txtReceivingPort.Text = ""
            isAuthentication.Checked = False
            isPopSSL.Checked = False
            isSMTPSSL.Checked = False
            GroupBox3.Enabled = False
            GroupBox2.Enabled = False
            txtSMTPServer.Text = ""
            txtPOPServer.Text = ""
            txtEmailID.Text = ""
            txtPassword.Text = ""
            txtEmailID.Text = ""
            GroupBox3.Enabled = True
        Else
            End
        End If

        Me.WindowState = FormWindowState.Normal

        Dim SectionName() As String = getSectionName(Environment.CurrentDirectory & "\GalmeTix.ini")

        cmbSecName.Items.Clear()

        If SectionName.Count > 0 Then

            For i As Integer = 0 To SectionName.Count - 1
                cmbSecName.Items.Add(SectionName(i))
            Next

            If cmbSecName.Items.Count > 0 Then
                cmbSecName.Text = cmbSecName.Items(0).ToString
            End If

        End If


    End Sub

    ''' <summary>
    ''' Shows the records panel in the configuration panel's position and puts Export where Save
    ''' normally sits.
    ''' </summary>
    Private Sub ShowToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShowToolStripMenuItem.Click
        PanelReadEmails.Left = pnlConfig.Left
        PanelReadEmails.Visible = True
        Label11.Visible = False
        btnSave.Visible = False
        btnExport.Visible = True
        btnExport.Left = btnSave.Left
        Me.WindowState = FormWindowState.Normal

    End Sub


    ''' <summary>
    ''' Delegates through which the _ThreadSafe helpers re-run themselves on the UI thread with
    ''' Invoke.
    ''' </summary>
    Delegate Sub SetLabelText_Delegate(ByVal Label As Label, ByVal text As String)
    Delegate Sub SetLabelVisible_Delegate(ByVal Label As Label, ByVal Visible As Boolean)
    Delegate Sub SetProgessbarVisible_Delegate(ByVal Progessbar As ProgressBar, ByVal Visible As Boolean)
    Delegate Sub SetTrayIcon_Delegate(ByVal Icon As Icon, ByVal text As String)

    ''' <summary>
    ''' Sets a label's text from any thread. From the worker it calls itself again through Invoke,
    ''' which blocks until the UI thread has applied the change.
    ''' </summary>
    Sub SetLabelText_ThreadSafe(ByVal Label As Label, ByVal text As String)
        If Label.InvokeRequired Then
            Dim d As New SetLabelText_Delegate(AddressOf SetLabelText_ThreadSafe)
            Me.Invoke(d, New Object() {Label, text})
        Else
            Label.Text = text
        End If
    End Sub

    Sub SetLabelVisible_ThreadSafe(ByVal Label As Label, ByVal Visible As Boolean)
        If Label.InvokeRequired Then
            Dim d As New SetLabelVisible_Delegate(AddressOf SetLabelVisible_ThreadSafe)
            Me.Invoke(d, New Object() {Label, Visible})
        Else
            Label.Visible = Visible
        End If
    End Sub

    Sub SetProgessbarVisible_ThreadSafe(ByVal Progessbar As ProgressBar, ByVal Visible As Boolean)
        If Progessbar.InvokeRequired Then
            Dim d As New SetProgessbarVisible_Delegate(AddressOf SetProgessbarVisible_ThreadSafe)
            Me.Invoke(d, New Object() {Progessbar, Visible})
        Else
            Progessbar.Visible = Visible
        End If
    End Sub

    ''' <summary>
    ''' NotifyIcon is not a control, so the form's own InvokeRequired decides whether to marshal the
    ''' call.
    ''' </summary>
    Sub SetTrayIcon_ThreadSafe(ByVal Icon As Icon, ByVal text As String)
        If Me.InvokeRequired Then
            Dim d As New SetTrayIcon_Delegate(AddressOf SetTrayIcon_ThreadSafe)
            Me.Invoke(d, New Object() {Icon, text})
        Else
            NotifyIcon1.Icon = Icon
            NotifyIcon1.Text = text
        End If
    End Sub

    ''' <summary>
    ''' Endless polling loop on BackgroundWorker1. Each pass may check the trial; then, when online,
    ''' it exits if isStopped is set, checks the key hourly, looks for updates every four hours and
    ''' processes every section in the mode shown by lblMode. There is no pause, so each pass starts
    ''' as soon as the previous one ends. Offline passes only update the status and tray icon.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

        SetLabelText_ThreadSafe(lblProcess, "Reading Configuration File ...")
        Dim chkTime = Now
        Dim chkUpdateTime = Now

        Do
            ' TimeSpan text reads 'hh:mm:ss...' and Val stops at the first colon, so this is zero
            ' during the first hour. Example: 45 minutes gives '00:45:00', Val 0, no check; 2
            ' hours gives '02:00:00', Val 2, and the check runs.
            If Val(Now.Subtract(ExeStartTime).ToString) <> 0 Then
                Dim ret As String = chkTrial()
                ' Only a reply mentioning the trial pack stops signing. isStopped then ends the
                ' loop on the next online pass, showing this reason.
                If ret <> "" Then
                    If InStr(ret, "You are using trial pack") > 0 Or ret = "" Then
                        SetLabelText_ThreadSafe(lblProcess, "Not Signing. Trial Period Expired!")
                        isStopped = True
                        isStoppedReason = "Trial Perod Expired"
                    End If
                End If
            End If


            If isInternetConnected() Then
                If isLog Then
                    WriteLog("Internet Connected!", "")
                End If
                ' An empty reason means the user pressed Stop or FTP mode stopped the loop. Any
                ' other reason comes from a failure such as an expired trial, a blocked key or a
                ' missing certificate, and is shown as the status.
                If isStopped Then
                    If isStoppedReason = "" Then

                        SetLabelText_ThreadSafe(lblProcess, "Thank you for giving me some rest. Click Start to wake me.")
                        SetTrayIcon_ThreadSafe(My.Resources.paused, "ObvoRa - Signer: Paused")
                        Exit Do
                    Else
                        SetLabelText_ThreadSafe(lblProcess, isStoppedReason)
                        SetTrayIcon_ThreadSafe(My.Resources.paused, "ObvoRa - Signer: Paused")
                        Exit Do
                    End If

                End If

                Dim nowTime = Now

                ' checkKey runs at most once per 60 minutes. A false result marks the worker
                ' stopped, so the next online pass exits, but the sections are still processed in
                ' this pass.
                If nowTime.Subtract(chkTime).TotalMinutes >= 60 Then
                    If isLog Then
                        WriteLog("Checking the key!", "")
                    End If
                    If Not checkKey() Then
                        WriteLog("Check key is false", "")
                        SetLabelText_ThreadSafe(lblProcess, "Checking the Key...")
                        BackgroundWorker1.CancelAsync()
                        isStopped = True
                        isStoppedReason = "ObvoRa Signer is blocked by the Admin"
                        SetTrayIcon_ThreadSafe(My.Resources._error, "ObvoRa - Signer: Stoped.")
                    End If

                    chkTime = Now
                End If

                ' Update checks run every four hours, and only while no download is running on
                ' BackgroundWorker2.
                If nowTime.Subtract(chkUpdateTime).TotalHours >= 4 Then
                    If Not BackgroundWorker2.IsBusy Then
                        chkUpdate()
                        chkUpdateTime = Now
                    End If

                End If

                SetTrayIcon_ThreadSafe(My.Resources.Working, "ObvoRa - Signer: Working")

                ' Sections are read again on every pass, so sections added to GalmeTix.ini are
                ' picked up without a restart.
                Dim secName() As String = getSectionName(Environment.CurrentDirectory & "\GalmeTix.ini")
                If isLog Then
                    WriteLog("No of Companies:" & secName.Count, "")
                End If
                If secName.Count > 0 Then

                    For i As Integer = 0 To secName.Count - 1

                        ' FTP mode does no processing here and only sets isStopped, so the loop
                        ' ends on the next online pass with the paused message.
                        If lblMode.Text = "Email Mode" Then
                            If isLog Then
                                WriteLog("Mode : Email", "")
                            End If
                            SetLabelText_ThreadSafe(lblProcess, "Reading email of " & secName(i))
                            readEmail(secName(i))
                        ElseIf lblMode.Text = "FTP Mode" Then
                            If isLog Then
                                WriteLog("Mode : FTP", "")
                            End If
                            isStopped = True
                        ElseIf lblMode.Text = "Folder Mode" Then
                            If isLog Then
                                WriteLog("Mode : Folder", "")
                            End If
                            SetLabelText_ThreadSafe(lblProcess, "Reading Folder of " & ReadIni(secName(i), "Folder", ""))
                            ReadFolder(secName(i))
                        End If

                    Next
                End If
            Else
                SetLabelText_ThreadSafe(lblProcess, "No Internet Connection")
                SetTrayIcon_ThreadSafe(My.Resources.paused, "ObvoRa - Signer: No Internet")
            End If
        Loop


    End Sub

    ''' <summary>
    ''' Processes one section's mailbox: reads its settings, logs in over POP3, and for each message
    ''' either rejects an unlisted sender or saves, signs and returns its attachments. Each message
    ''' with attachments adds one record to ObvoRa.fbt. Rejected and processed messages are deleted
    ''' from the server, while attachment-free messages from allowed senders stay.
    ''' </summary>
    Sub readEmail(SecName As String)

        Dim rs As New Recordset
        If isLog Then
            WriteLog("Read Email - Section :" & SecName, "")
        End If
        Dim Provider As String = ReadIni(SecName, "Provider Name", "")
        Dim KeyContainer As String = ReadIni(SecName, "Container Name", "")
        Dim keyMode As String = Trim(ReadIni(SecName, "Signing Mode", "Thumpprint"))
        Dim KeyThump As String = ReadIni(SecName, "Key Hash", "")
        ' PIN and mail password are stored encrypted with passphase by btnSave_Click.
        Dim mPin As String = Decrypt(Trim(ReadIni(SecName, "PIN", "")), passphase)
        Dim SMTPServer As String = ReadIni(SecName, "SMTP Server", "")
        Dim POPServer As String = ReadIni(SecName, "POP Server", "")
        Dim eMail As String = ReadIni(SecName, "eMail", "")
        Dim Pwd As String = Decrypt(Trim(ReadIni(SecName, "Password", "")), passphase)
        Dim SendingPort As String = ReadIni(SecName, "Sending Port", "")
        Dim ReceivingPort As String = ReadIni(SecName, "Receiving Port", "")
        Dim MonitorsMail As String = ReadIni(SecName, "Monitors Email", "")
        Dim DeleteFile As String = ReadIni(SecName, "Delete Files", "")
        If DeleteFile = "" Then
            writeIni(SecName, "Delete Files", "N")
            DeleteFile = "N"
        End If
        Dim isAuthen As Boolean
        ' Only a value numerically equal to 1 enables each of these three flags; btnSave_Click
        ' always writes '0' or '1'.
        If CDbl(ReadIni(SecName, "Authentication", "")) = 1 Then
            isAuthen = True
        Else
            isAuthen = False
        End If
        Dim isPOPSSL As Boolean
        If CDbl(ReadIni(SecName, "POP SSL", "")) = 1 Then
            isPOPSSL = True
        Else
            isPOPSSL = False
        End If
        Dim isSMTPSSL As Boolean
        If CDbl(ReadIni(SecName, "SMTP SSL", "")) = 1 Then
            isSMTPSSL = True
        Else
            isSMTPSSL = False
        End If

        SetLabelText_ThreadSafe(lblProcess, "Reading Email " & eMail)


        Dim client As OpenPop.Pop3.Pop3Client
        Dim count As Integer

        ' A connection or login failure is logged and shown, then control jumps to err, skipping
        ' this mailbox for the current pass.
        Try
            SetLabelText_ThreadSafe(lblProcess, "Connecting to mail server")
            client = New OpenPop.Pop3.Pop3Client()
            client.Connect(POPServer, ReceivingPort, isPOPSSL)
            client.Authenticate(eMail, Pwd, OpenPop.Pop3.AuthenticationMethod.UsernameAndPassword) ' Use plain text authentication


            SetLabelText_ThreadSafe(lblProcess, "Connected to mail server succesfully")
        Catch ex As Exception
            WriteLog(ex.Message, "")
            SetLabelText_ThreadSafe(lblProcess, ex.Message)
            client.Dispose()
            GoTo err
        End Try

        count = client.GetMessageCount()
        If count > 0 Then
            SetLabelText_ThreadSafe(lblProcess, "Reading " & count & " emails")

            ' Messages are walked from the highest number down to 1. POP3 numbering stays fixed
            ' for the session, because deletions are only marked until the session ends.
            For msgNumber As Long = count To 1 Step -1
                ' Cleared for each message so that a record's Error field holds only this
                ' message's failures.
                mError = ""
                SetLabelText_ThreadSafe(lblProcess, "Number of emails pending : " & msgNumber)

                ' The sender is taken from the headers alone, so a rejected message's body is
                ' never downloaded.
                Dim eMailId = client.GetMessageHeaders(msgNumber).From.Address


                If File.Exists(Environment.CurrentDirectory & "\ObvoRaEmails.xml") Then
                    If isLog Then
                        WriteLog("ObvoRaEmails exists!", "")
                    End If
                    ' When the allow-list file exists, the sender must appear in it with isActive
                    ' 'Y'. Single quotes are doubled so the address can sit inside the filter
                    ' literal. An unmatched sender's message is deleted, and a rejection notice
                    ' goes to that sender with a copy to the monitor address.
                    rsEmails.Filter = "eMail='" & Replace(eMailId, "'", "''") & "' and isActive='Y'"
                    If rsEmails.EOF Then
                        client.DeleteMessage(msgNumber)
                        sendEmailtoMonitor(SecName, SMTPServer, SendingPort, eMail, Pwd, isSMTPSSL, eMailId, "Email id " & eMailId & " is rejected by the recepient")
                        Continue For
                    End If
                End If



                SetLabelText_ThreadSafe(lblProcess, "Reading message from " & eMailId)

                Dim Subject = client.GetMessageHeaders(msgNumber).Subject
                Dim Mail As OpenPop.Mime.Message = client.GetMessage(msgNumber)
                ' Only messages with at least one attachment go on to be stored, signed and
                ' answered.
                Dim Attachments As List(Of OpenPop.Mime.MessagePart) = Mail.FindAllAttachments()
                ' Each message gets its own GUID-named folder, so equal attachment names from
                ' different messages never collide, and sendEmail picks up exactly this message's
                ' signed files.
                Dim mFolder As String = Environment.CurrentDirectory & "\" & Guid.NewGuid.ToString & "\"
                If Attachments.Count > 0 Then
                    If isLog Then
                        WriteLog("Attachment count:" & Attachments.Count, "")
                    End If
                    Dim FileReceived As String = ""
                    Dim FileSigned As String = ""
                    ' The record store is created on first use from VirtualDB and saved as XML, so
                    ' it can be reopened below with the MSPersist provider.
                    If Not File.Exists(Environment.CurrentDirectory & "\ObvoRa.fbt") Then
                        If isLog Then
                            WriteLog("Creating ObvoRa db", "")
                        End If
                        rs = VirtualDB()
                        rs.Save(Environment.CurrentDirectory & "\ObvoRa.fbt", PersistFormatEnum.adPersistXML)
                        rs.Close()
                    End If
                    If isLog Then
                        WriteLog("Opening Obvora DB", "")
                    End If
                    ' Opens the persisted store in batch-optimistic mode and starts a new record.
                    ' The record is completed after all attachments and written back by Update and
                    ' Save near the end of the message.
                    Try
                        rs.Open(Environment.CurrentDirectory & "\ObvoRa.fbt", "Provider=MSPersist;", CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                        If isLog Then
                            WriteLog("Obvora DB opened", "")
                        End If
                        rs.AddNew()
                        rs.Fields("eMail").Value = eMailId
                        rs.Fields("Received").Value = Now
                        rs.Fields("FolderName").Value = mFolder
                    Catch ex As Exception
                        If isLog Then
                            WriteLog(ex.ToString, "")
                        End If
                    End Try


                    If isLog Then
                        WriteLog("Folder:" & mFolder, "")
                    End If
                    For Each att In Attachments

                        If isLog Then
                            WriteLog("attachment FIle Name :" & att.FileName, "")
                        End If

                        If Not Directory.Exists(mFolder) Then
                            Directory.CreateDirectory(mFolder)
                        End If
                        ' Every attachment name is recorded, including ones later skipped or not
                        ' signed.
                        FileReceived = FileReceived & att.FileName & ";"
                        rs.Fields("RCVFileNames").Value = FileReceived
                        ' Only the file-name part of the attachment name is used, so a name
                        ' carrying directory parts still lands in mFolder. Empty, '.' and '..'
                        ' names are skipped.
                        Dim attName As String = Path.GetFileName(att.FileName)
                        If String.IsNullOrEmpty(attName) OrElse attName = "." OrElse attName = ".." Then
                            Continue For
                        End If
                        ' Attachments are dispatched by extension and enabled flag: PDF to
                        ' signFile, JSON to SignjSon, the other listed types to SignXML. An
                        ' attachment whose type is unlisted or switched off is never written to
                        ' disk.
                        If UCase(Path.GetExtension(att.FileName)) = ".PDF" And isPDF = "Y" Then
                            SetLabelText_ThreadSafe(lblProcess, "Saving File Name :" & att.FileName)
                            File.WriteAllBytes(mFolder & attName, att.Body)

                            If isLog Then
                                WriteLog(att.FileName & " written to " & mFolder & "\" & attName, "")
                            End If
                            If File.Exists(mFolder & attName) Then
                                SetLabelText_ThreadSafe(lblProcess, "Signing File " & att.FileName)
                                If isLog Then
                                    WriteLog("Starting Signing Process", "")
                                End If

                                If signFile(mPin, Provider, KeyContainer, keyMode, KeyThump, mFolder & attName) Then
                                    If isLog Then
                                        WriteLog("File Signed", "")
                                    End If
                                    SetLabelText_ThreadSafe(lblProcess, att.FileName & " signed successfully")
                                    ' Signed names add 'Signed' before the extension, e.g.
                                    ' 'bill.pdf' becomes 'billSigned.pdf', the same name
                                    ' SignWithThisCert writes.
                                    FileSigned = FileSigned & Path.GetFileNameWithoutExtension(att.FileName) & "Signed.pdf" & ";"

                                    rs.Fields("SendFileNames").Value = FileSigned
                                Else
                                    If isLog Then
                                        WriteLog("Error Signing File " & att.FileName, "")
                                    End If
                                    SetLabelText_ThreadSafe(lblProcess, "Error signing file " & att.FileName)
                                    rs.Fields("ResultCode").Value = "2"
                                End If
                            End If
                        ElseIf UCase(Path.GetExtension(att.FileName)) = ".JSON" And isjSon = "Y" Then
                            SetLabelText_ThreadSafe(lblProcess, "Saving File Name :" & att.FileName)
                            File.WriteAllBytes(mFolder & attName, att.Body)

                            If isLog Then
                                WriteLog(att.FileName & " written to " & mFolder & "\" & attName, "")
                            End If
                            If File.Exists(mFolder & attName) Then
                                SetLabelText_ThreadSafe(lblProcess, "Signing File " & att.FileName)
                                If isLog Then
                                    WriteLog("Starting Signing Process", "")
                                End If

                                If SignjSon(mPin, mFolder & attName) Then
                                    If isLog Then
                                        WriteLog("File Signed", "")
                                    End If
                                    SetLabelText_ThreadSafe(lblProcess, att.FileName & " signed successfully")
                                    FileSigned = FileSigned & Path.GetFileNameWithoutExtension(att.FileName) & "Signed.jSon" & ";"

                                    rs.Fields("SendFileNames").Value = FileSigned
                                Else
                                    If isLog Then
                                        WriteLog("Error Signing File " & att.FileName, "")
                                    End If
                                    SetLabelText_ThreadSafe(lblProcess, "Error signing file " & att.FileName)
                                    rs.Fields("ResultCode").Value = "2"
                                End If
                            End If
                        ElseIf Array.IndexOf(Split(UCase(fileExt), "|"), UCase(Path.GetExtension(att.FileName))) > 1 And isXML = "Y" Then
                            SetLabelText_ThreadSafe(lblProcess, "Saving File Name :" & att.FileName)
                            File.WriteAllBytes(mFolder & attName, att.Body)

                            If isLog Then
                                WriteLog(att.FileName & " written to " & mFolder & "\" & attName, "")
                            End If
                            If File.Exists(mFolder & attName) Then
                                SetLabelText_ThreadSafe(lblProcess, "Signing File " & att.FileName)
                                If isLog Then
                                    WriteLog("Starting Signing Process", "")
                                End If

                                If SignXML(mPin, mFolder & attName) Then
                                    If isLog Then
                                        WriteLog("File Signed", "")
                                    End If
                                    SetLabelText_ThreadSafe(lblProcess, att.FileName & " signed successfully")
                                    Dim fExt As String = Path.GetExtension(att.FileName)
                                    FileSigned = FileSigned & Path.GetFileNameWithoutExtension(att.FileName) & "Signed" & fExt & ";"

                                    rs.Fields("SendFileNames").Value = FileSigned
                                Else
                                    If isLog Then
                                        WriteLog("Error Signing File " & att.FileName, "")
                                    End If
                                    SetLabelText_ThreadSafe(lblProcess, "Error signing file " & att.FileName)
                                    rs.Fields("ResultCode").Value = "2"
                                End If
                            End If
                        End If
                    Next

                    ' sendEmail attaches whatever '*Signed' files exist in the message folder, and
                    ' it is called even when nothing was signed.
                    SetLabelText_ThreadSafe(lblProcess, "Sending signed file to " & eMailId)
                    If isLog Then
                        WriteLog("Sending signed file to " & eMailId, "")
                    End If
                    ' ResultCode is set last from the send result, '0' sent or '1' not sent, and
                    ' this replaces any '2' recorded for a failed signature.
                    If sendEmail(SMTPServer, SendingPort, eMail, Pwd, isSMTPSSL, eMailId, mFolder, Subject) Then
                        If isLog Then
                            WriteLog("File successfully sent", "")
                        End If
                        SetLabelText_ThreadSafe(lblProcess, "Signed file sent to " & eMailId)
                        rs.Fields("ResultCode").Value = "0"
                    Else

                        rs.Fields("ResultCode").Value = "1"
                    End If

                    ' The working folder is kept unless the section's Delete Files setting is
                    ' exactly 'Y'.
                    If DeleteFile = "Y" Then
                        DeleteDirectory(mFolder)
                    End If

                    If mError <> "" Then
                        rs.Fields("Error").Value = mError
                    End If
                    SetLabelText_ThreadSafe(lblProcess, "Deleting Message")
                    ' The message is deleted whether or not signing and sending succeeded.
                    client.DeleteMessage(msgNumber)

                    ' Update commits the new record, Save rewrites the whole store to disk, and
                    ' Close releases it so the next message can reopen it.
                    rs.Update()
                    rs.Save(Environment.CurrentDirectory & "\ObvoRa.fbt", PersistFormatEnum.adPersistXML)
                    rs.Close()


                End If

            Next
        End If
        SetLabelText_ThreadSafe(lblProcess, "Completed")

        ' Ending the session is what applies the deletions marked above.
        client.Disconnect()
        client.Dispose()

        Exit Sub
' Reached only after a failed connection or login; the store is closed if its state is open (1).
err:
        WriteLog(Err.Description, "")
        If rs.State = 1 Then
            rs.Close()
        End If
    End Sub
    ''' <summary>
    ''' Folder mode for one section. It signs every file of a listed type in the configured folder,
    ''' writes results to a Signed subfolder, records each file in ObvoRa.fbt and deletes each
    ''' source file after the attempt. Any exception is written with WriteCSV and stops the worker.
    ''' </summary>
    Sub ReadFolder(SecName As String)
        Try
            Dim Provider As String = ReadIni(SecName, "Provider Name", "")
            Dim KeyContainer As String = ReadIni(SecName, "Container Name", "")
            Dim KeyThump As String = ReadIni(SecName, "Key Hash", "")
            Dim keyMode As String = Trim(ReadIni(SecName, "Signing Mode", "Thumpprint"))
            Dim mPin As String = Decrypt(Trim(ReadIni(SecName, "PIN", "")), passphase)
            Dim mFolder As String = ReadIni(SecName, "Folder", "")

            SetLabelText_ThreadSafe(lblProcess, "Reading Folder")

            If mFolder <> "" Then
                If Not Directory.Exists(mFolder) Then
                    Directory.CreateDirectory(mFolder)
                End If

                ' The signed folder is formed by appending 'Signed' to the setting as text, so the
                ' setting needs a trailing backslash to give a subfolder: 'D:\In\' gives
                ' 'D:\In\Signed\'.
                If Not Directory.Exists(mFolder & "Signed") Then
                    Directory.CreateDirectory(mFolder & "Signed")

                End If
                Dim SignedFolder As String = mFolder & "Signed\"

                ' The store is created on first use, the same way readEmail does it.
                If Not File.Exists(Environment.CurrentDirectory & "\ObvoRa.fbt") Then VirtualDB().Save(Environment.CurrentDirectory & "\ObvoRa.fbt", PersistFormatEnum.adPersistXML)

                ' Pattern '*' plus each fileExt entry, e.g. '*.pdf', lists top-level files only,
                ' so files already in the Signed subfolder are not picked up again.
                Dim files As List(Of String) = getSignedFileList(mFolder, "*")

                For f As Integer = 0 To files.Count - 1
                    SetLabelText_ThreadSafe(lblProcess, "Signing File " & files(f))
                    Dim rs As New Recordset
                    ' The store is opened, extended by one record and saved once per file, so each
                    ' result is on disk before the next file is signed.
                    rs.Open(Environment.CurrentDirectory & "\ObvoRa.fbt", "Provider=MSPersist;", CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

                    rs.AddNew()

                    ' In this mode the eMail column holds the source folder, which the grid shows
                    ' as the origin.
                    rs.Fields("eMail").Value = mFolder
                    rs.Fields("Received").Value = Now
                    rs.Fields("FolderName").Value = SignedFolder
                    rs.Fields("RCVFileNames").Value = Path.GetFileName(files(f))
                    ' The first two tests compare the exact lower-case extension. The third
                    ' compares upper-case text with InStr, a substring search over the whole
                    ' fileExt string.
                    If Path.GetExtension(files(f)) = ".pdf" Then
                        If signFile(mPin, Provider, KeyContainer, keyMode, KeyThump, files(f), SignedFolder) Then
                            rs.Fields("SendFileNames").Value = Path.GetFileNameWithoutExtension(files(f)) & "Signed.pdf"
                            rs.Fields("ResultCode").Value = "0"
                            SetLabelText_ThreadSafe(lblProcess, files(f) & " signed successfully")
                        Else
                            rs.Fields("ResultCode").Value = "2"
                        End If

                        If mError <> "" Then
                            rs.Fields("Error").Value = mError
                        End If
                        ' The source is deleted after the attempt whether or not signing
                        ' succeeded, so a failed file is not tried again on a later pass.
                        File.Delete(files(f))
                    ElseIf Path.GetExtension(files(f)) = ".json" Then
                        If SignjSon(mPin, files(f), SignedFolder) Then
                            rs.Fields("SendFileNames").Value = Path.GetFileNameWithoutExtension(files(f)) & "Signed.jSon"
                            rs.Fields("ResultCode").Value = "0"
                            SetLabelText_ThreadSafe(lblProcess, files(f) & " signed successfully")
                        Else
                            rs.Fields("ResultCode").Value = "2"
                        End If

                        If mError <> "" Then
                            rs.Fields("Error").Value = mError
                        End If
                        File.Delete(files(f))
                    ElseIf InStr(UCase(fileExt), UCase(Path.GetExtension(files(f)))) > 0 Then
                        If SignXML(mPin, files(f), SignedFolder) Then
                            Dim fExt As String = Path.GetExtension(files(f))
                            rs.Fields("SendFileNames").Value = Path.GetFileNameWithoutExtension(files(f)) & "Signed" & fExt
                            rs.Fields("ResultCode").Value = "0"
                            SetLabelText_ThreadSafe(lblProcess, files(f) & " signed successfully")
                        Else
                            rs.Fields("ResultCode").Value = "2"
                        End If

                        If mError <> "" Then
                            rs.Fields("Error").Value = mError
                        End If
                        File.Delete(files(f))
                    End If
                    ' A file whose extension fits no branch still gets a record, with only the
                    ' folder, time and received name filled.
                    rs.Update()
                    rs.Save(Environment.CurrentDirectory & "\ObvoRa.fbt", PersistFormatEnum.adPersistXML)
                    rs.Close()

                Next

            End If
            SetLabelText_ThreadSafe(lblProcess, "Completed")


        Catch ex As Exception
            WriteCSV("Error in Read Folder :" & ex.ToString, "")
            isStopped = True
        End Try

    End Sub
    ''' <summary>
    ''' Opens the RSA key container with the PIN, finds the certificate by the chosen key mode, and
    ''' signs only when srcFile ends in '.pdf' in any case; other files return True untouched.
    ''' SignedFolder is passed on to choose the output location. Exceptions are logged, added to
    ''' mError, set isStopped and return False.
    ''' </summary>
    Function signFile(mPin As String, Provider As String, KeyContainer As String, KeyMode As String, KeyThump As String, srcFile As String, Optional SignedFolder As String = "") As Boolean
        Try

            Dim secPin As SecureString = GetSecurePin(mPin)
            ' Provider type 1 with the given provider and container name, with the PIN supplied as
            ' a SecureString so that opening the key container below can use it.
            Dim csp As New System.Security.Cryptography.CspParameters(1, Provider, KeyContainer, New System.Security.AccessControl.CryptoKeySecurity, secPin)

            ' Creating the provider opens the key container; a failure only shows a message box,
            ' and the method carries on.
            Try
                Dim _provider As New System.Security.Cryptography.RSACryptoServiceProvider(csp)
            Catch ex As Exception
                MessageBox.Show("Crypto error: " + ex.Message)
            End Try

            ' Only the current user's personal store is searched.
            Dim certStore As New X509Store(StoreLocation.CurrentUser)
            certStore.Open(OpenFlags.ReadOnly)

            Dim certificate As X509Certificate2 = Nothing
            Dim crtCollection As New X509Certificate2Collection
            ' KeyThump holds a thumbprint, serial number or issuer name, depending on KeyMode.
            ' Each Find passes True, so only certificates that validate are returned, and any
            ' other KeyMode leaves the collection empty.
            If KeyMode = "Thumpprint" Then

                crtCollection = certStore.Certificates.Find(X509FindType.FindByThumbprint, KeyThump, True)

            ElseIf KeyMode = "Serial No" Then

                crtCollection = certStore.Certificates.Find(X509FindType.FindBySerialNumber, KeyThump, True)

            ElseIf KeyMode = "Issuer" Then
                crtCollection = certStore.Certificates.Find(X509FindType.FindByIssuerName, KeyThump, True)
            End If

            ' When nothing is found, the worker is marked stopped with a reason and certificate
            ' stays Nothing, so a PDF signing attempt below fails and returns False.
            If crtCollection.Count > 0 Then
                certificate = crtCollection(0)
            Else
                MsgBox("Certificate Not Found!", MsgBoxStyle.Critical, DrName)
                isStopped = True
                isStoppedReason = "Certificate Not Found!"

            End If

            If UCase(Strings.Right(srcFile, 4)) = ".PDF" Then
                If Not SignWithThisCert(certificate, srcFile, SignedFolder) Then Return False
            End If
            Return True
        Catch ex As Exception
            If isLog Then
                WriteLog(ex.ToString, "")
            End If
            mError = mError & ";" & ex.ToString
            isStopped = True

            Return False
        End Try

    End Function
    ''' <summary>
    ''' Writes a certified, visibly signed copy of SourceFile and returns True on success. The
    ''' output adds 'Signed' before the extension: 'C:\a\x.pdf' becomes 'C:\a\xSigned.pdf', or
    ''' 'D:\In\Signed\xSigned.pdf' when SignedFolder is 'D:\In\Signed\'. Any existing output is
    ''' deleted first.
    ''' </summary>
    Function SignWithThisCert(cert As X509Certificate2, SourceFile As String, Optional SignedFolder As String = "") As Boolean
        Dim pdfReader As PdfReader = Nothing
        Dim fs As FileStream = Nothing
        Try


            Dim dest As String = ""

            If SignedFolder <> "" Then

                Dim Sname As String = Path.GetFileNameWithoutExtension(SourceFile)
                dest = SignedFolder & Sname & "Signed.pdf"

            Else
                dest = Strings.Left(SourceFile, Len(SourceFile) - 4) & "Signed.pdf"
            End If
            If File.Exists(dest) Then File.Delete(dest)

            ' The certificate is parsed again into BouncyCastle form because the iTextSharp
            ' signing call takes a BouncyCastle chain, which here holds only this certificate.
            Dim certParser As New Org.BouncyCastle.X509.X509CertificateParser
            Dim bcCertChain = New Org.BouncyCastle.X509.X509Certificate() {certParser.ReadCertificate(cert.RawData)}

            ' The hash is SHA-256, and the signature is made with the certificate's private key
            ' through X509Certificate2Signature.
            Dim externalSignature As New iTextSharp.text.pdf.security.X509Certificate2Signature(cert, "SHA-256")

            pdfReader = New PdfReader(SourceFile)

            ' Create the output stream.
            fs = New FileStream(dest, FileMode.Create) ' open for Writing/Create

            ' A null character as the version keeps the source PDF's version.
            Dim stamper As PdfStamper = PdfStamper.CreateSignature(pdfReader, fs, vbNullChar)
            Dim appearance As PdfSignatureAppearance = stamper.SignatureAppearance
            Dim x As Integer
            Dim y As Integer
            ' The position comes from X-Value and Y-Value in the settings file, and 0 or a missing
            ' value becomes 100 and is written back. The box is 150 wide and 50 high on page 1, so
            ' the defaults give corners (100,100) and (250,150).
            x = Val(ReadFIni("SETTINGS", "X-Value", ""))
            y = Val(ReadFIni("SETTINGS", "Y-Value", ""))
            If x = 0 Then
                x = 100
                writeFIni("SETTINGS", "X-Value", "100")
            End If
            If y = 0 Then
                y = 100
                writeFIni("SETTINGS", "Y-Value", "100")
            End If

            appearance.Reason = "Secured Document"
            appearance.Location = "India"
            appearance.Contact = "123456789"
            appearance.SignatureCreator = Environment.UserName
            appearance.SignDate = Now
            ' Certifying with no changes allowed means later edits to the PDF break the
            ' certification.
            appearance.CertificationLevel = PdfSignatureAppearance.CERTIFIED_NO_CHANGES_ALLOWED
            appearance.SetVisibleSignature(New iTextSharp.text.Rectangle(x, y, x + 150, y + 50), 1, Nothing)
            appearance.SignatureRenderingMode = (PdfSignatureAppearance.RenderingMode.NAME_AND_DESCRIPTION)
            ' digital signature
            iTextSharp.text.pdf.security.MakeSignature.SignDetached(appearance, externalSignature, bcCertChain, Nothing, Nothing, Nothing, 0, iTextSharp.text.pdf.security.CryptoStandard.CMS)

            ' Reached after SignDetached has written a CMS signature; the size estimate of 0 lets
            ' the library choose, and the Nothing arguments leave out CRL, OCSP and timestamp
            ' data.
            Return True

        Catch ex As Exception
            ' On failure the output stream and reader are closed so the partial output file is not
            ' left open.
            If fs IsNot Nothing Then fs.Close()
            If pdfReader IsNot Nothing Then pdfReader.Close()
            If isLog Then
                WriteLog(ex.ToString, "")
            End If
            mError = mError & ";" & ex.ToString

            Return False
        End Try


    End Function
    ''' <summary>
    ''' Copies the PIN into a SecureString one character at a time for CspParameters; an empty PIN
    ''' gives an empty SecureString.
    ''' </summary>
    Private Function GetSecurePin(ByVal PinCode As String) As SecureString
        Dim sPin As New SecureString
        For Each c As Char In PinCode.ToCharArray
            sPin.AppendChar(c)
        Next
        Return sPin
    End Function
    ''' <summary>
    ''' Replies to toEmail with every '*Signed' file of a listed type in FolderName attached and
    ''' named in the HTML body. The subject is 'Re:' plus the original subject, or a fixed text when
    ''' that was empty. Any failure, including a folder that was never created because no attachment
    ''' was saved, returns False and is added to mError.
    ''' </summary>
    Function sendEmail(smtpServer As String, smtpPort As String, smtpUser As String, smtpPwd As String, isSSL As Boolean, toEmail As String, FolderName As String, msgSubject As String) As Boolean
        Dim m As MailMessage = New MailMessage()
        Try

            m.IsBodyHtml = True

            If msgSubject <> "" Then m.Subject = "Re:" & msgSubject Else m.Subject = "Your files successfully signed"
            m.From = New MailAddress(smtpUser, "")
            m.To.Add(New MailAddress(toEmail))
            Dim mBody As String = ""
            mBody = "<font style=""font-family: 'Trebuchet MS'; font-size: small"">" & "Hi," & "</font><p align=""Justify"">"
            mBody = mBody & "<font style=""font-family: 'Trebuchet MS'; font-size: small"">" & "Following Files signed successfully using ObvoRa-Signer tool" & "</font><p align=""Justify"">"

            ' FolderName is the per-message folder, so only this message's results are attached.
            Dim SignedFiles As List(Of String) = getSignedFileList(FolderName)

            mBody = mBody & "<blockquote>"

            For f As Integer = 0 To SignedFiles.Count - 1
                m.Attachments.Add(New System.Net.Mail.Attachment(SignedFiles(f)))
                mBody = mBody & "<font style=""font-family: 'Trebuchet MS'; font-size: small"">" & Path.GetFileName(SignedFiles(f)) & "</font>" & "<br />"
            Next


            mBody = mBody & "</blockquote>"

            mBody = mBody & "</blockquote>"
            mBody = mBody & "<font style=""font-family: 'Trebuchet MS'; font-size: small"">" & "<p>" & "Regards," & "<br>" & "Signer" & "</font>"
            m.Body = mBody

            ' The SMTP setup matches isEmailOK, with the port text converted implicitly to an
            ' integer.
            Dim smtp As SmtpClient = New SmtpClient()
            smtp.Host = Trim(smtpServer)
            smtp.Port = smtpPort
            smtp.EnableSsl = isSSL
            Dim NetworkCred As System.Net.NetworkCredential = New System.Net.NetworkCredential(Trim(smtpUser), Trim(smtpPwd))
            smtp.UseDefaultCredentials = False
            smtp.DeliveryMethod = SmtpDeliveryMethod.Network
            smtp.Credentials = NetworkCred
            smtp.Send(m)
            m.Dispose()
            Return True
        Catch ex As Exception
            m.Dispose()
            If isLog Then
                WriteLog(ex.ToString, "")
            End If
            mError = mError & ";" & ex.ToString

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Lists files in FolderName that match Pattern followed by each fileExt entry. With the
    ''' default, '*Signed' plus '.pdf' gives '*Signed.pdf'; ReadFolder passes '*' to get every
    ''' listed type. Only the top folder is searched, and a missing folder throws.
    ''' </summary>
    Function getSignedFileList(FolderName As String, Optional Pattern As String = "*Signed") As List(Of String)
        Dim SignedFiles As New List(Of String)
        Dim Filters() As String = Split(fileExt, "|")
        For i As Integer = 0 To Filters.Count - 1
            SignedFiles.AddRange(Directory.GetFiles(FolderName, Pattern & Filters(i)).ToList())

        Next
        Return SignedFiles
    End Function

    ''' <summary>
    ''' Rebuilds the results grid from ObvoRa.fbt, newest Received first. The table is new on each
    ''' call, so the column setup always runs. Values are appended to '' so nulls become empty text,
    ''' and the first seven fields are copied by position, so their stored order must match these
    ''' headers. Errors are shown in a message box.
    ''' </summary>
    Sub loadGrid()
        Try


            Dim dt1 As New DataTable

            dt1.Clear()
            If dt1.Rows.Count <= 0 Then
                If dt1.Columns.Count <= 0 Then
                    dt1.Columns.Add("eMail")
                    dt1.Columns.Add("Received")
                    dt1.Columns.Add("FileNames")
                    dt1.Columns.Add("SendFileNames")
                    dt1.Columns.Add("Result Code")
                    dt1.Columns.Add("Error")
                    dt1.Columns.Add("FolderName")
                End If
            End If

            If File.Exists(Environment.CurrentDirectory & "\ObvoRa.fbt") Then

                Dim rst As New Recordset

                rst.Open(Environment.CurrentDirectory & "\ObvoRa.fbt", "Provider=MSPersist;", CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                rst.Sort = "Received desc"
                If Not rst.EOF Then
                    Do While Not rst.EOF
                        dt1.Rows.Add(rst.Fields(0).Value & "", rst.Fields(1).Value & "", rst.Fields(2).Value & "", rst.Fields(3).Value & "", rst.Fields(4).Value & "", rst.Fields(5).Value & "", rst.Fields(6).Value & "")
                        rst.MoveNext()
                    Loop
                End If
                With DGResult
                    .DataSource = dt1
                    .Columns(0).Frozen = False
                    .Columns(1).Frozen = False
                    .Columns(2).Frozen = False
                    .Columns(3).Frozen = False
                    .Columns(4).Frozen = False
                    .Columns(5).Frozen = False
                    .Columns(6).Frozen = False
                End With


            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Information, DrName)
        End Try
    End Sub


    Private Sub btnRefresh_Click(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Exports the grid as CSV to Temp\data.csv under the current directory and opens it with the
    ''' associated program. Commas are removed from values rather than quoted, and every line ends
    ''' with a trailing comma.
    ''' </summary>
    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
        loadGrid()
        Dim sb As New StringBuilder
        For y = 0 To DGResult.Columns.Count - 1
            sb.Append(DGResult.Columns(y).HeaderText & ",")

        Next
        sb.Append(vbCrLf)

        For loopX = 0 To DGResult.Rows.Count - 1
            For loopY = 0 To DGResult.Columns.Count - 1
                sb.Append(DGResult(loopY, loopX).Value.Replace(",", "") + ",")
            Next

            sb.Append(vbCrLf)
        Next
        Dim FullPath As String = Environment.CurrentDirectory & "\Temp\"

        If Not Directory.Exists(FullPath) Then
            Directory.CreateDirectory(FullPath)
        End If
        writeFile(sb.ToString, FullPath & "data.csv")
        System.Diagnostics.Process.Start(FullPath & "data.csv")


    End Sub


    ''' <summary>
    ''' Toggles the worker. Start clears the stop flag and reason first, because the loop exits at
    ''' once while isStopped is set. Stop sets isStopped, which the loop reads only on a pass with
    ''' an internet connection.
    ''' </summary>
    Private Sub StartToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles StartToolStripMenuItem.Click

        If StartToolStripMenuItem.Text = "Start" Then
            isStopped = False
            isStoppedReason = ""
            StartToolStripMenuItem.Text = "Stop"
            BackgroundWorker1.RunWorkerAsync()
        Else
            If BackgroundWorker1.IsBusy Then
                BackgroundWorker1.CancelAsync()
                isStopped = True
            End If
            StartToolStripMenuItem.Text = "Start"

        End If

    End Sub

    ''' <summary>
    ''' Escape hides both panels and minimises, Ctrl+K opens frmKeys, and any other key re-arms the
    ''' Save button.
    ''' </summary>
    Private Sub frmMain_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            PanelReadEmails.Visible = False
            pnlConfig.Visible = False
            Me.WindowState = FormWindowState.Minimized
        ElseIf e.KeyCode = Keys.K AndAlso e.Modifiers = Keys.Control Then
            frmKeys.ShowDialog()
        Else
            btnSave.Text = "&Save"
        End If


    End Sub


    ''' <summary>
    ''' Opens the support chat page in the default browser.
    ''' </summary>
    Private Sub lblLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblLabel.LinkClicked
        System.Diagnostics.Process.Start("http://support.vendor.example/chat.html")
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Diagnostics.Process.Start("http://support.vendor.example/chat.html")

    End Sub

    ''' <summary>
    ''' Signs testdoc.pdf from the current directory with the values now on the form, not the saved
    ''' section, producing testdocSigned.pdf after deleting the old one. Nothing happens when
    ''' testdoc.pdf is missing, and the PIN is masked in the log.
    ''' </summary>
    Private Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click

        If File.Exists(Environment.CurrentDirectory & "\testdoc.pdf") Then
            If File.Exists(Environment.CurrentDirectory & "\testdocSigned.pdf") Then
                File.Delete(Environment.CurrentDirectory & "\testdocSigned.pdf")
            End If
            Dim chk As String = ""
            If txtKeyPin.Text = "" Then
                chk = chk & "Key pin is blank!" & vbCrLf
            End If
            If txtProviderName.Text = "" Then
                chk = chk & "Provider Name is blank!" & vbCrLf
            End If
            If txtContainerName.Text = "" Then
                chk = chk & "Container name is blank!" & vbCrLf
            End If
            If txtKeyHash.Text = "" Then
                chk = chk & "Key Hash is blank!"
            End If
            If chk = "" Then
                If signFile(txtKeyPin.Text, txtProviderName.Text, txtContainerName.Text, cmbKeyMode.Text, txtKeyHash.Text, Environment.CurrentDirectory & "\testdoc.pdf") Then
                    If isLog Then
                        WriteLog("Provider Name :" & txtProviderName.Text, "")
                        WriteLog("Container Name:" & txtContainerName.Text, "")
                        WriteLog("Signing Mode:" & cmbKeyMode.Text, "")
                        WriteLog("Key Hash:" & txtKeyHash.Text, "")
                        WriteLog("PIN:" & "****", "")
                    End If
                    MsgBox("File Successfully signed", MsgBoxStyle.Exclamation, DrName)

                End If
            Else
                MsgBox("Unable to sign file." & vbCrLf & vbCrLf & chk)
            End If

        End If

    End Sub
    ''' <summary>
    ''' Compares the running 'major.minor.build.revision' text with the server's reply. Any
    ''' difference, not only a higher version, starts downloading FName into CurFileName on
    ''' BackgroundWorker2. Errors while fetching the version are ignored, so an offline or failing
    ''' server just skips the update.
    ''' </summary>
    Sub chkUpdate()

        Dim vers As String = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build & "." & My.Application.Info.Version.Revision
        If isInternetConnected() Then

            Try
                Dim webClient As WebClient = New WebClient
                Dim newvers = webClient.DownloadString("http://" & FileURL & "/focus/ERP/ObvoRa/GetObvoRaVersion.asp")

                If vers <> newvers Then
                    If isLog Then
                        WriteLog("Updating ...", "")
                    End If
                    SetLabelVisible_ThreadSafe(lblUpdate, True)

                    Try
                        Dim ret As String = ""

                        ' The download starts only when CUUHP_VB.UseUnsafeHeaderParsing returns
                        ' True.
                        If CUUHP_VB.UseUnsafeHeaderParsing(ret) Then
                            If mFileName <> "" Then
                                If mFileName.StartsWith("http://") Then
                                    whereToSave = Environment.CurrentDirectory & "\" & CurFileName
                                    BackgroundWorker2.RunWorkerAsync()
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        If isLog Then
                            WriteLog(ex.ToString, "")
                        End If
                        SetLabelVisible_ThreadSafe(lblUpdate, False)
                        SetProgessbarVisible_ThreadSafe(ProgressBar1, False)
                    End Try

                End If
            Catch

            End Try
        End If

    End Sub
    ''' <summary>
    ''' Runs on the UI thread through Invoke. A downloaded file over 500,000 bytes replaces the
    ''' program: any older ObvoRa-Signer_Old.exe is removed, the current executable takes that name,
    ''' the download is renamed to FName, the new executable is started and this process ends. A
    ''' smaller or missing file leaves everything unchanged.
    ''' </summary>
    Public Sub DownloadComplete(cancelled As Boolean)

        ProgressBar1.Value = 0
        If File.Exists(Environment.CurrentDirectory & "\" & CurFileName) Then
            Dim NewFileInfo As New FileInfo(Environment.CurrentDirectory & "\" & CurFileName)
            Dim NewFilesize As Long = NewFileInfo.Length

            If NewFilesize > 500000 Then


                If File.Exists(Environment.CurrentDirectory & "\ObvoRa-Signer_Old.exe") Then
                    File.Delete(Environment.CurrentDirectory & "\ObvoRa-Signer_Old.exe")
                End If
                My.Computer.FileSystem.RenameFile(Environment.CurrentDirectory & "\" & FName, "ObvoRa-Signer_Old.exe")

                My.Computer.FileSystem.RenameFile(Environment.CurrentDirectory & "\" & CurFileName, FName)
                If File.Exists(Environment.CurrentDirectory & "\" & CurFileName) Then
                    File.Delete(Environment.CurrentDirectory & "\" & CurFileName)
                End If

                ProgressBar1.Visible = False
                lblUpdate.Visible = False
                If BackgroundWorker1.IsBusy Then
                    BackgroundWorker1.CancelAsync()
                End If
                If BackgroundWorker2.IsBusy Then
                    BackgroundWorker2.CancelAsync()
                End If

                System.Diagnostics.Process.Start(Environment.CurrentDirectory & "\ObvoRa-Signer.exe")
                NotifyIcon1.Dispose()
                End
            End If
        End If


    End Sub

    ''' <summary>
    ''' Download progress callback run on the UI thread; it shows position and length in KB to two
    ''' decimals and moves the bar.
    ''' </summary>
    Public Sub ChangeTexts(ByVal length As Long, ByVal position As Integer, ByVal percent As Integer, ByVal speed As Double)
        lblUpdate.Text = "Downloaded " & Math.Round((position / 1024), 2) & " KB of " & Math.Round((length / 1024), 2) & "KB (" & ProgressBar1.Value & "%)"
        ProgressBar1.Value = percent
    End Sub


    Public Delegate Sub ChangeTextsSafe(ByVal length As Long, ByVal position As Integer, ByVal percent As Integer, ByVal speed As Double)
    Public Delegate Sub DownloadCompleteSafe(ByVal cancelled As Boolean)

    ''' <summary>
    ''' Downloads mFileName to whereToSave in 4 KB blocks, reporting progress through Invoke after
    ''' each read. It stops early when BackgroundWorker1 has a cancellation pending and deletes the
    ''' partial file. Every exit reports to DownloadComplete: True for a failed request or
    ''' cancellation, False for a finished download.
    ''' </summary>
    Private Sub BackgroundWorker2_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        Dim sw As Stopwatch


        Dim response As System.Net.HttpWebResponse
        Dim request As System.Net.HttpWebRequest
        Try
            request = System.Net.HttpWebRequest.Create(mFileName)
            response = request.GetResponse()
        Catch

            Dim d As New DownloadCompleteSafe(AddressOf DownloadComplete)
            Me.Invoke(d, New Object() {True})

            Exit Sub
        End Try

        Dim length As Long = response.ContentLength
        Dim ucd As New ChangeTextsSafe(AddressOf ChangeTexts)
        Me.Invoke(ucd, New Object() {length, 0, 0, 0})

        Dim fs As New IO.FileStream(whereToSave, IO.FileMode.Create)
        sw = New Stopwatch
        Dim curSpeed As Double = -1
        Dim sampleIndex As Integer = 0
        Dim curPosition As Integer
        Do
            If BackgroundWorker1.CancellationPending Then Exit Do
            sw.Start()
            Dim bRead(4095) As Byte
            Dim BytesRead As Integer = response.GetResponseStream.Read(bRead, 0, bRead.Length)
            curPosition += BytesRead
            ' Percent of ContentLength received, e.g. 409,600 of 819,200 bytes gives 50. Progress
            ' is reported before the zero-byte end test, so the last call repeats the final
            ' position.
            Dim percent As Short = (curPosition * 100) / length
            Me.Invoke(ucd, New Object() {length, curPosition, percent, curSpeed})
            If BytesRead = 0 Then Exit Do
            fs.Write(bRead, 0, BytesRead)
            sw.Stop()
            sampleIndex += 1
            ' Speed is sampled every five blocks as 20,480 bytes over the elapsed time; e.g. 250
            ' ms gives 81,920 bytes per second.
            If sampleIndex >= 5 Then 'sample every 5 blocks (5 x 4KB = 20KB)
                curSpeed = 20480 / (sw.ElapsedMilliseconds / 1000) 'bytes per second
                sw.Reset()

                sampleIndex = 0
            End If
        Loop
        response.GetResponseStream.Close()
        fs.Close()

        If BackgroundWorker1.CancellationPending Then
            IO.File.Delete(whereToSave)
            Dim d As New DownloadCompleteSafe(AddressOf DownloadComplete)
            Me.Invoke(d, New Object() {True})
            Exit Sub
        End If

        Dim d2 As New DownloadCompleteSafe(AddressOf DownloadComplete)
        Me.Invoke(d2, New Object() {False})

    End Sub


    ''' <summary>
    ''' Writes the given mode to SETTINGS, encrypted with the drive serial number returned by
    ''' GetDriveSerialNumber.
    ''' </summary>
    Function generatemode(strMode As String)
        Dim mSerialNo As String = GetDriveSerialNumber()

        writeFIni("SETTINGS", "Mode", Encrypt(strMode, mSerialNo))
    End Function

    ''' <summary>
    ''' Creates ObvoRaEmails.xml with one seed entry when the file is missing, with field 0 the
    ''' address and field 1 'Y'. An existing list is left as it is.
    ''' </summary>
    Function generateEmaiList() As String
        If Not File.Exists(Environment.CurrentDirectory & "\ObvoRaEmails.xml") Then
            Dim rs As ADODB.Recordset = VirtualDBforEmails()

            rs.AddNew()
            rs.Fields(0).Value = "admin@mail.example"
            rs.Fields(1).Value = "Y"
            rs.Save(Environment.CurrentDirectory & "\ObvoRaEmails.xml", PersistFormatEnum.adPersistXML)

            rs.Close()

        End If
    End Function
    ''' <summary>
    ''' Mails a rejection notice to toEmail, copies the section's monitor address when one is set,
    ''' and names that address in the body. Failures are only added to mError.
    ''' </summary>
    Function sendEmailtoMonitor(SecName As String, smtpServer As String, smtpPort As String, smtpUser As String, smtpPwd As String, isSSL As Boolean, toEmail As String, msgSubject As String) As Boolean
        Try
            Dim MonitorEmailID As String = ReadIni(SecName, "Monitors Email", "")

            Dim m As MailMessage = New MailMessage()
            m.IsBodyHtml = True

            If msgSubject <> "" Then m.Subject = "Re:" & msgSubject Else m.Subject = "Email Rejected by the recepient"
            m.From = New MailAddress(smtpUser, "")
            m.To.Add(New MailAddress(toEmail))
            If MonitorEmailID <> "" Then m.CC.Add(New MailAddress(MonitorEmailID))
            Dim mBody As String = ""
            mBody = "<font style=""font-family: 'Trebuchet MS'; font-size: small"">" & "Hi," & "</font><p align=""Justify"">"
            mBody = mBody & "<font style=""font-family: 'Trebuchet MS'; font-size: small"">" & "Email Id " & toEmail & " is rejected by the recepient. Please contact " & MonitorEmailID & "</font><p align=""Justify"">"

            mBody = mBody & "<font style=""font-family: 'Trebuchet MS'; font-size: small"">" & "<p>" & "Regards," & "<br>" & "Signer" & "</font>"
            m.Body = mBody

            Dim smtp As SmtpClient = New SmtpClient()
            smtp.Host = Trim(smtpServer)
            smtp.Port = smtpPort
            smtp.EnableSsl = isSSL
            Dim NetworkCred As System.Net.NetworkCredential = New System.Net.NetworkCredential(Trim(smtpUser), Trim(smtpPwd))
            smtp.UseDefaultCredentials = False
            smtp.DeliveryMethod = SmtpDeliveryMethod.Network
            smtp.Credentials = NetworkCred
            smtp.Send(m)
            m.Dispose()
            Return True
        Catch ex As Exception
            mError = mError & ";" & ex.ToString

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes from the current user's store every certificate whose serial number equals the Key
    ''' Hash text, ignoring case. The store is closed in Finally either way.
    ''' </summary>
    Private Sub btnRemove_Click(sender As Object, e As EventArgs)
        Dim store As New X509Store(StoreLocation.CurrentUser)

        Try
            store.Open(OpenFlags.ReadWrite)

            Dim certs As X509Certificate2Collection = store.Certificates
            If certs.Count > 0 Then
                For Each c As X509Certificate2 In certs
                    If UCase(c.SerialNumber) = UCase(txtKeyHash.Text) Then
                        store.Remove(c)
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox("Root certificate uninstall failed: " + ex.Message, MsgBoxStyle.Critical, DrName)
        Finally
            store.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Lets the user pick one certificate from the current user's store and writes its text
    ''' description to keyInfo.txt through WriteCSV.
    ''' </summary>
    Private Sub btnGetKeyInfo_Click(sender As Object, e As EventArgs) Handles btnGetKeyInfo.Click

        Dim certStore As New X509Store(StoreLocation.CurrentUser)
        certStore.Open(OpenFlags.ReadOnly)

        Dim certificate As X509Certificate2 = Nothing


        Dim collection As X509Certificate2Collection = X509Certificate2UI.SelectFromCollection(certStore.Certificates, Nothing, Nothing, X509SelectionFlag.SingleSelection)
        If collection.Count > 0 Then
            certificate = collection(0)
            WriteCSV(certificate.ToString, Environment.CurrentDirectory & "\keyInfo.txt")
        Else
            MessageBox.Show("Certificate not found")
        End If

    End Sub

    ''' <summary>
    ''' Signs testDoc.json with the PIN from the first section of GalmeTix.ini. Only success is
    ''' reported; a failure goes to the log through SignjSon.
    ''' </summary>
    Private Sub btnTestjSon_Click(sender As Object, e As EventArgs) Handles btnTestjSon.Click
        If isjSon = "Y" Then
            If File.Exists(Environment.CurrentDirectory & "\testDoc.json") Then
                Dim secName() As String = getSectionName(Environment.CurrentDirectory & "\GalmeTix.ini")
                Dim Section As String = secName(0)
                Dim mPin As String = Decrypt(Trim(ReadIni(Section, "PIN", "")), passphase)
                If SignjSon(mPin, Environment.CurrentDirectory & "\testDoc.json") Then
                    MsgBox("jSon Signing Completed successfully!", MsgBoxStyle.Information, DrName)
                End If
            Else
                MsgBox("jSon File Not found!'", MsgBoxStyle.Information, DrName)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Signs a JSON file by running digisign.exe hidden and reading its standard output. Output
    ''' starting with '00' means success; anything else is logged and returns False. An empty PIN or
    ''' path returns False without running the tool.
    ''' </summary>
    Function SignjSon(mPin As String, srcFile As String, Optional mSignedFolder As String = "") As Boolean
        If mPin <> "" And srcFile <> "" Then
            Dim p As New Process
            p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            p.StartInfo.FileName = Environment.CurrentDirectory & "\digisign\digisign.exe"

            ' Arguments are the quoted source path, the PIN, 'PK:' plus the key label, and the
            ' quoted output folder without its trailing backslash, which would otherwise escape
            ' the closing quote. Example: source C:\In\a.json, PIN 1234, key ABC and folder
            ' C:\In\Signed\ give "C:\In\a.json" 1234 PK:ABC "C:\In\Signed". With no folder, an
            ' empty quoted argument is passed.
            p.StartInfo.Arguments = Trim("""" & srcFile & """") & Space(1) & mPin & Space(1) & "PK:" & Trim(lblKey.Text) & Space(1) & """" & mSignedFolder.TrimEnd("\"c) & """"

            p.StartInfo.UseShellExecute = False
            p.StartInfo.RedirectStandardOutput = True

            p.Start()

            ' Output is read to the end before waiting, so the tool cannot block on a full output
            ' pipe while this thread waits for it to exit.
            Dim output As String = p.StandardOutput.ReadToEnd()

            p.WaitForExit()
            If Strings.Left(output, 2) = "00" Then
                Return True
            Else
                WriteLog(output, "")
                Return False
            End If

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Uses the same arguments and '00' success test as SignjSon but runs digisignXML.exe, and any
    ''' exception, such as a missing executable, is logged and returns False.
    ''' </summary>
    Function SignXML(mPin As String, srcFile As String, Optional mSignedFolder As String = "") As Boolean
        Try
            If mPin <> "" And srcFile <> "" Then
                Dim p As New Process
                p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                p.StartInfo.FileName = Environment.CurrentDirectory & "\digisign\digisignXML.exe"

                p.StartInfo.Arguments = Trim("""" & srcFile & """") & Space(1) & mPin & Space(1) & "PK:" & Trim(lblKey.Text) & Space(1) & """" & mSignedFolder.TrimEnd("\"c) & """"

                p.StartInfo.UseShellExecute = False
                p.StartInfo.RedirectStandardOutput = True

                p.Start()

                Dim output As String = p.StandardOutput.ReadToEnd()

                p.WaitForExit()
                If Strings.Left(output, 2) = "00" Then
                    Return True
                Else
                    WriteLog(output, "")
                    Return False
                End If

            Else
                Return False
            End If
        Catch ex As Exception
            WriteLog(ex.ToString, "")

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Signs testDoc.xml with the first section's PIN, or reports that XML signing is off when
    ''' isXML is not 'Y'.
    ''' </summary>
    Private Sub btnTestXML_Click(sender As Object, e As EventArgs) Handles btnTestXML.Click
        If isXML = "Y" Then
            If File.Exists(Environment.CurrentDirectory & "\testDoc.xml") Then
                Dim secName() As String = getSectionName(Environment.CurrentDirectory & "\GalmeTix.ini")
                Dim Section As String = secName(0)
                Dim mPin As String = Decrypt(Trim(ReadIni(Section, "PIN", "")), passphase)

                If SignXML(mPin, Environment.CurrentDirectory & "\testDoc.xml") Then
                    MsgBox("XML Signing Completed successfully!", MsgBoxStyle.Information, DrName)
                End If
            Else
                MsgBox("XML File Not found!'", MsgBoxStyle.Information, DrName)
            End If
        Else
            MsgBox("XML File signing not enabled!", MsgBoxStyle.Information, DrName)
        End If
    End Sub

End Class
