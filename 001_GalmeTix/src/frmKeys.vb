''' <summary>
''' Lets the user choose PDF, JSON and XML output, storing each choice encrypted with UniqueNo under
''' the SETTINGS section of the INI file. The save button's caption doubles as an unsaved-changes
''' flag: it shows OK after loading or saving and switches to Save after an edit.
''' </summary>
Public Class frmKeys
    Public VolSerialNo As String = ""
    Private Sub frmKeys_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        Else
            ' Any key but Escape counts as an edit.
            btnSave.Text = "&Save"
        End If
    End Sub

    Private Sub chkTypes_CheckedChanged(sender As Object, e As EventArgs) Handles chkPDF.CheckedChanged, chkjSon.CheckedChanged, chkXML.CheckedChanged
        btnSave.Text = "&Save"
    End Sub

    Private Sub frmKeys_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim dSettings As String
        dSettings = Decrypt(ReadFIni("SETTINGS", "isPDF", ""), UniqueNo)
        ' Only a decrypted "P" checks the box; any other value, including the "N" written when
        ' unchecked, clears it.
        If dSettings = "P" Then
            chkPDF.Checked = True
        Else
            chkPDF.Checked = False
        End If

        dSettings = Decrypt(ReadFIni("SETTINGS", "isJson", ""), UniqueNo)
        If dSettings = "J" Then
            chkjSon.Checked = True
        Else
            chkjSon.Checked = False
        End If

        dSettings = Decrypt(ReadFIni("SETTINGS", "isXML", ""), UniqueNo)
        If dSettings = "X" Then
            chkXML.Checked = True
        Else
            chkXML.Checked = False
        End If

        ' Set last because checking the boxes above fires chkTypes_CheckedChanged, which would
        ' leave the caption at Save.
        btnSave.Text = "&OK"
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' A Save caption writes all three keys, then resets to OK; an OK caption just closes.
        If btnSave.Text = "&Save" Then
            If chkPDF.Checked = True Then
                Call writeFIni("SETTINGS", "isPDF", Encrypt("P", UniqueNo))
            Else
                Call writeFIni("SETTINGS", "isPDF", Encrypt("N", UniqueNo))

            End If
            If chkjSon.Checked = True Then
                Call writeFIni("SETTINGS", "isJson", Encrypt("J", UniqueNo))
            Else
                Call writeFIni("SETTINGS", "isJson", Encrypt("N", UniqueNo))
            End If

            If chkXML.Checked = True Then
                Call writeFIni("SETTINGS", "isXML", Encrypt("X", UniqueNo))
            Else
                Call writeFIni("SETTINGS", "isXML", Encrypt("N", UniqueNo))
            End If
            btnSave.Text = "&OK"
        Else
            Me.Close()
        End If
    End Sub
End Class
