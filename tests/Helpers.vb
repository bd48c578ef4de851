''' <summary>
''' Drives the program's windows as a user would. tests/run starts the stand-ins on these ports.
''' </summary>
Module Helpers
    Public Const GDSPort As String = "/dev/ttyUSB0"
    Public Const GeneratorPort As String = "/dev/ttyUSB1"

    Public Sub Pump(ByVal Milliseconds As Integer)
        Dim Until As Date = Now.AddMilliseconds(Milliseconds)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Now < Until
    End Sub

    ''' <summary>
    ''' The main window as the program starts it: the default instance, with one editor open.
    ''' </summary>
    Public Function ShowMain() As mdiMain
        Dim Main As mdiMain = Global.ARBWaveform.My.MyProject.Forms.mdiMain
        Main.Show()
        Pump(200)
        Return Main
    End Function

    Public Sub CloseMain()
        Global.ARBWaveform.My.MyProject.Forms.mdiMain.Close()
        Global.ARBWaveform.My.MyProject.Forms.mdiMain = Nothing
        Pump(100)
    End Sub

    Public Function OpenGDS(ByVal Main As mdiMain) As frmGDS
        Main.mnuGDS.PerformClick()
        Pump(300)
        Return Application.OpenForms.OfType(Of frmGDS)().Last()
    End Function

    ''' <summary>
    ''' A click on the Connect button: it toggles the check, then raises Click.
    ''' </summary>
    Public Sub ClickConnect(ByVal GDSForm As frmGDS)
        GetType(CheckBox).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(GDSForm.chkConnect, {EventArgs.Empty})
        Pump(100)
    End Sub

    ''' <summary>
    ''' Runs Connect against an instrument on loopback that answers each write with Identity, in
    ''' place of the generator that NI_INSTRUMENT_ADDRESS names.
    ''' </summary>
    Public Function ConnectToAnotherInstrument(ByVal Identity As String, ByVal Connect As Func(Of Boolean)) As Boolean
        Dim Generator As String = Environment.GetEnvironmentVariable("NI_INSTRUMENT_ADDRESS")
        Dim Listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Listener.Start()
        Listener.AcceptTcpClientAsync().ContinueWith(Sub(Accepted) Answer(Accepted.Result.GetStream(), Identity))
        Environment.SetEnvironmentVariable("NI_INSTRUMENT_ADDRESS",
                                           "127.0.0.1:" & CType(Listener.LocalEndpoint, Net.IPEndPoint).Port)
        Try
            Return Connect()
        Finally
            Environment.SetEnvironmentVariable("NI_INSTRUMENT_ADDRESS", Generator)
            Listener.Stop()
        End Try
    End Function

    Private Sub Answer(ByVal Link As IO.Stream, ByVal Identity As String)
        Dim Received(255) As Byte
        Dim Reply() As Byte = Text.Encoding.ASCII.GetBytes(Identity & vbCrLf)
        Do While Link.Read(Received, 0, Received.Length) > 0
            Link.Write(Reply, 0, Reply.Length)
        Loop
    End Sub

    ''' <summary>
    ''' Runs Action; a window of type Modal that it opens is closed, and its text and that of its
    ''' string fields are returned.
    ''' </summary>
    Public Function CloseModal(ByVal ModalTypeName As String, ByVal Action As Action) As String
        Dim Seen As String = Nothing
        Dim Watch As New Timer With {.Interval = 100}
        AddHandler Watch.Tick, Sub()
                                   For Each Open As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                       If Open.GetType().Name = ModalTypeName Then
                                           Seen = Open.Text & String.Concat(Open.GetType().GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                                                  .Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(Open)))
                                           Open.Close()
                                       End If
                                   Next
                               End Sub
        Watch.Start()
        Action()
        Pump(300)
        Watch.Stop()
        Return Seen
    End Function
End Module
