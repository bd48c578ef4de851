<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgMaxEditLength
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
        Me.MaxEditLengthComboBox = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.dlgMaxEditLenthBtn = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'MaxEditLengthComboBox
        '
        Me.MaxEditLengthComboBox.FormattingEnabled = True
        Me.MaxEditLengthComboBox.Items.AddRange(New Object() {"1M", "2M", "4M", "8M"})
        Me.MaxEditLengthComboBox.Location = New System.Drawing.Point(176, 26)
        Me.MaxEditLengthComboBox.Name = "MaxEditLengthComboBox"
        Me.MaxEditLengthComboBox.Size = New System.Drawing.Size(121, 20)
        Me.MaxEditLengthComboBox.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(47, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(78, 12)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "MaxEditLength"
        '
        'dlgMaxEditLenthBtn
        '
        Me.dlgMaxEditLenthBtn.Location = New System.Drawing.Point(129, 93)
        Me.dlgMaxEditLenthBtn.Name = "dlgMaxEditLenthBtn"
        Me.dlgMaxEditLenthBtn.Size = New System.Drawing.Size(75, 23)
        Me.dlgMaxEditLenthBtn.TabIndex = 2
        Me.dlgMaxEditLenthBtn.Text = "OK"
        Me.dlgMaxEditLenthBtn.UseVisualStyleBackColor = True
        '
        'dlgMaxEditLength
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(342, 133)
        Me.Controls.Add(Me.dlgMaxEditLenthBtn)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.MaxEditLengthComboBox)
        Me.Name = "dlgMaxEditLength"
        Me.Text = "MaxEditLength"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MaxEditLengthComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dlgMaxEditLenthBtn As System.Windows.Forms.Button
End Class
