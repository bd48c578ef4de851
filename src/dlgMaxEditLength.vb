' Lets the user choose 1M, 2M, 4M or 8M and, on confirmation, stores that many binary megabytes in
' DefaultPoints (2M gives 2097152).
Option Compare Text

Public Class dlgMaxEditLength

    Private Sub dlgMaxEditLength_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Preselects the first list entry when the dialog opens.
        MaxEditLengthComboBox.SelectedIndex = 0
    End Sub

    Private Sub dlgMaxEditLenthBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dlgMaxEditLenthBtn.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        ' Any other text leaves DefaultPoints unchanged, but the dialog still returns OK.
        Select Case UCase(Me.MaxEditLengthComboBox.Text)
            Case "1M"
                DefaultPoints = 1.0# * 1024 * 1024
            Case "2M"
                DefaultPoints = 2.0# * 1024 * 1024
            Case "4M"
                DefaultPoints = 4.0# * 1024 * 1024
            Case "8M"
                DefaultPoints = 8.0# * 1024 * 1024
        End Select
        Me.Close()
    End Sub
End Class
