' Stand-in for a GDS oscilloscope on a serial port. It serves the program end of a pty pair whose
' path is its first argument; the next arguments are the time base in seconds per division, then
' for channel 1 and channel 2 a sine's frequency in Hz and amplitude in raw counts (25 a division):
'   mono GDSStandIn.exe /tmp/gds-pty 0.001 50 100 500 50
' It answers *IDN? with its identity, :TIMebase:SCALe? with its time base (set by
' :TIMebase:SCALe <value>), and :ACQuire1:MEMory? and :ACQuire2:MEMory? with a block of 4000
' points across 20 divisions: '#', one digit n, n digits giving the count of bytes that follow, a
' 4-byte little-endian float with the time between two points, one byte naming the channel, 3
' reserved bytes, then the points as 16-bit signed integers, high byte first. Text replies end with LF.
Module Program
    Private Const Identity As String = "Stand-in,GDS-0000,0,1.00"
    Private Const Points As Integer = 4000
    Private Timebase As Double = 0.001
    Private Frequency() As Double = {50, 500}
    Private Amplitude() As Double = {100, 50}

    Sub Main(ByVal Args() As String)
        Dim Command As New Text.StringBuilder
        Dim Value As Integer
        If Args.Length > 1 Then Timebase = Val(Args(1))
        If Args.Length > 5 Then
            Frequency = {Val(Args(2)), Val(Args(4))}
            Amplitude = {Val(Args(3)), Val(Args(5))}
        End If
        ' Mono's FileStream shares one buffer between reads and writes, so each way has its own.
        Dim Input As New IO.FileStream(Args(0), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite, 1)
        Dim Output As New IO.FileStream(Args(0), IO.FileMode.Open, IO.FileAccess.Write, IO.FileShare.ReadWrite, 1)
        Do
            Value = Input.ReadByte()
            If Value < 0 Then Exit Do
            If Value = 13 OrElse Value = 10 Then
                Answer(Output, Command.ToString().Trim())
                Command.Clear()
            Else
                Command.Append(ChrW(Value))
            End If
        Loop
    End Sub

    Private Sub Answer(ByVal Output As IO.Stream, ByVal Command As String)
        Dim Reply() As Byte = Nothing
        Select Case Command.ToUpperInvariant()
            Case ""
            Case "*IDN?"
                Reply = Text.Encoding.ASCII.GetBytes(Identity & vbLf)
            Case ":TIMEBASE:SCALE?"
                Reply = Text.Encoding.ASCII.GetBytes(Timebase.ToString("0.000E+00", Globalization.CultureInfo.InvariantCulture) & vbLf)
            Case ":ACQUIRE1:MEMORY?"
                Reply = Block(1)
            Case ":ACQUIRE2:MEMORY?"
                Reply = Block(2)
            Case Else
                If Command.ToUpperInvariant().StartsWith(":TIMEBASE:SCALE ") Then
                    Timebase = Val(Command.Substring(16))
                End If
        End Select
        If Reply IsNot Nothing Then
            Output.Write(Reply, 0, Reply.Length)
            Output.Flush()
        End If
    End Sub

    ''' <summary>
    ''' The channel's trace: Points points across 20 divisions of the time base.
    ''' </summary>
    Private Function Block(ByVal Channel As Integer) As Byte()
        Dim Interval As Single = CSng(20 * Timebase / Points)
        Dim Data As New List(Of Byte)
        Dim Sample As Short
        Dim index As Integer
        Data.AddRange(Text.Encoding.ASCII.GetBytes("#4" & (8 + 2 * Points).ToString("0000")))
        Data.AddRange(BitConverter.GetBytes(Interval))
        Data.AddRange({CByte(Channel), 0, 0, 0})
        For index = 0 To Points - 1
            Sample = CShort(Math.Round(Amplitude(Channel - 1) * Math.Sin(2 * Math.PI * Frequency(Channel - 1) * index * Interval)))
            Data.Add(CByte((Sample >> 8) And &HFF))
            Data.Add(CByte(Sample And &HFF))
        Next
        Return Data.ToArray()
    End Function
End Module
