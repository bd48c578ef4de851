Option Compare Text
''' <summary>
''' The main window: an MDI container for the wave editors and the GDS screen.
''' </summary>
Public Class mdiMain

    Private Sub mdiMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '   One wave editor is open when the program starts
        NewEditor()
    End Sub

    Private Sub NewEditor()
        Dim Editor As New Form1
        Editor.MdiParent = Me
        Editor.Show()
    End Sub

    Private Sub mdiMain_MdiChildActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MdiChildActivate
        If TypeOf Me.ActiveMdiChild Is Form1 Then
            ActiveForm1 = Me.ActiveMdiChild
        End If
        ' A GDS screen that closes raises no Deactivate under Mono, so its items come back on here.
        If Not TypeOf Me.ActiveMdiChild Is frmGDS Then GDSNoUseFunEnable(True)
    End Sub

    Private Sub mnuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNew.Click
        NewEditor()
    End Sub

    Private Sub mnuGDS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuGDS.Click
        '   frmGDS makes itself a maximized child when it is shown
        Dim GDSForm As New frmGDS
        GDSForm.Show()
    End Sub

    Private Sub mnuMaxEditLength_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMaxEditLength.Click
        Using Dialog As New dlgMaxEditLength
            Dialog.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Enables or disables the items that act on the wave editor, which have no use while the GDS
    ''' screen is the active child.
    ''' </summary>
    Public Sub GDSNoUseFunEnable(ByVal Enable As Boolean)
        mnuNew.Enabled = Enable
        mnuMaxEditLength.Enabled = Enable
    End Sub
End Class
