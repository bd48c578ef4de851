Option Compare Text
''' <summary>
''' Maps a view (left, top, width, height, y growing upward) onto a picture's pixels with no margin.
''' </summary>
Public Class MyCanvas
    Private PixWidth As Integer
    Private PixHeight As Integer
    Private ViewLeft As Double = 0
    Private ViewTop As Double = 1
    Private ViewWidth As Double = 1
    Private ViewHeight As Double = 1

    ''' <summary>
    ''' The back colour is taken as the callers give it; DrawGridWave fills the background.
    ''' </summary>
    Public Sub New(ByVal PixelWidth As Integer, ByVal PixelHeight As Integer, ByVal Back As Color)
        PixWidth = PixelWidth
        PixHeight = PixelHeight
    End Sub

    Public Sub SetView(ByVal Left As Double, ByVal Top As Double, ByVal Width As Double, ByVal Height As Double)
        ViewLeft = Left
        ViewTop = Top
        ViewWidth = Width
        ViewHeight = Height
    End Sub

    Public Function CXtoPix(ByVal X As Double) As Integer
        Return CInt((X - ViewLeft) * PixWidth / ViewWidth)
    End Function

    Public Function CYtoPix(ByVal Y As Double) As Integer
        Return CInt((ViewTop - Y) * PixHeight / ViewHeight)
    End Function

    Public Function CWtoPix(ByVal W As Double) As Integer
        Return CInt(W * PixWidth / ViewWidth)
    End Function

    Public Function CHtoPix(ByVal H As Double) As Integer
        Return CInt(H * PixHeight / ViewHeight)
    End Function
End Class
