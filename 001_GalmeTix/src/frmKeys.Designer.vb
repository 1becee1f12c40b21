<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKeys
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmKeys))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkXML = New System.Windows.Forms.CheckBox()
        Me.chkjSon = New System.Windows.Forms.CheckBox()
        Me.chkPDF = New System.Windows.Forms.CheckBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkXML)
        Me.GroupBox1.Controls.Add(Me.chkjSon)
        Me.GroupBox1.Controls.Add(Me.chkPDF)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(158, 143)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Select file types"
        '
        'chkXML
        '
        Me.chkXML.AutoSize = True
        Me.chkXML.Location = New System.Drawing.Point(41, 86)
        Me.chkXML.Name = "chkXML"
        Me.chkXML.Size = New System.Drawing.Size(91, 21)
        Me.chkXML.TabIndex = 2
        Me.chkXML.Text = "XML Files"
        Me.chkXML.UseVisualStyleBackColor = True
        '
        'chkjSon
        '
        Me.chkjSon.AutoSize = True
        Me.chkjSon.Location = New System.Drawing.Point(41, 59)
        Me.chkjSon.Name = "chkjSon"
        Me.chkjSon.Size = New System.Drawing.Size(91, 21)
        Me.chkjSon.TabIndex = 1
        Me.chkjSon.Text = "jSon Files"
        Me.chkjSon.UseVisualStyleBackColor = True
        '
        'chkPDF
        '
        Me.chkPDF.AutoSize = True
        Me.chkPDF.Location = New System.Drawing.Point(41, 32)
        Me.chkPDF.Name = "chkPDF"
        Me.chkPDF.Size = New System.Drawing.Size(90, 21)
        Me.chkPDF.TabIndex = 0
        Me.chkPDF.Text = "PDF Files"
        Me.chkPDF.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(54, 153)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "&Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'frmKeys
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(181, 185)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmKeys"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add file types"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents chkXML As CheckBox
    Friend WithEvents chkjSon As CheckBox
    Friend WithEvents chkPDF As CheckBox
    Friend WithEvents btnSave As Button
End Class
