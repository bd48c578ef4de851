Option Compare Text
''' <summary>
''' A SerialPort with added connect, command and query helpers. The caller sets the inherited
''' PortName before calling Connect.
''' </summary>
Public Class VBCOM
    Inherits System.IO.Ports.SerialPort
#Region "Global Varibles Define"
    Dim PerformFreq As Int64
    Dim IConnected As Boolean = False
    Declare Function timeGetTime Lib "winmm.dll" () As UInt32
    Declare Function QueryPerformanceCounter Lib "Kernel32" (ByRef X As Int64) As Short
    Declare Function QueryPerformanceFrequency Lib "Kernel32" (ByRef X As Int64) As Short
    Dim ErrMessage As ErrorMessage
    Structure ErrorMessage
        Dim Message As String

        Public Sub Clear()
            Message = ""
        End Sub
    End Structure
    ''' <summary>
    ''' Configures and opens the port only if it is not already open. If it is already open, idn
    ''' stays empty, so Connect closes the port and returns False. It returns True only for replies
    ''' containing "AFG", "MCF", "MFG" or "FGX".
    ''' </summary>
    Public Function Connect() As Boolean
        Dim TryTimeCounter As Integer
        TryTimeCounter = 0
        Dim needtoTryAgain As Boolean = False
        Dim idn As String
        idn = ""
        Do
            needtoTryAgain = False
            Try
                If Not Me.IsOpen() Then
                    Me.BaudRate = 115200
                    Me.DataBits = 8
                    Me.StopBits = System.IO.Ports.StopBits.One
                    Me.Parity = System.IO.Ports.Parity.None
                    Me.Handshake = IO.Ports.Handshake.None
                    ' This is 1,048,576 bytes. It is set before Open together with the other
                    ' settings.
                    Me.ReadBufferSize = 1024 * 1024
                    Delay(100)
                    Me.Open()
                    Delay(200)
                    idn = GetIDN()

                End If
            Catch ex As Exception

                TryTimeCounter += 1
                ' The counter allows up to 10 retries on UnauthorizedAccessException, so Open is
                ' tried at most 11 times, with a 100 ms wait before each try. The 11th failure is
                ' rethrown. An IOException ends the loop with idn empty, so the port is closed and
                ' False is returned.
                If ex.GetType.Name = "UnauthorizedAccessException" And TryTimeCounter <= 10 Then
                    needtoTryAgain = True

                ElseIf ex.GetType.Name = "IOException" Then
                    'on succesful checking, but  device not AFG move on.
                Else
                    Throw ex   ' Let the caller decide what to do
                End If

            End Try
        Loop While needtoTryAgain
        ' *idn? query will return something like (for AFG): "AFG3021C,C033116,SCPI:99.0,FV:1.0.4.8"
        If (InStr(idn, "AFG", CompareMethod.Text) Or InStr(idn, "MCF", CompareMethod.Text) Or InStr(idn, "MFG", CompareMethod.Text) Or InStr(idn, "FGX", CompareMethod.Text)) Then
            Return True
        Else
            If Me.IsOpen() Then
                Me.Close()
            End If
            Return False
        End If

    End Function
    Public Sub Disconnect()
        ' Sub Name: Disconnect()
        ' Inputs:
        ' Outputs: None
        ' Returns: Nothing
        ' Calls: 
        ' Called by: 
        ' Example: VBCom1.PortClose   
        ' Description: disconnects serial communications to AFG
        Try
            ' The 500 ms pause follows only an actual close, so a Connect right after Disconnect
            ' waits for it.
            If Me.IsOpen() Then
                Me.Close()
                Delay(500)
            End If
        Catch ex As Exception
            Throw ex   ' Let the caller decide what to do
        End Try
    End Sub
    Public Sub Delay(ByVal Delay_mS As Int64)
        ' Sub Name: Delay()
        ' Inputs: Delay_mS in milliseconds
        ' Outputs: None
        ' Returns: Nothing
        ' Calls: QueryPerformanceFrequency,QueryPerformanceCounter, Application.DoEvents
        ' Called by: Anything
        ' Example: If required, first wait 2 seconds, another 2 seconds   
        ' Description: Replacement for vb's own sleep function.  This function gets the computer system counter value,
        '              then waits until it has increased by the required value.  VB6's sleep function which delayed by blocking 
        '              windows events. This did not and also used the more accurate high resolution timer
        Dim CounterStart, CounterEnd As Int64
        Dim TimeElapsed As Int64
        Try
            'Find one-time value for Frequency - used to calculate resolution
            QueryPerformanceFrequency(PerformFreq)

            QueryPerformanceCounter(CounterStart) ' Get current (start) tick count 
            Do While TimeElapsed < Delay_mS        ' Form of wait loop
                System.Threading.Thread.Sleep(10)
                Application.DoEvents()                 ' Allow system message processing 
                QueryPerformanceCounter(CounterEnd)    ' Update tick count
                TimeElapsed = (1000 * (CounterEnd - CounterStart)) / PerformFreq
            Loop
        Catch ex As Exception
            Throw ex
        End Try


    End Sub
    Public Function SendCMD(ByVal CommandString As String, Optional ByVal Suffix As String = ControlChars.CrLf) As Boolean
        Try
            If Me.IsOpen Then 'Make sure not to send a command unless the port is open 
                Me.Write(CommandString + Suffix)
                SendCMD = True
            End If
        Catch ex As Exception
            If ex.GetType.Name <> "TimeoutException" Then
                ErrMessage.Message = ErrMessage.Message + ex.Message
            End If
            SendCMD = False
        End Try
    End Function
    Public Function SendCMD_Bin(ByRef CommandString() As Byte) As Boolean

        Try
            If Me.IsOpen Then 'Make sure not to send a command unless the port is open 
                Me.Write(CommandString, 0, CommandString.Length)
                SendCMD_Bin = True
            End If
        Catch ex As Exception
            If ex.GetType.Name <> "TimeoutException" Then
                ErrMessage.Message = ErrMessage.Message + ex.Message
            End If
            SendCMD_Bin = False
        End Try
    End Function

    ''' <summary>
    ''' Does not block. It copies only what is already buffered, and leaves InByte unchanged and
    ''' returns False when nothing is waiting.
    ''' </summary>
    Public Function ReadByBytes(ByRef InByte ( ) As Byte) As Boolean


        Dim bytesBeingInput As Integer
        Try
            bytesBeingInput = Me.BytesToRead
            If bytesBeingInput > 0 Then
                ReDim InByte(0 To bytesBeingInput - 1)
                Me.Read(InByte, 0, bytesBeingInput)
                Return True
            Else
                Return False
            End If
        Catch ex As TimeoutException
            ErrMessage.Message = ErrMessage.Message + ex.Message
            Return False
        Catch ex As Exception
            ErrMessage.Message = ErrMessage.Message + ex.Message
            Return False
        End Try

    End Function

    Public Function ReadIncomBytes(ByRef InByte ( ) As Byte) As Boolean
        ReadIncomBytes = ReadByBytes(InByte)
    End Function
    ''' <summary>
    ''' Does not block. inString keeps its old value when nothing is waiting.
    ''' </summary>
    Public Function ReadIncomBytes(ByRef inString As String) As Boolean
        Dim bytesBeingInput As Integer
        Try
            bytesBeingInput = Me.BytesToRead
            If bytesBeingInput > 0 Then
                inString = Me.ReadExisting()
                Return True
            Else
                Return False
            End If
        Catch ex As TimeoutException

            ErrMessage.Message = ErrMessage.Message + ex.Message
            Return False
        Catch ex As Exception
            ErrMessage.Message = ErrMessage.Message + ex.Message
            Return False
        End Try


    End Function
    ''' <summary>
    ''' After sending, polls every Delay_mS until BytesMustRecieve bytes are buffered or TimeOut_S
    ''' has passed since the send began, then reads whatever has arrived. It returns True whenever
    ''' the send succeeded, even after a timeout or an empty read.
    ''' </summary>
    Public Function SendQuery(ByVal Command As String, ByRef inbyte ( ) As Byte, Optional ByVal Delay_mS As Int64 = 50, Optional ByVal BytesMustRecieve As Integer = 0, Optional ByVal TimeOut_S As Integer = 1) As Boolean

        Dim ReadLength As Integer
        Dim status As Boolean = False
        Dim CounterStart As Int64

        Dim ReadCompleted As Boolean = False
        ' Converts seconds to milliseconds to match timeGetTime. For example, 2 becomes 2000,
        ' which is about 40 polls at 50 ms.
        TimeOut_S = TimeOut_S * 1000
        CounterStart = timeGetTime()
        If SendCMD(Command) Then
            Delay(Delay_mS)
            ReadLength = Me.BytesToRead
            ' The timeout is checked before the sleep, so the last wait can run one Delay_mS past
            ' TimeOut_S. With the default of 0 bytes the loop never runs.
            Do Until (ReadLength >= BytesMustRecieve) Or ReadCompleted ' for asynchronous buffer.
                If (timeGetTime() - CounterStart) >= TimeOut_S Then
                    ReadCompleted = True
                Else
                    ReadCompleted = False

                End If
                Delay(Delay_mS)
                ReadLength = Me.BytesToRead
            Loop
            ReadIncomBytes(inbyte)
            status = True
        Else
            status = False
        End If
        SendQuery = status
    End Function

    ''' <summary>
    ''' Collects text until EOFChar (CR by default) appears or TimeOut_S passes, and returns True
    ''' either way once the send succeeded. Errors are added to ErrMessage and rethrown.
    ''' </summary>
    Public Function SendQuery(ByVal Command As String, ByRef inString As String, Optional ByVal Delay_mS As Int64 = 50, Optional ByVal EOFChar As Char = ControlChars.Cr, Optional ByVal TimeOut_S As Integer = 1) As Boolean

        Dim status As Boolean = False
        Dim CounterStart As Int64
        Dim result As String
        Dim ReadCompleted As Boolean = False
        result = ""
        Try
            TimeOut_S = TimeOut_S * 1000
            CounterStart = timeGetTime()
            If SendCMD(Command) Then

                Delay(Delay_mS)
                result = Me.ReadExisting

                Do Until (InStr(result, EOFChar) > 0) Or ReadCompleted ' for asynchronous buffer.
                    If (timeGetTime() - CounterStart) >= TimeOut_S Then
                        ReadCompleted = True
                    Else
                        ReadCompleted = False
                    End If
                    Delay(Delay_mS)
                    result = result + Me.ReadExisting()

                Loop
                ' Picks up any bytes that arrived after the terminator or after the last poll.
                result = result + Me.ReadExisting()
                status = True
            Else
                status = False
            End If
        Catch ex As Exception
            ErrMessage.Message = ErrMessage.Message + ex.Message
            status = False
            Throw ex
        End Try
        inString = result  ' return this read
        Return status

    End Function
    Public Function GetIDN() As String
        ' Sub GetIDN()
        ' Inputs: None
        ' Outputs: returns instrument identifier
        ' Returns: Instrument identifier string (wiv with non printable charaters)
        ' Calls: 
        ' Called by: 
        ' Example:   
        ' Description: Sends out the *IDN? query to the AFG

        Dim ID As String = ""
        ' A closed port throws here, and Connect then passes that error to its caller.
        If Me.IsOpen() = False Then
            Throw New Exception("Serialport Closed")
        End If

        ' SendCMD adds CR LF to the command, and the reply is read until CR, so the returned text
        ' can still contain line-ending characters.
        SendQuery("*IDN?", ID)

        GetIDN = ID
    End Function

#End Region
End Class
