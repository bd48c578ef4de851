Option Compare Text
''' <summary>
''' A GDS oscilloscope on a serial port. SerialPort1 carries its commands and replies; text
''' replies end with LF.
''' </summary>
Public Class GDSSerialPort
    Public SerialPort1 As New VBCOM
    ''' <summary>
    ''' The product series. Series 1 answers :ACQuire&lt;n&gt;:MEMory? as ReadWave reads it.
    ''' </summary>
    Public ProductSeries As Integer = 1
    ''' <summary>
    ''' The reply to *IDN? at the last Connect.
    ''' </summary>
    Public ModelName As String = ""

    Public Property PortName() As String
        Get
            Return SerialPort1.PortName
        End Get
        Set(ByVal value As String)
            SerialPort1.PortName = value
        End Set
    End Property

    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return SerialPort1.IsOpen
        End Get
    End Property

    ''' <summary>
    ''' Opens PortName with 8 data bits, no parity and one stop bit, and puts the reply to *IDN?
    ''' into ModelName.
    ''' </summary>
    Public Sub Connect()
        ModelName = ""
        SerialPort1.DataBits = 8
        SerialPort1.Parity = System.IO.Ports.Parity.None
        SerialPort1.StopBits = System.IO.Ports.StopBits.One
        SerialPort1.ReadTimeout = 3000
        SerialPort1.Open()
        SerialPort1.SendQuery("*IDN?", ModelName, 50, ControlChars.Lf)
    End Sub

    Public Sub Close()
        SerialPort1.Close()
    End Sub

    Public Sub Disconnect()
        SerialPort1.Disconnect()
    End Sub

    Public Sub Dispose()
        If SerialPort1 IsNot Nothing Then
            SerialPort1.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Returns the time base in seconds per division.
    ''' </summary>
    Public Function GetTimebase() As Double
        Dim Reply As String = ""
        SerialPort1.SendQuery(":TIMebase:SCALe?", Reply, 50, ControlChars.Lf)
        Return Val(Reply)
    End Function

    ''' <summary>
    ''' Reads the channel's trace. The block is '#', one digit n, n digits giving the count of bytes
    ''' that follow, a 4-byte little-endian float with the time between two points, one byte naming
    ''' the channel, 3 reserved bytes, then the points as 16-bit signed integers, high byte first.
    ''' </summary>
    Public Sub ReadWave(ByRef WaveInt() As Integer, ByRef SampleRate As Single, ByVal Channel As Integer)
        Dim Header() As Byte
        Dim Block() As Byte
        Dim Count As Integer
        Dim index As Integer

        SerialPort1.SendCMD(":ACQuire" & Channel & ":MEMory?")
        Header = ReadBytes(2)
        Count = CInt(System.Text.Encoding.ASCII.GetString(ReadBytes(Header(1) - AscW("0"))))
        Block = ReadBytes(Count)
        SampleRate = 1 / BitConverter.ToSingle(Block, 0)
        ReDim WaveInt((Count - 8) \ 2 - 1)
        For index = 0 To UBound(WaveInt)
            ' The high byte goes to the top of an Integer and the shift back carries its sign.
            WaveInt(index) = ((CInt(Block(8 + 2 * index)) << 24) Or (CInt(Block(9 + 2 * index)) << 16)) >> 16
        Next
    End Sub

    ''' <summary>
    ''' Reads Count bytes, waiting for each piece up to the port's ReadTimeout.
    ''' </summary>
    Private Function ReadBytes(ByVal Count As Integer) As Byte()
        Dim Data(Count - 1) As Byte
        Dim Done As Integer = 0
        Do While Done < Count
            Done += SerialPort1.Read(Data, Done, Count - Done)
        Loop
        Return Data
    End Function
End Class
