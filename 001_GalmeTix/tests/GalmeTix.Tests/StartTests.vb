' G1 start, G2 configure, G11 file types, G14 log, G15 escape.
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
                  Assert.Equal({"Configure", "Show", "Stop", "Exit"}, main.ContextMenuStrip1.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text.Replace("&", "")).ToArray())
                  Assert.Equal("N", Settings("isPDF"))
                  Assert.Equal("N", ReadFIni("SETTINGS", "CREATE LOG", ""))
                  Assert.False(main.btnTest.Enabled)
                  StopMain(main)
              End Sub)
    End Sub
End Class
