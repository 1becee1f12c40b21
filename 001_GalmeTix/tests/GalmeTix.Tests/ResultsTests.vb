' Results and export; the recordsets that hold the results and the allowed senders.
Public Class ResultsTests
    ''' <summary>
    ''' Every field except Error is filled, so Error exports as an empty column.
    ''' </summary>
    Private Shared Sub AddRecord(rs As ADODB.Recordset, eMail As String, received As DateTime, resultCode As String)
        rs.AddNew()
        rs.Fields("eMail").Value = eMail
        rs.Fields("Received").Value = received
        rs.Fields("RCVFileNames").Value = "a.pdf;"
        rs.Fields("SendFileNames").Value = "aSigned.pdf;"
        rs.Fields("ResultCode").Value = resultCode
        rs.Fields("FolderName").Value = "folder"
        rs.Update()
    End Sub

    <Fact>
    Public Sub Export_FillsTheGridNewestFirstAndWritesTheCsv()
        NewAppFolder()
        Dim rs As ADODB.Recordset = VirtualDB()
        ' The older record is added first, so the grid's newest-first order comes from the form's
        ' sorting, not from insertion order.
        AddRecord(rs, "old@mail.example", New DateTime(2026, 12, 9, 10, 0, 0), "0")
        AddRecord(rs, "new@mail.example", New DateTime(2026, 12, 10, 9, 0, 0), "2")
        ' The records are saved as ADO XML to ObvoRa.fbt, the file the results panel reads.
        rs.Save(Path.Combine(Environment.CurrentDirectory, "ObvoRa.fbt"), ADODB.PersistFormatEnum.adPersistXML)
        rs.Close()
        RunUi(Sub()
                  Dim main As frmMain = StartMain()
                  main.ShowToolStripMenuItem.PerformClick()
                  Assert.True(main.PanelReadEmails.Visible)
                  Assert.True(main.btnExport.Visible)
                  ' Mono has no shell to open the CSV with: the click ends in its Win32Exception after writing it
                  Record.Exception(Sub() main.btnExport.PerformClick())
                  Assert.Equal(2, main.DGResult.Rows.Count)
                  Assert.Equal("new@mail.example", main.DGResult(0, 0).Value)
                  StopMain(main)
              End Sub)
        ' The CSV is written to Temp\data.csv under the current directory.
        Dim csv() As String = File.ReadAllLines(Path.Combine("Temp", "data.csv"))
        ' The header renames RCVFileNames and ResultCode, and each line ends with a comma.
        Assert.Equal("eMail,Received,FileNames,SendFileNames,Result Code,Error,FolderName,", csv(0))
        Assert.StartsWith("new@mail.example,", csv(1))
        ' The empty Error field appears between the result code "2" and "folder".
        Assert.EndsWith(",a.pdf;,aSigned.pdf;,2,,folder,", csv(1))
        Assert.StartsWith("old@mail.example,", csv(2))
        ' The file holds the header plus one line per record.
        Assert.Equal(3, csv.Length)
    End Sub

    <Fact>
    Public Sub AllowedSenders_FilterKeepsOnlyActiveSenders()
        NewAppFolder()
        Dim list As ADODB.Recordset = VirtualDBforEmails()
        ' The apostrophe in o'brien checks the quote doubling in the filter.
        For Each sender In {"on@mail.example|Y", "off@mail.example|N", "o'brien@mail.example|Y"}
            list.AddNew()
            list.Fields(0).Value = sender.Split("|"c)(0)
            list.Fields(1).Value = sender.Split("|"c)(1)
        Next
        ' A pending new row is committed by the next AddNew, and this Update commits the last one.
        list.Update()
        list.Save(Path.Combine(Environment.CurrentDirectory, "ObvoRaEmails.xml"), ADODB.PersistFormatEnum.adPersistXML)

        Dim rsEmails As New ADODB.Recordset
        rsEmails.Open(Path.Combine(Environment.CurrentDirectory, "ObvoRaEmails.xml"))
        For Each sender In {"on@mail.example|False", "off@mail.example|True", "none@mail.example|True", "o'brien@mail.example|False"}
            Dim eMailId As String = sender.Split("|"c)(0)
            ' Replace doubles each quote, so o'brien becomes o''brien inside the filter literal.
            rsEmails.Filter = "eMail='" & Replace(eMailId, "'", "''") & "' and isActive='Y'"
            ' EOF is True when no active row matches: off@ is inactive and none@ is absent.
            Assert.Equal(CBool(sender.Split("|"c)(1)), rsEmails.EOF)
        Next
        ' Clearing the filter shows all three rows, so three MoveNext calls pass the last one.
        rsEmails.Filter = ""
        rsEmails.MoveNext()
        rsEmails.MoveNext()
        rsEmails.MoveNext()
        Assert.True(rsEmails.EOF)
    End Sub
End Class
