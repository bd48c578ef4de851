Option Compare Text
''' <summary>
''' A wave editor window, an MDI child of mdiMain holding its wave.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' The wave, one value a point, drawn from -DefaultVpp to +DefaultVpp.
    ''' </summary>
    Public Wave() As Double = {0}
    ''' <summary>
    ''' A copy of the wave kept by SaveToUndo.
    ''' </summary>
    Public UndoWave() As Double

    ''' <summary>
    ''' Makes the points the wave, keeping at most DefaultPoints of them.
    ''' </summary>
    Public Sub FillPointToWaveArray(ByVal Points() As Double)
        ReDim Wave(Math.Min(Points.Length, DefaultPoints) - 1)
        Array.Copy(Points, Wave, Wave.Length)
    End Sub

    Public Sub SaveToUndo()
        UndoWave = CType(Wave.Clone(), Double())
    End Sub

    ''' <summary>
    ''' Repaints the wave, at once when Immediate is True.
    ''' </summary>
    Public Sub RedrawForm(ByVal Immediate As Boolean)
        If Immediate Then
            picWave.Refresh()
        Else
            picWave.Invalidate()
        End If
    End Sub

    Private Sub picWave_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picWave.Paint
        Dim Canvas As New MyCanvas(picWave.ClientSize.Width, picWave.ClientSize.Height, picWave.BackColor)
        DrawGridWave(Canvas, e.Graphics, picWave.ClientSize.Width, picWave.ClientSize.Height, _
                     0, DefaultVpp, Wave.Length, 2 * DefaultVpp, Wave, Color.Black, 20)
    End Sub

    Private Sub picWave_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles picWave.Resize
        picWave.Invalidate()
    End Sub
End Class
