Imports System.IO
Imports System.Net

' Brings the program's DLLs up to date: the update server lists them at GetObvoRaDlls.asp, one relative path a line.
Public Class frmUpdateDll
    ''' <summary>
    ''' When the form is first shown, it fetches the list from frmMain.mURL and downloads each
    ''' listed file under the current directory, one at a time. The form closes whether the loop
    ''' finishes or fails.
    ''' </summary>
    Private Sub frmUpdateDll_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim mURL As String = frmMain.mURL
        Try
            Dim webClient As New WebClient
            ' Splitting on both CR and LF and dropping empty entries accepts CRLF, LF or CR lists
            ' alike, so blank lines cause no download.
            Dim Files() As String = webClient.DownloadString(mURL & "GetObvoRaDlls.asp").Split(New Char() {vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            ProgressBar1.Maximum = Files.Count
            For Each FileName As String In Files
                FileName = Trim(FileName)
                lblFile.Text = "Downloading " & FileName
                ' DoEvents lets the label and progress bar repaint between the blocking downloads
                ' on the UI thread.
                Application.DoEvents()
                Dim Target As String = Environment.CurrentDirectory & "\" & FileName
                Directory.CreateDirectory(Path.GetDirectoryName(Target))
                ' Backslashes in a listed path become slashes in the URL, while the local target
                ' keeps them.
                webClient.DownloadFile(mURL & FileName.Replace("\", "/"), Target)
                ProgressBar1.Value += 1
            Next
        Catch ex As Exception
            ' The first failure ends the whole list, and it is logged only when isLog is set.
            If isLog Then
                WriteLog("DLL update: " & ex.Message, "")
            End If
        End Try
        Me.Close()
    End Sub
End Class
