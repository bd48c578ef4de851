''' <summary>
''' Drives the GDS screen through its controls against the scope on GDSPort, and calls GDSSerialPort
''' directly for the time base and the trace. xUnit makes a new instance for each test, so the field
''' initializers open a main window and a GDS screen for every test, and Dispose closes them. The
''' scope keeps its time base between tests, so a test that changes it sets 1E-03 back in a Finally
''' block; the other tests expect that value.
''' </summary>
Public Class GDSTests
    Implements IDisposable

    Private Main As mdiMain = ShowMain()
    Private GDSForm As frmGDS = OpenGDS(Main)

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseMain()
    End Sub

    Private Sub ConnectTo(ByVal Port As String)
        GDSForm.cboPort.SelectedItem = Port
        ClickConnect(GDSForm)
    End Sub

    <Fact>
    Public Sub ConnectOnTheChosenPortFindsTheScopeAndSavesThePort()
        ' Clearing the stored name first means the check after Reload, which reads the settings
        ' back from storage, passes only if connecting saved the port.
        Global.ARBWaveform.My.MySettings.Default.GDSPortName = ""
        ConnectTo(GDSPort)
        Assert.True(GDSForm.chkConnect.Checked)
        Assert.True(GDSForm.btnCapture.Enabled)
        Assert.Equal("Disconnect", GDSForm.chkConnect.Text)
        Global.ARBWaveform.My.MySettings.Default.Reload()
        Assert.Equal(GDSPort, Global.ARBWaveform.My.MySettings.Default.GDSPortName)

        ' The connect box is a toggle: a second click disconnects and disables capture.
        ClickConnect(GDSForm)
        Assert.False(GDSForm.btnCapture.Enabled)
        Assert.Equal("Connect", GDSForm.chkConnect.Text)
    End Sub

    <Fact>
    Public Sub AutoSearchFindsTheScope()
        ' The search meets the generator's port first and passes over it.
        ConnectTo("AUTO")
        Assert.True(GDSForm.chkConnect.Checked)
        Assert.Equal(GDSPort, GDSForm.cboPort.Text)
    End Sub

    <Fact>
    Public Sub APortWithoutAScopeEndsNotFoundAndUnchecked()
        Dim Message As String = CloseModal("MessageBoxForm", Sub() ConnectTo(GeneratorPort))
        Assert.Contains("GDS oscilloscope not found!", Message)
        Assert.False(GDSForm.chkConnect.Checked)
        Assert.False(GDSForm.btnCapture.Enabled)
        Assert.True(GDSForm.chkConnect.Enabled)
    End Sub

    <Fact>
    Public Sub CaptureShowsTheTraceFiguresAndInsertPutsItIntoTheEditor()
        ConnectTo(GDSPort)
        GDSForm.cboChannel.SelectedIndex = 1
        GDSForm.btnCapture.PerformClick()
        ' With 1 ms a division, the 4000 points span 20 divisions, which is 20 ms, so the rate is
        ' 4000 / 0.02 s = 200,000 Sa/s.
        Assert.Equal("1mS", GDSForm.lblDSOPeriod.Text)
        Assert.Equal("4,000", GDSForm.lblGetPts.Text)
        Assert.Equal("20mS", GDSForm.lblTotalPeriod.Text)
        Assert.Equal("200.0KSa/s", GDSForm.lblAFGRate.Text)
        Assert.True(GDSForm.btnInsert.Enabled)

        ' Channel 2 is a 500 Hz sine of 50 counts: a quarter period is 100 points, half of DefaultVpp.
        GDSForm.btnInsert.PerformClick()
        Assert.Equal(4000, ActiveForm1.Wave.Length)
        Assert.Equal(DefaultVpp / 2, ActiveForm1.Wave(100), 9)
        Assert.Equal(ActiveForm1.Wave, ActiveForm1.UndoWave)
    End Sub

    Private Sub SetTimebase(ByVal SecondsPerDivision As String)
        Dim Scope As New GDSSerialPort With {.PortName = GDSPort}
        Scope.Connect()
        Scope.SerialPort1.SendCMD(":TIMebase:SCALe " & SecondsPerDivision)
        Scope.Close()
    End Sub

    <Fact>
    Public Sub CaptureShowsEachTimeAndRateUnitAndAnOverRange()
        Try
            ' SetTimebase opens the port itself, so each call comes while the screen is
            ' disconnected.
            SetTimebase("5E-07")
            ConnectTo(GDSPort)
            GDSForm.btnCapture.PerformClick()
            ' At 500 ns a division, 20 divisions are 10 µs, and 4000 points in them give 400
            ' MSa/s, above the 200 MSa/s maximum shown.
            Assert.Equal("500nS", GDSForm.lblDSOPeriod.Text)
            Assert.Equal("10uS", GDSForm.lblTotalPeriod.Text)
            Assert.Equal("400.0MSa/s" & vbCrLf & "Over Range" & vbCrLf & "(Max: 200MSa/s)", GDSForm.lblAFGRate.Text)
            ClickConnect(GDSForm)

            SetTimebase("2")
            ClickConnect(GDSForm)
            GDSForm.btnCapture.PerformClick()
            ' At 2 s a division, 20 divisions are 40 s, and 4000 / 40 s = 100 Sa/s.
            Assert.Equal("2S", GDSForm.lblDSOPeriod.Text)
            Assert.Equal("40S", GDSForm.lblTotalPeriod.Text)
            Assert.Equal("100.0Sa/s", GDSForm.lblAFGRate.Text)
            ClickConnect(GDSForm)
        Finally
            SetTimebase("1E-03")
        End Try
    End Sub

    <Fact>
    Public Sub ReadWaveReadsTheBlocksPointsAndSampleRate()
        Dim Scope As New GDSSerialPort With {.PortName = GDSPort}
        Dim WaveInt() As Integer = Nothing
        Dim SampleRate As Single
        Try
            Scope.Connect()
            Assert.Contains("GDS", Scope.ModelName)
            Assert.Equal(0.001, Scope.GetTimebase(), 9)
            ' Channel 1 is a 50 Hz sine of 100 counts: 4000 points over 20 ms, its peak at 5 ms.
            Scope.ReadWave(WaveInt, SampleRate, 1)
            Assert.Equal(4000, WaveInt.Length)
            ' The block's point interval is 20 × 0.001 / 4000 = 5 µs, whose inverse is 200,000.
            Assert.Equal(200000, SampleRate, 0)
            Assert.Equal(0, WaveInt(0))
            Assert.Equal(100, WaveInt(1000))
            ' Point 3000 is at 15 ms, three quarters of the 20 ms period, which is the trough.
            Assert.Equal(-100, WaveInt(3000))
        Finally
            Scope.Close()
        End Try
    End Sub
End Class
