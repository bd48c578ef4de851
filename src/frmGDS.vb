' Captures a waveform from an oscilloscope whose model name contains "GDS" over a serial port and
' passes it to the active waveform editor. Shown fills the port list and adds an AUTO entry, and
' the connect toggle's Click handler opens the chosen port or scans every listed port and sets
' GDSFound. Capture then reads samples through GDS, rescales them into GDSWave and fills the
' timing labels, and Insert copies GDSWave into ActiveForm1. picWave_Paint draws GDSWave inside
' the view box held by the Edit* fields, and Option Compare Text makes every string comparison and
' InStr here case-insensitive.
Option Compare Text

Public Class frmGDS

    ''' <summary>
    ''' Single serial link shared by connect, capture and FormClosing; FormClosing disposes it and
    ''' sets it to Nothing, so no handler may use it after the form closes.
    ''' </summary>
    Dim GDS As New GDSSerialPort

    '======================================================================
    '       List of private variables
    '======================================================================
    Private SerialPorts() As String        'The list of serial ports
    Private PortCount As Integer           'The number of ports
    Private GDSCanvas As MyCanvas
    Private GDSGraphic As Graphics
    ''' <summary>
    ''' Starts as one zero sample so picWave_Paint always has an array to draw before the first
    ''' capture; btnCapture_Click replaces it with scaled samples.
    ''' </summary>
    Private GDSWave() As Double = {0}
    ''' <summary>
    ''' Raw samples handed to ReadWave; btnCapture_Click and btnInsert_Click both treat Nothing as
    ''' "no capture yet".
    ''' </summary>
    Private WaveInt() As Integer    'The data point
    Private WaveDbl() As Double
    Private SampleRate As Single
    ''' <summary>
    ''' Defaults to 1 and is overwritten from cboChannel whenever its text is numeric.
    ''' </summary>
    Private Channel As Integer = 1
    ''' <summary>
    ''' Becomes True only after a connected device reports a model name containing "GDS";
    ''' btnCapture_Click does nothing while it is False.
    ''' </summary>
    Private GDSFound As Boolean = False
    ''' <summary>
    ''' View box in wave units: height 2 * DefaultVpp from top DefaultVpp spans -DefaultVpp to
    ''' +DefaultVpp, and the starting width of 3200 is replaced by the sample count after a capture.
    ''' </summary>
    Private EditLeft As Double = 0
    Private EditTop As Double = DefaultVpp
    Private EditWidth As Double = 10 * 32 * 10
    Private EditHeight As Double = 2 * DefaultVpp
    '======================================================================
    '       GDS Main screen events
    '======================================================================

    Private Sub frmGDS_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Passes False while this form is active and True again in Deactivate below, so the two
        ' calls always come in pairs.
        mdiMain.GDSNoUseFunEnable(False)

    End Sub

    Private Sub frmGDS_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        mdiMain.GDSNoUseFunEnable(True)

    End Sub

    Private Sub frmGDS_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Repainting the form forces the wave picture to repaint as well, which is how
        ' Invalidate() at the end of a capture reaches picWave.
        picWave.Invalidate()

    End Sub

    Private Sub picWave_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picWave.Paint
        ' A new canvas is built on every paint from the current client size, so the pixel
        ' conversions below follow any resize.
        GDSCanvas = New MyCanvas(picWave.ClientSize.Width, picWave.ClientSize.Height, picWave.BackColor)
        DrawGridWave(GDSCanvas, e.Graphics, picWave.ClientSize.Width, _
                     picWave.ClientSize.Height, EditLeft, EditTop, EditWidth, _
                     EditHeight, GDSWave, BackColor, 20)
        ' Blue frame marks the middle half of the view width over its full height; with EditWidth
        ' 4000 it runs from x = 1000 to x = 3000.
        Using FramePen As New Pen(Color.Blue, 2)
            e.Graphics.DrawRectangle(FramePen, _
                                 GDSCanvas.CXtoPix(EditWidth * 0.25), _
                                 GDSCanvas.CYtoPix(EditTop), _
                                 CInt(GDSCanvas.CWtoPix(EditWidth) * 0.5), _
                                 GDSCanvas.CHtoPix(EditHeight))
        End Using

    End Sub

    Private Sub frmGDS_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim portIndex As Integer    'The index of the serial ports

        '=================================================
        '       Set the location of the form
        '=================================================
        picWave.Location = New System.Drawing.Point(0, 0)
        ' The form becomes a maximised child of mdiMain as soon as it is shown.
        Me.MdiParent = mdiMain
        Me.WindowState = FormWindowState.Maximized

        '=================================================
        '       Initialise the RS-232 port settings
        '=================================================
        GDS.ProductSeries = 1
        '         Button color
        chkConnect.ForeColor = Color.Blue
        ' Capture stays disabled until a GDS is connected, and Insert until a capture returns at
        ' least two samples.
        btnCapture.Enabled = False
        btnInsert.Enabled = False
        lblDSOPeriod.Text = ""
        lblGetPts.Text = ""
        lblAFGRate.Text = ""
        lblTotalPeriod.Text = ""

        '=================================================
        '       Initialise the RS-232 Port
        '=================================================
        '   Add the auto selection
        PortCount = My.Computer.Ports.SerialPortNames.Count

        If (PortCount > 0) Then
            ' Sizes SerialPorts to exactly the number of ports found.
            ReDim Preserve SerialPorts(PortCount - 1)
            For portIndex = 0 To PortCount - 1
                SerialPorts(portIndex) = My.Computer.Ports.SerialPortNames(portIndex)
                cboPort.Items.Add(My.Computer.Ports.SerialPortNames(portIndex))

                '   Read in the name of last serial port
                If (cboPort.Items(portIndex) = _
                    My.Settings.GDSPortName) Then
                    cboPort.Text = cboPort.Items(portIndex)
                End If
            Next
            ' AUTO is always the last entry and is selected when the saved port is not among the
            ' current ports.
            cboPort.Items.Add("AUTO")
            If (cboPort.Text = "") Then
                cboPort.Text = "AUTO"
            End If
        End If
    End Sub

    Private Sub frmGDS_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closes and releases the port; any exception is swallowed so a failing port cannot stop
        ' the form from closing.
        Try
            If GDS.IsOpen Then
                GDS.Close()
            End If
            GDS.SerialPort1 = Nothing
            GDS.Dispose()
            GDS = Nothing
        Catch ex As Exception
        End Try
    End Sub

    Private Sub frmGDS_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles btnClose.Click

        '   Exit this screen
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only updates the button look and, when unchecked, disconnects an open port; connecting is
    ''' done in chkConnect_Click, and setting Checked to False there on failure also runs this Else
    ''' branch.
    ''' </summary>
    Private Sub chkConnect_CheckedChanged(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                Handles chkConnect.CheckedChanged
        '========================================================================================
        '       Method that is called every time the connect button is clicked.
        '   Either connect to the AFG or disconnect from the AFG.
        '========================================================================================

        Try
            If chkConnect.Checked Then      'Connect the oscilloscope
                '=========================================
                '       Connect
                '=========================================
                chkConnect.ForeColor = Color.Red
                chkConnect.Text = "Disconnect"
                btnCapture.Enabled = True

            Else            'Disconnect the oscilloscope
                '       Change the button color and disconnect the GDS
                chkConnect.ForeColor = Color.Blue
                chkConnect.Text = "Connect"
                btnCapture.Enabled = False
                If GDS.IsOpen Then
                    GDS.Disconnect()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Does its work only when the toggle is now checked; the disconnect side is handled by
    ''' chkConnect_CheckedChanged.
    ''' </summary>
    Private Sub chkConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkConnect.Click
        Dim index As Integer        'The index of the serial port

        '========================================================================================
        '       Method that is called every time the connect button is clicked.
        '   Either connect to the AFG or disconnect from the AFG.
        '========================================================================================

        '----------------------------------------------------------------------
        '   Disable the connect button until we know the AFG information
        chkConnect.Enabled = False
        ' Capture is re-enabled at the end only when a GDS was found.
        btnCapture.Enabled = False
        If (chkConnect.Checked) Then
            Try
                '   Set the communication port name
                If Trim(cboPort.SelectedItem) <> "" And _
                    UCase(Trim(cboPort.SelectedItem)) <> "AUTO" Then
                    GDS.PortName = cboPort.SelectedItem

                    ' If the port is already open no connect happens and GDSFound keeps its
                    ' previous value.
                    If (Not GDS.IsOpen) Then
                        GDS.Connect()

                        '   Check the model name
                        If (InStr(GDS.ModelName, "GDS") > 0) Then
                            GDSFound = True
                            ' The working port is saved so frmGDS_Shown preselects it next time.
                            My.Settings.GDSPortName = GDS.PortName
                            My.Settings.Save()
                            My.Settings.Reload()
                            cboPort.Text _
                                = My.Settings.GDSPortName
                        Else
                            '   Must be a comm port conflict
                            GDSFound = False
                            ' A device that is not a GDS is closed so its port is freed for the
                            ' next try.
                            GDS.Close()
                        End If
                    End If
                Else        '   Automatically search for the port

                    ' Tries ports in list order and stops at the first GDS; for example COM1
                    ' answering with another model is closed, then COM3 answering "GDS" is kept
                    ' and saved.
                    For index = 0 To cboPort.Items.Count - 1
                        If (Trim(UCase(cboPort.Items(index))) <> "AUTO") Then
                            '   Set the communication port name
                            GDS.PortName = cboPort.Items(index)

                            If (Not GDS.IsOpen) Then
                                GDS.Connect()

                                '   Check the model name
                                If (InStr(GDS.ModelName, "GDS") > 0) Then
                                    GDSFound = True
                                    My.Settings.GDSPortName = GDS.PortName
                                    My.Settings.Save()
                                    My.Settings.Reload()
                                    cboPort.Text _
                                        = My.Settings.GDSPortName
                                    Exit For
                                Else
                                    '   Must be a comm port conflict
                                    GDSFound = False
                                    GDS.Close()
                                End If
                            End If
                        End If
                    Next

                End If
                ' Unchecking here runs chkConnect_CheckedChanged, which restores the Connect
                ' caption and disables Capture.
                If Not GDSFound Then
                    chkConnect.Checked = False
                    MsgBox(" GDS oscilloscope not found!", _
                           MsgBoxStyle.Exclamation)
                Else
                    btnCapture.Enabled = True
                End If

            Catch ex As Exception
                chkConnect.Checked = False
                MsgBox(ex.ToString)
            Finally
                '   Everything is getting back to normal
                chkConnect.Enabled = True
            End Try
        End If

        ' Also re-enables the toggle on the unchecked path, where the Try block and its Finally
        ' are skipped.
        chkConnect.Enabled = True

    End Sub

    Private Sub chkConnect_ClientSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkConnect.ClientSizeChanged

    End Sub

    Private Sub btnCapture_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) Handles btnCapture.Click
        '   Declare the local variables
        Dim index As Integer            'The index of the captured points
        Dim DSOPeriod As Double         'The sampling period of the oscilloscope
        Dim TotalPeriod As Double       'The total period of the captured waveform
        Dim AFGSampleRate As Double     'The AFG sample rate
        Dim nGetPoints As Integer       'The number of captured points
        If Not GDSFound Then Exit Sub
        Try
            Me.Cursor = Cursors.WaitCursor
            ' ReadWave is given WaveInt, SampleRate and the selected Channel; the code below reads
            ' WaveInt as the captured samples.
            GDS.ReadWave(WaveInt, SampleRate, Channel)

            '   Test to see if we have something in the waveinteger
            If Not WaveInt Is Nothing AndAlso UBound(WaveInt) > 0 Then

                '   Get the waveform period
                DSOPeriod = GDS.GetTimebase() * 10

                '   Create the array to store the waveform
                ReDim GDSWave(UBound(WaveInt))
                ' Width becomes the last index rounded to tens: UBound 3999 gives CInt(399.9) =
                ' 400, so EditWidth = 4000.
                EditWidth = CInt(UBound(WaveInt) / 10) * 10
                For index = 0 To UBound(WaveInt)
                    ' Scales so a raw value of 100 maps to DefaultVpp; for example 50 becomes 0.5
                    ' * DefaultVpp.
                    GDSWave(index) = (WaveInt(index) / 100) * DefaultVpp
                Next
                '=========================================================
                '       Show the information of the waveform to the screen
                '=========================================================
                Dim dPeriod As Double
                dPeriod = GDS.GetTimebase

                '   Print the total waveform period
                TotalPeriod = dPeriod * 20
                ' Picks a unit by magnitude; for example 0.0005 falls in the < 0.001 case and
                ' shows as 500uS.
                Select Case dPeriod
                    Case Is < 0.000001
                        lblDSOPeriod.Text = dPeriod * 1000000000.0# & "nS"
                    Case Is < 0.001
                        lblDSOPeriod.Text = dPeriod * 1000000.0# & "uS"
                    Case Is < 1
                        lblDSOPeriod.Text = dPeriod * 1000.0# & "mS"
                    Case Else
                        lblDSOPeriod.Text = dPeriod & "S"
                End Select
                Select Case TotalPeriod
                    Case Is < 0.000001
                        lblTotalPeriod.Text = TotalPeriod * 1000000000.0# & "nS"
                    Case Is < 0.001
                        lblTotalPeriod.Text = TotalPeriod * 1000000.0# & "uS"
                    Case Is < 1
                        lblTotalPeriod.Text = TotalPeriod * 1000.0# & "mS"
                    Case Else
                        lblTotalPeriod.Text = TotalPeriod & "S"
                End Select
                nGetPoints = WaveInt.Length
                ' Rate that replays the capture in the same total time; 4000 points over 0.02 s
                ' gives 200000, shown as "200.0KSa/s".
                AFGSampleRate = nGetPoints / TotalPeriod
                Select Case AFGSampleRate
                    ' Rates above 200 MSa/s are still shown but flagged as over range.
                    Case Is > 200000000
                        lblAFGRate.Text = Format(AFGSampleRate / 1000000, "#,##0.0#####") & "MSa/s" & vbCrLf & _
                                          "Over Range" & vbCrLf & _
                                          "(Max: 200MSa/s)"
                    Case Is >= 1000000
                        lblAFGRate.Text = Format(AFGSampleRate / 1000000, "#,##0.0#####") & "MSa/s"
                    Case Is >= 1000
                        lblAFGRate.Text = Format(AFGSampleRate / 1000, "#,##0.0#####") & "KSa/s"
                    Case Else
                        lblAFGRate.Text = Format(AFGSampleRate, "#,##0.0#####") & "Sa/s"
                End Select
                lblGetPts.Text = Format(nGetPoints, "#,##0")
                btnInsert.Enabled = True
            Else
                ' On an empty capture only the period label is cleared; the other labels keep the
                ' previous capture's values.
                btnInsert.Enabled = False
                lblDSOPeriod.Text = ""
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
            ' Invalidating the form triggers frmGDS_Paint, which repaints picWave with the new
            ' GDSWave and view width.
            Invalidate()
        End Try
    End Sub

    Private Sub frmGDS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Selecting the first entry raises cboChannel_SelectedIndexChanged, which sets Channel
        ' from its text.
        cboChannel.SelectedIndex = 0
    End Sub

    Private Sub cboChannel_SelectedIndexChanged(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles cboChannel.SelectedIndexChanged
        ' Non-numeric text leaves Channel at its previous value.
        If IsNumeric(cboChannel.Text) Then
            Channel = Val(cboChannel.Text)
        End If
    End Sub

    Private Sub btnInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInsert.Click
        ' WaveInt stays Nothing until a capture runs, so Insert is ignored before then.
        If WaveInt Is Nothing Then Exit Sub
        ' GDSWave is passed to the active editor, then SaveToUndo and RedrawForm are called on it
        ' in that order.
        ActiveForm1.FillPointToWaveArray(GDSWave)
        ActiveForm1.SaveToUndo()
        ActiveForm1.RedrawForm(True)
    End Sub

    Private Sub cboPort_SelectedIndexChanged(ByVal sender As System.Object, _
                                           ByVal e As System.EventArgs) Handles cboPort.SelectedIndexChanged

    End Sub

    Private Sub lblDSOPeriod_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblDSOPeriod.Click

    End Sub

    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.Click

    End Sub

    Private Sub picWave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picWave.Click

    End Sub

End Class
