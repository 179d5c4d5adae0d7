<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LineSelector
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LineSelector))
        Me.okButton = New System.Windows.Forms.Button()
        Me.cancelButton = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pic = New System.Windows.Forms.PictureBox()
        Me.linesList = New System.Windows.Forms.CheckedListBox()
        Me.allButton = New System.Windows.Forms.Button()
        Me.noneButton = New System.Windows.Forms.Button()
        Me.invertButton = New System.Windows.Forms.Button()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'okButton
        '
        Me.okButton.Location = New System.Drawing.Point(139, 263)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 9
        Me.okButton.Text = "OK"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'cancelButton
        '
        Me.cancelButton.Location = New System.Drawing.Point(231, 263)
        Me.cancelButton.Name = "cancelButton"
        Me.cancelButton.Size = New System.Drawing.Size(75, 23)
        Me.cancelButton.TabIndex = 8
        Me.cancelButton.Text = "Cancel"
        Me.cancelButton.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(74, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(293, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Select the feature lines you wish to export from the list below:"
        '
        'pic
        '
        Me.pic.Image = CType(resources.GetObject("pic.Image"), System.Drawing.Image)
        Me.pic.Location = New System.Drawing.Point(10, 11)
        Me.pic.Name = "pic"
        Me.pic.Size = New System.Drawing.Size(58, 41)
        Me.pic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pic.TabIndex = 6
        Me.pic.TabStop = False
        '
        'linesList
        '
        Me.linesList.FormattingEnabled = True
        Me.linesList.Location = New System.Drawing.Point(10, 58)
        Me.linesList.Name = "linesList"
        Me.linesList.Size = New System.Drawing.Size(350, 199)
        Me.linesList.TabIndex = 10
        '
        'allButton
        '
        Me.allButton.Location = New System.Drawing.Point(366, 58)
        Me.allButton.Name = "allButton"
        Me.allButton.Size = New System.Drawing.Size(75, 23)
        Me.allButton.TabIndex = 11
        Me.allButton.Text = "All"
        Me.allButton.UseVisualStyleBackColor = True
        '
        'noneButton
        '
        Me.noneButton.Location = New System.Drawing.Point(366, 87)
        Me.noneButton.Name = "noneButton"
        Me.noneButton.Size = New System.Drawing.Size(75, 23)
        Me.noneButton.TabIndex = 12
        Me.noneButton.Text = "None"
        Me.noneButton.UseVisualStyleBackColor = True
        '
        'invertButton
        '
        Me.invertButton.Location = New System.Drawing.Point(366, 116)
        Me.invertButton.Name = "invertButton"
        Me.invertButton.Size = New System.Drawing.Size(75, 23)
        Me.invertButton.TabIndex = 13
        Me.invertButton.Text = "Invert"
        Me.invertButton.UseVisualStyleBackColor = True
        '
        'LineSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(445, 353)
        Me.ControlBox = False
        Me.Controls.Add(Me.invertButton)
        Me.Controls.Add(Me.noneButton)
        Me.Controls.Add(Me.allButton)
        Me.Controls.Add(Me.linesList)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.cancelButton)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pic)
        Me.Name = "LineSelector"
        Me.Text = "LineSelector"
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents cancelButton As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pic As System.Windows.Forms.PictureBox
    Friend WithEvents linesList As System.Windows.Forms.CheckedListBox
    Friend WithEvents allButton As System.Windows.Forms.Button
    Friend WithEvents noneButton As System.Windows.Forms.Button
    Friend WithEvents invertButton As System.Windows.Forms.Button
End Class
