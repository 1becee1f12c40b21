' The update, the DLL update at start, the key check: against the update and licence server stand-in.
Public Class UpdateTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, and field initialisers run before the
    ''' constructor body. So each test gets its own app folder, and served is a path inside it
    ''' before the server starts.
    ''' </summary>
    Private ReadOnly dir As String = NewAppFolder()
    Private ReadOnly served As String = Path.Combine(dir, "served")
    ''' <summary>
    ''' Lines the server writes to standard error. They are filled from the output-reading callback,
    ''' so every use locks the list; Asked searches them for GET lines.
    ''' </summary>
    Private ReadOnly requests As New List(Of String)
    Private ReadOnly server As Process

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(served, "digisign"))
        ' Binding to port 0 lets the system pick a free port. The listener is stopped at once so
        ' the Python server can take the same number.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        server = New Process With {.StartInfo = New ProcessStartInfo("python3", """" & Path.Combine(Root, "stubs", "update-server.py") & """ """ & served & """ " & port) With {.UseShellExecute = False, .RedirectStandardError = True}}
        AddHandler server.ErrorDataReceived, Sub(sender, e)
                                                 SyncLock requests
                                                     If e.Data IsNot Nothing Then requests.Add(e.Data)
                                                 End SyncLock
                                             End Sub
        server.Start()
        server.BeginErrorReadLine()
        ' FileURL is set both in the shared variable and in SETTINGS of the ini, so code that
        ' reads either one is pointed at this server.
        FileURL = "127.0.0.1:" & port
        writeFIni("SETTINGS", "FileURL", FileURL)
        ' Polls until the server answers. Any HTTP reply counts, even an error status, which
        ' arrives as a WebException carrying a Response. Only a failure without a response keeps
        ' the loop going.
        Assert.True(Pump(Function()
                             Try
                                 Return New Net.WebClient().DownloadString("http://" & FileURL & "/") IsNot Nothing
                             Catch ex As Net.WebException
                                 Return ex.Response IsNot Nothing
                             End Try
                         End Function, 10))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not server.HasExited Then server.Kill()
        ' pkill -f matches whole command lines, so it ends every process whose arguments contain
        ' this folder's path.
        Process.Start("pkill", "-f """ & dir & """").WaitForExit()
    End Sub

    ''' <summary>
    ''' Counts the logged GET lines for a page under /focus/ERP/ObvoRa/. Contains matches on the
    ''' prefix, so "CheckObvoRaKey.asp?Key=" plus the key also finds a request that carries a query.
    ''' </summary>
    Private Function Asked(name As String) As Integer
        SyncLock requests
            Return requests.Where(Function(r) r.Contains("GET /focus/ERP/ObvoRa/" & name)).Count()
        End SyncLock
    End Function

    <Fact>
    Public Sub Start_BringsTheListedDllsUpToDate()
        ' The list gives one DLL per line, as a relative path with a backslash. After start, the
        ' file under dir/digisign must hold the served content.
        File.WriteAllText(Path.Combine(served, "GetObvoRaDlls.asp"), "digisign\extra.dll" & vbCrLf)
        File.WriteAllText(Path.Combine(served, "digisign", "extra.dll"), "new dll")
        RunUi(Sub() StopMain(StartMain()))
        Assert.Equal("new dll", File.ReadAllText(Path.Combine(dir, "digisign", "extra.dll")))
    End Sub

    <Fact>
    Public Sub Update_KeepsTheProgramWhenTheVersionIsTheSame()
        File.WriteAllText(Path.Combine(served, "GetObvoRaVersion.asp"), "1.0.0.0")
        File.WriteAllText(Path.Combine(served, "ObvoRa-Signer.exe"), New String("x"c, 600000))
        RunUi(Sub()
                  Dim main As frmMain = StartMain()
                  Assert.False(main.lblUpdate.Visible)
                  StopMain(main)
              End Sub)
        Assert.Equal(1, Asked("GetObvoRaVersion.asp"))
        Assert.Equal(0, Asked("ObvoRa-Signer.exe"))
    End Sub

    ' As a user runs it: the installed program finds a newer build, swaps it in, keeps the old one and starts the new.
    <Fact>
    Public Sub Update_SwapsInTheNewBuildAndStartsIt()
        ' The built program is copied into the app folder and later run there as its own mono
        ' process, as an installed copy would be.
        Process.Start("cp", "-r """ & ProgramFolder & "/."" """ & dir & """").WaitForExit()
        writeFIni("SETTINGS", "FileURL", FileURL)
        Dim newBuild As Byte() = IO.File.ReadAllBytes(Path.Combine(dir, "ObvoRa-Signer.exe"))
        ' The new build is the copied executable resized to exactly 600000 bytes, zero-padded if
        ' it is shorter, so its length tells it apart from the old one.
        Array.Resize(newBuild, 600000)
        IO.File.WriteAllBytes(Path.Combine(served, "ObvoRa-Signer.exe"), newBuild)
        IO.File.WriteAllText(Path.Combine(served, "GetObvoRaVersion.asp"), "9.9.9.9")

        Dim start As New ProcessStartInfo("mono", "ObvoRa-Signer.exe") With {.UseShellExecute = False, .WorkingDirectory = dir}
        start.EnvironmentVariables("MONO_PATH") = dir & ":" & Path.Combine(dir, "digisign")
        Process.Start(start)
        ' The swap shows once the old executable has been kept as ObvoRa-Signer_Old.exe.
        Assert.True(Pump(Function() IO.File.Exists(Path.Combine(dir, "ObvoRa-Signer_Old.exe")), 60))
        IO.File.WriteAllText(Path.Combine(served, "GetObvoRaVersion.asp"), "1.0.0.0")
        Assert.True(Pump(Function() Asked("GetObvoRaVersion.asp") = 2, 60))
        Assert.Equal(600000, New FileInfo(Path.Combine(dir, "ObvoRa-Signer.exe")).Length)
        Assert.Equal(New FileInfo(Path.Combine(ProgramFolder, "ObvoRa-Signer.exe")).Length, New FileInfo(Path.Combine(dir, "ObvoRa-Signer_Old.exe")).Length)
    End Sub

    <Fact>
    Public Sub CheckKey_IsFalseWhenTheLicenceServerRefusesOrIsAway()
        ' Co_Code holds the key encrypted with UniqueNo. The request counted below must carry the
        ' key itself.
        writeFIni("SETTINGS", "Co_Code", Encrypt(Key, UniqueNo))
        ' Nothing is placed in served for the key page, so the server refuses it and checkKey must
        ' give False. The request must still have reached the server exactly once.
        Assert.False(checkKey())
        Assert.True(Pump(Function() Asked("CheckObvoRaKey.asp?Key=" & Key) = 1, 10))
        ' The server is killed to cover the other case: with nothing listening, the same check
        ' must also give False.
        If Not server.HasExited Then server.Kill()
        server.WaitForExit()
        Assert.False(checkKey())
    End Sub
End Class
