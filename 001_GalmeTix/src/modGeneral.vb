Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text

' What the forms share: the INI files, the cipher, the machine key, the log, the licence and trial checks.
Module modGeneral
    ''' <summary>
    ''' This is the key Encrypt and Decrypt use for each section's PIN and password.
    ''' </summary>
    Public passphase As String = "ObvoRa#Signer@PassPhase"
    Public DrName As String = "ObvoRa - Signer"
    Public isLog As Boolean = False
    ''' <summary>
    ''' Setting isStopped to True is how the tests make the main form's worker stop.
    ''' </summary>
    Public isStopped As Boolean = False
    Public isStoppedReason As String = ""
    ' The update and licence server (host[:port]); set by the FileURL entry of ObvoRa.ini.
    Public FileURL As String = ReadFIni("SETTINGS", "FileURL", "")
    ''' <summary>
    ''' This is computed once when the module loads and is the key for the licence and file-type
    ''' settings in ObvoRa.ini.
    ''' </summary>
    Public UniqueNo As String = GetDriveSerialNumber()
    ' Without a licence key the program runs as a trial.
    Public isTrial As Boolean = (Decrypt(ReadFIni("SETTINGS", "Co_Code", ""), UniqueNo) = "")
    ''' <summary>
    ''' This lock serialises WriteLog appends coming from both the worker and the UI thread.
    ''' </summary>
    Private ReadOnly LogLock As New Object

    ''' <summary>
    ''' Both INI files are resolved against the current directory, not the program's folder, so
    ''' changing the directory changes which files are read.
    ''' </summary>
    Public Function ReadIni(Section As String, Key As String, DefaultValue As String) As String
        Return ReadIniFile(Environment.CurrentDirectory & "\GalmeTix.ini", Section, Key, DefaultValue)
    End Function

    Public Sub writeIni(Section As String, Key As String, Value As String)
        WriteIniFile(Environment.CurrentDirectory & "\GalmeTix.ini", Section, Key, Value)
    End Sub

    Public Function ReadFIni(Section As String, Key As String, DefaultValue As String) As String
        Return ReadIniFile(Environment.CurrentDirectory & "\ObvoRa.ini", Section, Key, DefaultValue)
    End Function

    Public Sub writeFIni(Section As String, Key As String, Value As String)
        WriteIniFile(Environment.CurrentDirectory & "\ObvoRa.ini", Section, Key, Value)
    End Sub

    ''' <summary>
    ''' Lists bracketed section names in file order, and gives an empty array when the file is
    ''' missing.
    ''' </summary>
    Public Function getSectionName(FileName As String) As String()
        Dim Sections As New List(Of String)
        If File.Exists(FileName) Then
            For Each Line As String In File.ReadAllLines(FileName)
                Line = Trim(Line)
                If Line.StartsWith("[") AndAlso Line.EndsWith("]") Then Sections.Add(Line.Substring(1, Line.Length - 2))
            Next
        End If
        Return Sections.ToArray
    End Function

    ' Index of the key's line in the section, or -1; SectionEnd is where a new key of the section goes.
    Private Function FindIniKey(Lines As List(Of String), Section As String, Key As String, ByRef SectionEnd As Integer) As Integer
        ' Sections and keys match without regard to case, and only the first match of the key in
        ' the section is returned.
        Dim inSection As Boolean = False
        SectionEnd = -1
        For i As Integer = 0 To Lines.Count - 1
            Dim Line As String = Trim(Lines(i))
            If Line.StartsWith("[") AndAlso Line.EndsWith("]") Then
                inSection = String.Equals(Line.Substring(1, Line.Length - 2), Section, StringComparison.OrdinalIgnoreCase)
                ' A repeated section header moves SectionEnd to just after that header, so a later
                ' copy of the section wins.
                If inSection Then SectionEnd = i + 1
            ElseIf inSection Then
                Dim eq As Integer = Line.IndexOf("=")
                ' Requiring eq > 0 means a line that starts with "=" never matches a key.
                If eq > 0 AndAlso String.Equals(Trim(Line.Substring(0, eq)), Key, StringComparison.OrdinalIgnoreCase) Then Return i
                ' SectionEnd follows the section's last non-blank line, so a new key goes before
                ' any blank lines and the next section's header.
                If Line <> "" Then SectionEnd = i + 1
            End If
        Next
        Return -1
    End Function

    Private Function ReadIniFile(FileName As String, Section As String, Key As String, DefaultValue As String) As String
        If Not File.Exists(FileName) Then Return DefaultValue
        Dim Lines As New List(Of String)(File.ReadAllLines(FileName))
        Dim i As Integer = FindIniKey(Lines, Section, Key, 0)
        If i < 0 Then Return DefaultValue
        ' Only the first "=" splits the line, so the line "PIN=a=b" reads as "a=b".
        Return Trim(Lines(i).Substring(Lines(i).IndexOf("=") + 1))
    End Function

    Private Sub WriteIniFile(FileName As String, Section As String, Key As String, Value As String)
        Dim Lines As New List(Of String)
        If File.Exists(FileName) Then Lines.AddRange(File.ReadAllLines(FileName))
        Dim SectionEnd As Integer
        Dim i As Integer = FindIniKey(Lines, Section, Key, SectionEnd)
        If i >= 0 Then
            ' The line is rewritten with the key exactly as the caller spelled it, so writing
            ' "folder" replaces a line that read "Folder".
            Lines(i) = Key & "=" & Value
        ElseIf SectionEnd >= 0 Then
            Lines.Insert(SectionEnd, Key & "=" & Value)
        Else
            ' When the section is not found, it is added at the end of the file together with its
            ' first key.
            Lines.Add("[" & Section & "]")
            Lines.Add(Key & "=" & Value)
        End If
        File.WriteAllLines(FileName, Lines)
    End Sub

    ' AES with a key made from the key string; a random IV leads the Base64 text.
    Public Function Encrypt(Text As String, Key As String) As String
        Using aes As Aes = Aes.Create()
            ' SHA-256 of the key string gives 32 bytes, so AES runs with a 256-bit key whatever
            ' the key string's length.
            aes.Key = New SHA256Managed().ComputeHash(Encoding.UTF8.GetBytes(Key))
            ' A fresh random IV means the same text encrypts to different Base64 on each call.
            aes.GenerateIV()
            Dim Data() As Byte = Encoding.UTF8.GetBytes(Text)
            Dim Cipher() As Byte = aes.CreateEncryptor().TransformFinalBlock(Data, 0, Data.Length)
            ' The 16-byte IV comes first, followed by the ciphertext, all in one Base64 string.
            Return Convert.ToBase64String(aes.IV.Concat(Cipher).ToArray)
        End Using
    End Function

    ' Gives "" for an empty text, or one that this key did not encrypt.
    Public Function Decrypt(Text As String, Key As String) As String
        Try
            If Text = "" Then Return ""
            Dim Data() As Byte = Convert.FromBase64String(Text)
            Using aes As Aes = Aes.Create()
                aes.Key = New SHA256Managed().ComputeHash(Encoding.UTF8.GetBytes(Key))
                ' The first 16 bytes are the IV, and the rest from offset 16 is the ciphertext.
                aes.IV = Data.Take(16).ToArray
                Return Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(Data, 16, Data.Length - 16))
            End Using
        Catch ex As Exception
            ' Any exception, such as bad Base64, a text that is too short, or a padding error from
            ' a wrong key, gives "".
            Return ""
        End Try
    End Function

    ' The volume serial number of the program's drive.
    Public Function GetDriveSerialNumber() As String
        ' Uses the late-bound FileSystemObject, asking for the drive that holds
        ' Application.StartupPath.
        Dim fso As Object = CreateObject("Scripting.FileSystemObject")
        Return fso.GetDrive(fso.GetDriveName(Application.StartupPath)).SerialNumber.ToString
    End Function

    Public Sub WriteLog(Text As String, FileName As String)
        ' An empty FileName sends the line to ObvoRa.log in the current directory.
        If FileName = "" Then FileName = Environment.CurrentDirectory & "\ObvoRa.log"
        SyncLock LogLock
            ' Each line is a "yyyy-MM-dd HH:mm:ss" timestamp, a space, the text and a CRLF.
            File.AppendAllText(FileName, Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & Text & vbCrLf)
        End SyncLock
    End Sub

    Public Sub WriteCSV(Text As String, FileName As String)
        WriteLog(Text, FileName)
    End Sub

    Public Sub writeFile(Text As String, FileName As String)
        File.WriteAllText(FileName, Text)
    End Sub

    Public Function isInternetConnected() As Boolean
        Return NetworkInformation.NetworkInterface.GetIsNetworkAvailable()
    End Function

    Public Function chkTrial() As String
        ' The day is measured from the current process's start, not from installation, so a trial
        ' process started 25 hours ago gets the message.
        If isTrial AndAlso Now.Subtract(Process.GetCurrentProcess.StartTime).TotalDays >= 1 Then
            Return "You are using trial pack. The trial period is over."
        End If
        Return ""
    End Function

    ' True only when the licence server confirms that the key is active.
    Public Function checkKey() As Boolean
        Try
            Dim Key As String = Decrypt(ReadFIni("SETTINGS", "Co_Code", ""), UniqueNo)
            ' The key is URL-escaped, so any character of the decrypted key survives in the query.
            Dim ret As String = New WebClient().DownloadString("http://" & FileURL & "/focus/ERP/ObvoRa/CheckObvoRaKey.asp?Key=" & Uri.EscapeDataString(Key))
            ' Only the exact reply "Active", ignoring surrounding spaces, passes, and any download
            ' error gives False.
            Return Trim(ret) = "Active"
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function VirtualDB() As ADODB.Recordset
        Dim rs As New ADODB.Recordset
        ' Received is a date field, and every other field is long wide text.
        For Each Name As String In {"eMail", "Received", "RCVFileNames", "SendFileNames", "ResultCode", "Error", "FolderName"}
            rs.Fields.Append(Name, If(Name = "Received", ADODB.DataTypeEnum.adDate, ADODB.DataTypeEnum.adLongVarWChar))
        Next
        ' Opening with no connection gives an in-memory recordset that callers fill and save to a
        ' file.
        rs.Open()
        Return rs
    End Function

    Public Function VirtualDBforEmails() As ADODB.Recordset
        Dim rs As New ADODB.Recordset
        rs.Fields.Append("eMail", ADODB.DataTypeEnum.adVarWChar, 255)
        ' This one-character field holds "Y" or "N", and filters select active senders with
        ' isActive='Y'.
        rs.Fields.Append("isActive", ADODB.DataTypeEnum.adVarWChar, 1)
        rs.Open()
        Return rs
    End Function

    Public Sub DeleteDirectory(Path As String)
        ' The delete is recursive, and a missing path is a no-op.
        If Directory.Exists(Path) Then Directory.Delete(Path, True)
    End Sub
End Module
