' The module's INI files, cipher and trial check, as the forms use them.
Public Class ModuleTests
    <Fact>
    Public Sub Ini_KeepsEachKeyInItsSection()
        ' A fresh folder makes GalmeTix.ini absent, so the empty result checks the missing-file
        ' case.
        NewAppFolder()
        Assert.Empty(getSectionName(Path.Combine(Environment.CurrentDirectory, "GalmeTix.ini")))
        writeIni("CO1", "Folder", "/in/")
        writeIni("CO2", "Folder", "/other/")
        writeIni("CO1", "PIN", "a=b")
        ' The lower-case section and key reach the CO1 Folder line and rewrite it in lower case.
        writeIni("co1", "folder", "/changed/")
        Assert.Equal({"CO1", "CO2"}, getSectionName(Path.Combine(Environment.CurrentDirectory, "GalmeTix.ini")))
        Assert.Equal("/changed/", ReadIni("CO1", "Folder", ""))
        Assert.Equal("a=b", ReadIni("CO1", "PIN", ""))
        Assert.Equal("/other/", ReadIni("CO2", "Folder", ""))
        ' A missing key in an existing section gives the default.
        Assert.Equal("Thumpprint", ReadIni("CO2", "Signing Mode", "Thumpprint"))
        Assert.Equal("none", ReadIni("CO3", "Folder", "none"))
        ' PIN was inserted after CO1's last key and before [CO2], not appended at the end.
        Assert.Equal({"[CO1]", "folder=/changed/", "PIN=a=b", "[CO2]", "Folder=/other/"}, File.ReadAllLines("GalmeTix.ini"))
        writeFIni("SETTINGS", "CREATE LOG", "Y")
        Assert.Equal("Y", ReadFIni("SETTINGS", "CREATE LOG", ""))
        ' The two INI files are separate, so a key written with writeFIni is absent from
        ' GalmeTix.ini.
        Assert.Equal("", ReadIni("SETTINGS", "CREATE LOG", ""))
    End Sub

    <Fact>
    Public Sub Cipher_GivesTheTextBackOnlyWithItsKey()
        Dim sealed As String = Encrypt("1234", passphase)
        Assert.NotEqual("1234", sealed)
        Assert.Equal("1234", Decrypt(sealed, passphase))
        ' Decrypting with a different key gives "", not garbled text.
        Assert.Equal("", Decrypt(sealed, UniqueNo))
        Assert.Equal("", Decrypt("", passphase))
        Assert.Equal("", Decrypt("not base64!", passphase))
        Assert.Equal(GetDriveSerialNumber(), UniqueNo)
        Assert.NotEqual("", UniqueNo)
    End Sub

    <Fact>
    Public Sub Trial_RunsOnItsFirstDay()
        NewAppFolder()
        ' A fresh process is well under one day old, so chkTrial passes.
        Assert.Equal("", chkTrial())
    End Sub
End Class
