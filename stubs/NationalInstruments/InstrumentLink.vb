' Stand-in for NI's drivers: the I/O of a VISA session or a GPIB device goes over TCP to the
' instrument that the environment variable NI_INSTRUMENT_ADDRESS names as host:port.
Namespace NationalInstruments

    Friend Class InstrumentLink
        Private Client As System.Net.Sockets.TcpClient
        Private Stream As System.Net.Sockets.NetworkStream

        Public Sub New()
            Dim Address As String = Environment.GetEnvironmentVariable("NI_INSTRUMENT_ADDRESS")
            If String.IsNullOrEmpty(Address) Then
                Throw New InvalidOperationException("NI_INSTRUMENT_ADDRESS names no instrument (host:port)")
            End If
            Dim Parts() As String = Address.Split(":"c)
            Client = New System.Net.Sockets.TcpClient(Parts(0), CInt(Parts(1)))
            Stream = Client.GetStream()
        End Sub

        ''' <summary>
        ''' The longest wait for a read, in milliseconds.
        ''' </summary>
        Public Property Timeout() As Integer
            Get
                Return Stream.ReadTimeout
            End Get
            Set(ByVal value As Integer)
                Stream.ReadTimeout = value
            End Set
        End Property

        Public Sub Write(ByVal Data() As Byte)
            Stream.Write(Data, 0, Data.Length)
        End Sub

        Public Sub Write(ByVal Text As String)
            Write(Text.Select(Function(c) CByte(AscW(c) And &HFF)).ToArray())
        End Sub

        ''' <summary>
        ''' Reads until Count bytes have come or a LF ends the reply.
        ''' </summary>
        Public Function Read(ByVal Count As Integer) As Byte()
            Dim Data As New List(Of Byte)
            Dim Value As Integer
            Do While Data.Count < Count
                Value = Stream.ReadByte()
                If Value < 0 Then Exit Do
                Data.Add(CByte(Value))
                If Value = 10 Then Exit Do
            Loop
            Return Data.ToArray()
        End Function

        Public Function ReadString(ByVal Count As Integer) As String
            Return New String(Read(Count).Select(Function(b) ChrW(b)).ToArray())
        End Function

        Public Sub Close()
            Client.Close()
        End Sub
    End Class
End Namespace
