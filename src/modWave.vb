Option Compare Text
''' <summary>
''' The values and drawing shared by the main window, the wave editors and the GDS screen.
''' </summary>
Module modWave
    ''' <summary>
    ''' The editors and the GDS screen show a wave from -DefaultVpp to +DefaultVpp.
    ''' </summary>
    Public Const DefaultVpp As Double = 10
    ''' <summary>
    ''' The most points an editor keeps, set by dlgMaxEditLength. It starts at its first item, 1M.
    ''' </summary>
    Public DefaultPoints As Integer = 1024 * 1024
    ''' <summary>
    ''' The wave editor that was active last.
    ''' </summary>
    Public ActiveForm1 As Form1

    ''' <summary>
    ''' Sets the canvas's view, fills the background, draws a grid of Divisions across and 8 down,
    ''' and draws the wave as a line, point i at x = i.
    ''' </summary>
    Public Sub DrawGridWave(ByVal Canvas As MyCanvas, ByVal g As Graphics, _
                            ByVal PixWidth As Integer, ByVal PixHeight As Integer, _
                            ByVal Left As Double, ByVal Top As Double, _
                            ByVal Width As Double, ByVal Height As Double, _
                            ByVal Wave() As Double, ByVal BackColor As Color, _
                            ByVal Divisions As Integer)
        Dim index As Integer
        Dim x As Integer
        Dim y As Integer
        Dim Points() As Point

        Canvas.SetView(Left, Top, Width, Height)
        g.Clear(BackColor)
        Using GridPen As New Pen(Color.Gray)
            GridPen.DashStyle = Drawing2D.DashStyle.Dot
            For index = 0 To Divisions
                x = CInt(index * (PixWidth - 1) / Divisions)
                g.DrawLine(GridPen, x, 0, x, PixHeight - 1)
            Next
            For index = 0 To 8
                y = CInt(index * (PixHeight - 1) / 8)
                g.DrawLine(GridPen, 0, y, PixWidth - 1, y)
            Next
        End Using
        If Wave Is Nothing OrElse Wave.Length < 2 Then Exit Sub
        ReDim Points(UBound(Wave))
        For index = 0 To UBound(Wave)
            Points(index) = New Point(Canvas.CXtoPix(Left + index), Canvas.CYtoPix(Wave(index)))
        Next
        g.DrawLines(Pens.Yellow, Points)
    End Sub
End Module
