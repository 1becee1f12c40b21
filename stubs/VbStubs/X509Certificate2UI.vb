' Stand-in for X509Certificate2UI of System.Security.dll, whose SelectFromCollection throws NotImplementedException
' under Mono: a small dialog that lists the collection's certificates and returns the one chosen (empty when cancelled).
Imports System.Windows.Forms

Namespace System.Security.Cryptography.X509Certificates
    Public Enum X509SelectionFlag
        SingleSelection = 0
    End Enum

    Public NotInheritable Class X509Certificate2UI
        ''' <summary>
        ''' The message and selectionFlag arguments are unused here: the prompt text is never shown
        ''' and only one certificate can be picked.
        ''' </summary>
        Public Shared Function SelectFromCollection(certificates As X509Certificate2Collection, title As String, message As String, selectionFlag As X509SelectionFlag) As X509Certificate2Collection
            Dim chosen As New X509Certificate2Collection()
            Using dialog As New Form(), list As New ListBox(), ok As New Button(), cancel As New Button()
                dialog.Text = If(title, "Select a certificate")
                dialog.ClientSize = New Drawing.Size(520, 260)
                dialog.StartPosition = FormStartPosition.CenterScreen
                list.SetBounds(10, 10, 500, 200)
                For Each certificate As X509Certificate2 In certificates
                    list.Items.Add(certificate.GetNameInfo(X509NameType.SimpleName, False) & "  (" & certificate.Thumbprint & ")")
                Next
                If list.Items.Count > 0 Then list.SelectedIndex = 0
                ok.Text = "OK"
                ok.DialogResult = DialogResult.OK
                ok.SetBounds(350, 222, 75, 26)
                cancel.Text = "Cancel"
                cancel.DialogResult = DialogResult.Cancel
                cancel.SetBounds(435, 222, 75, 26)
                dialog.Controls.AddRange(New Control() {list, ok, cancel})
                dialog.AcceptButton = ok
                dialog.CancelButton = cancel
                If dialog.ShowDialog() = DialogResult.OK AndAlso list.SelectedIndex >= 0 Then chosen.Add(certificates(list.SelectedIndex))
            End Using
            Return chosen
        End Function
    End Class
End Namespace
