Imports System.Drawing.Imaging

''' <summary>
''' xUnit makes a new instance for each test and disposes it afterwards, so every test starts with a
''' fresh main window.
''' </summary>
Public Class WaveEditorTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseMain()
        ' This restores the shared default of 1048576 points, because tests change DefaultPoints
        ' directly.
        DefaultPoints = 1024 * 1024
    End Sub

    <Fact>
    Public Sub StartsWithAnEditorAndEachMenuItemOpensWhatItNames()
        Dim Main As mdiMain = ShowMain()
        Assert.True(Main.IsMdiContainer)
        Assert.Single(Main.MdiChildren.OfType(Of Form1)())
        ' ActiveForm1 must refer to the single editor that opens at start.
        Assert.Same(Main.MdiChildren.OfType(Of Form1)().Single(), ActiveForm1)

        Main.mnuNew.PerformClick()
        Pump(200)
        Assert.Equal(2, Main.MdiChildren.OfType(Of Form1)().Count())

        ' A non-null result proves the menu item opened dlgMaxEditLength.
        Assert.NotNull(CloseModal("dlgMaxEditLength", Sub() Main.mnuMaxEditLength.PerformClick()))

        Dim GDSForm As frmGDS = OpenGDS(Main)
        Assert.Same(Main, GDSForm.MdiParent)
        Assert.Equal(FormWindowState.Maximized, GDSForm.WindowState)
        GDSForm.Close()
        Pump(200)
        ' Closing the GDS screen gives the editor back focus, which re-enables the editor items.
        Assert.True(Main.mnuNew.Enabled)
    End Sub

    <Fact>
    Public Sub EditorItemsAreOffWhileTheGDSScreenIsActive()
        Dim Main As mdiMain = ShowMain()
        Dim GDSForm As frmGDS = OpenGDS(Main)
        Assert.False(Main.mnuNew.Enabled)
        Assert.False(Main.mnuMaxEditLength.Enabled)
        Assert.True(Main.mnuGDS.Enabled)

        ' Activating the editor again turns its menu items back on.
        ActiveForm1.Activate()
        Pump(200)
        Assert.True(Main.mnuNew.Enabled)
        Assert.True(Main.mnuMaxEditLength.Enabled)
    End Sub

    <Fact>
    Public Sub MaxEditLengthSetsDefaultPointsFromTheChosenItemOnly()
        Using Dialog As New dlgMaxEditLength
            Dialog.Show()
            Dialog.MaxEditLengthComboBox.Text = "4M"
            Dialog.dlgMaxEditLenthBtn.PerformClick()
        End Using
        ' "4M" gives 4 × 1024 × 1024 = 4194304.
        Assert.Equal(4194304, DefaultPoints)

        Using Dialog As New dlgMaxEditLength
            Dialog.Show()
            Dialog.MaxEditLengthComboBox.Text = "3M"
            Dialog.dlgMaxEditLenthBtn.PerformClick()
            ' The dialog still ends with OK, yet DefaultPoints keeps the earlier 4194304, because
            ' typed text alone changes nothing.
            Assert.Equal(DialogResult.OK, Dialog.DialogResult)
        End Using
        Assert.Equal(4194304, DefaultPoints)
    End Sub

    <Fact>
    Public Sub FillPointToWaveArrayKeepsAtMostDefaultPoints()
        Using Editor As New Form1
            ' With a cap of 3, five values are cut to the first three, and two values are kept
            ' whole, so Wave takes the length of the shorter input.
            DefaultPoints = 3
            Editor.FillPointToWaveArray({1, 2, 3, 4, 5})
            Assert.Equal({1.0, 2.0, 3.0}, Editor.Wave)
            Editor.FillPointToWaveArray({7, 8})
            Assert.Equal({7.0, 8.0}, Editor.Wave)
        End Using
    End Sub

    <Fact>
    Public Sub CanvasMapsTheGDSFrameAsThePaintHandlerSays()
        Using Picture As New Bitmap(400, 200), Surface As Graphics = Graphics.FromImage(Picture)
            Dim Canvas As New MyCanvas(400, 200, Color.Black)
            DrawGridWave(Canvas, Surface, 400, 200, 0, DefaultVpp, 4000, 2 * DefaultVpp, {0.0, DefaultVpp}, Color.Black, 20)
            ' After drawing, x from 0 to 4000 maps onto 400 pixels, so 1000 lands at 100 and 3000
            ' at 300.
            Assert.Equal(100, Canvas.CXtoPix(4000 * 0.25))
            Assert.Equal(300, Canvas.CXtoPix(3000))
            Assert.Equal(200, CInt(Canvas.CWtoPix(4000) * 0.5))
            ' Y is centred on zero and flipped: +DefaultVpp is row 0 and -DefaultVpp is row 200.
            Assert.Equal(0, Canvas.CYtoPix(DefaultVpp))
            Assert.Equal(200, Canvas.CYtoPix(-DefaultVpp))
            Assert.Equal(200, Canvas.CHtoPix(2 * DefaultVpp))
            ' The background is filled, a grid line runs down x = 20 and the wave rises at x = 0.
            Assert.Equal(Color.Black.ToArgb(), Picture.GetPixel(200, 101).ToArgb())
            Assert.Contains(Color.Gray.ToArgb(), Enumerable.Range(0, 200).Select(Function(y) Picture.GetPixel(20, y).ToArgb()))
            ' Row 50 lies halfway between the rows of 0 (row 100) and DefaultVpp (row 0), so it
            ' meets the rising wave.
            Assert.Equal(Color.Yellow.ToArgb(), Picture.GetPixel(0, 50).ToArgb())
        End Using
    End Sub
End Class
