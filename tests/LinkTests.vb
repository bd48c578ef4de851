''' <summary>
''' Each generator link reaches the generator stand-in through its own Connect.
''' </summary>
Public Class LinkTests
    ''' <summary>
    ''' The "#14" header declares one length digit and four data bytes, and the four characters
    ''' after it fill that count, including a line feed inside the data.
    ''' </summary>
    Private Shared ReadOnly Block() As Byte = Text.Encoding.ASCII.GetBytes("DATA:DAC VOLATILE,0,#14" & ChrW(1) & ChrW(255) & vbLf & "A")

    <Fact>
    Public Sub VBCOMConnectsToTheGeneratorAndRefusesTheScope()
        Using Generator As New VBCOM With {.PortName = GeneratorPort}
            Dim Reply As String = ""
            Assert.True(Generator.Connect())
            Assert.True(Generator.SendCMD("FREQ 1200"))
            Assert.True(Generator.SendQuery("FREQ?", Reply))
            ' The reply keeps its CR LF ending, because SendQuery hands back the line as it
            ' arrived.
            Assert.Equal("1200" & vbCrLf, Reply)
            Generator.Disconnect()
            Assert.False(Generator.IsOpen)
        End Using
        Using Scope As New VBCOM With {.PortName = GDSPort}
            Assert.False(Scope.Connect())
            Assert.False(Scope.IsOpen)
        End Using
    End Sub

    <Fact>
    Public Sub VBSOCKETSendsABlockAndSeesItDone()
        Using Generator As New VBSOCKET With {.LanIPAddress = "127.0.0.1"}
            Assert.True(Generator.ConnectDevice())
            Assert.True(Generator.SendCMD_Bin(Block))
            ' DataProcess returning True after the block write is what this test takes as the
            ' generator reporting the transfer finished.
            Assert.True(Generator.DataProcess())
            Generator.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub VISAASRLReadsAValueBackAndLetsGoOfTheSession()
        Dim Generator As New VISAASRL With {.PortName = "ASRL1::INSTR"}
        Dim Reply As String = ""
        Dim Bytes() As Byte = {}
        Assert.True(Generator.Connect())
        Assert.True(Generator.SendCMD("AMPL 2.5"))
        ' VB strings have no escapes, so "\n" goes out as a backslash followed by n.
        Assert.True(Generator.SendQuery("AMPL?\n", Reply))
        Assert.Equal("2.5" & vbCrLf, Reply)
        ' A query sent as a plain command and then read with ReadIncomBytes must give the same raw
        ' bytes as SendQuery, so both read paths are checked.
        Assert.True(Generator.SendCMD("AMPL?"))
        Assert.True(Generator.ReadIncomBytes(Bytes))
        Assert.Equal("2.5" & vbCrLf, Text.Encoding.ASCII.GetString(Bytes))
        Generator.Disconnect()
        Assert.False(Generator.IsOpen)
        ' The loopback listener answers every write with "Other,Scope", so Connect must see the
        ' wrong identity, return False and leave the session closed.
        Assert.False(ConnectToAnotherInstrument("Other,Scope", AddressOf Generator.Connect))
        Assert.False(Generator.IsOpen)
    End Sub

    <Fact>
    Public Sub VISAUSBReadsAValueBackAndLetsGoOfTheSession()
        Dim Generator As New VISAUSB
        Dim Absent As New VISAUSB With {.PortName = "GPIB0::10::INSTR"}
        Dim Failure As Exception = Nothing
        Dim Reply As String = ""
        Assert.True(Generator.Connect())
        Assert.True(Generator.SendCMD("OFFS 0.5"))
        Assert.True(Generator.SendQuery("OFFS?", Reply))
        Assert.Equal("0.5" & vbCrLf, Reply)
        Generator.Disconnect()
        Assert.False(Generator.IsOpen)
        Assert.False(ConnectToAnotherInstrument("Other,Scope", AddressOf Generator.Connect))
        Assert.False(Generator.IsOpen)
        ' The failed open is shown, then Connect throws as a closed port does.
        CloseModal("MessageBoxForm", Sub() Failure = Record.Exception(Function() Absent.Connect()))
        ' The exception text is what a closed port gives.
        Assert.Equal("Port Closed", Failure.Message)
    End Sub

    <Fact>
    Public Sub NI4882GPIBReadsAValueBackWritesABlockAsynchronouslyAndLetsGoOfTheDevice()
        Dim Generator As New NI4882GPIB
        Dim Reply As String = ""
        Dim Bytes() As Byte = {}
        Dim Sent As Boolean = True
        Assert.True(Generator.Connect())
        Assert.True(Generator.SendCMD("PHAS 90"))
        Assert.True(Generator.SendQuery("PHAS?\n", Reply))
        Assert.Equal("90" & vbCrLf, Reply)
        Assert.True(Generator.SendCMD("PHAS?"))
        Assert.True(Generator.ReadIncomBytes(Bytes))
        Assert.Equal("90" & vbCrLf, Text.Encoding.ASCII.GetString(Bytes))
        ' While the device is open, the asynchronous block write reports success.
        Assert.True(Generator.SendCMD_Bin_Asynchronous(Block))
        ' A block write that fails on the device is shown and ends False.
        Generator.GpibDevice.Dispose()
        ' CloseModal returns Nothing unless a MessageBoxForm appeared, so NotNull proves that the
        ' failure was shown.
        Assert.NotNull(CloseModal("MessageBoxForm", Sub() Sent = Generator.SendCMD_Bin_Asynchronous(Block)))
        Assert.False(Sent)
        Generator.Disconnect()
        Assert.False(Generator.IsOpen)
        Assert.False(ConnectToAnotherInstrument("Other,Scope", AddressOf Generator.Connect))
        Assert.False(Generator.IsOpen)
    End Sub
End Class
