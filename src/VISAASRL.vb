Option Compare Text
Imports NationalInstruments.VisaNS
''' <summary>
''' Holds one NI-VISA serial session, opened by Connect and shared by every send and read below.
''' portOpenFlag decides whether SendCMD, SendCMD_Bin, GetIDN and Disconnect touch the session.
''' </summary>
Public Class VISAASRL
    Inherits Control
#Region "Global Varibles Define"
    Dim PerformFreq As Int64
    Dim IConnected As Boolean = False
    Declare Function timeGetTime Lib "winmm.dll" () As UInt32
    Declare Function QueryPerformanceCounter Lib "Kernel32" (ByRef X As Int64) As Short
    Declare Function QueryPerformanceFrequency Lib "Kernel32" (ByRef X As Int64) As Short
    Dim portOpenFlag As Boolean = False
    Dim strPortName As String = "ASRL0::INSTR"

    ' This session will be open while the app is open.
    Public mbSession As SerialSession
    Dim ErrMessage As ErrorMessage
    Dim WriteCompleted As Boolean = False
    Dim asyncHandle As IAsyncResult
    ''' <summary>
    ''' SendCMD can use this as the default for an optional parameter only because it is a constant.
    ''' </summary>
    Private Const DefaultSuffix As String = ControlChars.CrLf
    Public ReadOnly Property IsOpen() As Boolean
        Get
            IsOpen = portOpenFlag
        End Get
    End Property

    Public Property PortName() As String
        Get
            PortName = strPortName
        End Get
        Set(ByVal Value As String)
            strPortName = Value
        End Set
    End Property
    ''' <summary>
    ''' This goes straight to mbSession, so reading or setting it before Connect has opened a
    ''' session raises a NullReferenceException.
    ''' </summary>
    Public Property DefaultBufferSize() As Integer
        Set(ByVal value As Integer)
            mbSession.DefaultBufferSize = value
        End Set
        Get
            DefaultBufferSize = mbSession.DefaultBufferSize
        End Get
    End Property
    Public Structure ErrorMessage
        Dim Message As String
        Public Sub Clear()
            Message = ""
        End Sub
    End Structure
    ''' <summary>
    ''' Opens PortName at 115200 baud, 8 data bits, no parity and 1 stop bit, then sends *IDN?. It
    ''' returns True only when the reply contains "AFG" or "FGX", ignoring case. Any other reply, or
    ''' an empty one, disposes the session and returns False.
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
                Try
                    ' A resource that is not serial fails this cast with InvalidCastException,
                    ' which is handled below. A session left open by an earlier pass is let go
                    ' first.
                    Disconnect()
                    mbSession = CType(ResourceManager.GetLocalManager().Open(PortName), SerialSession)

                    ' Sets the default buffer size to 1024
                    mbSession.DefaultBufferSize = 1024
                    ' 9600, 8, None, 1 and None are already the defaults for these attributes

                    mbSession.BaudRate = 115200
                    mbSession.DataBits = 8
                    mbSession.Parity = Parity.None
                    mbSession.StopBits = StopBitType.One
                    ' With this setting a read ends at the session's termination character instead
                    ' of waiting for the buffer to fill.
                    mbSession.ReadTermination = SerialTerminationMethod.TerminationCharacter
                    ' A query that gets no reply fails after 3 seconds instead of waiting
                    ' indefinitely.
                    mbSession.Timeout = 3000

                    ' Set "send end" on write. Suffix sends Hex 0A or LF
                    ' SendEndEnabled is already the default value for this attribute
                    mbSession.SendEndEnabled = True

                    ' Now the serial port is opened and can be used for I/O

                    portOpenFlag = True
                Catch exCast As InvalidCastException
                    ' Non-serial resource selected.
                    MessageBox.Show("Resource selected must be a message-based session")
                Catch tie As Reflection.TargetInvocationException
                    'Serial.ReadString Method cannot be performed while other data is pending
                Catch ex As Exception
                    MessageBox.Show(ex.ToString())
                Finally
                    ' This sits in Finally so the cursor is reset whether or not the open
                    ' succeeded.
                    Cursor.Current = Cursors.Default
                End Try
                ' This runs even when the open above failed. With portOpenFlag still False, GetIDN
                ' throws a plain Exception, and the handler below passes it to the caller.
                idn = GetIDN()
                Delay(100)
            Catch ex As Exception
                TryTimeCounter += 1
                ' Exception types are matched by exact name, so derived types do not match. The
                ' counter allows one retry on the first UnauthorizedAccessException, so there are
                ' at most two attempts. On an IOException the loop ends with idn empty, so Connect
                ' returns False.
                If ex.GetType.Name = "UnauthorizedAccessException" And TryTimeCounter <= 1 Then
                    needtoTryAgain = True
                ElseIf ex.GetType.Name = "IOException" Then
                    'on succesful checking, but  device not AFG move on.
                Else
                    If portOpenFlag Then
                        mbSession.Dispose()
                        portOpenFlag = False
                    End If
                    Throw ex   ' Let the caller decide what to do
                End If
            End Try
        Loop While needtoTryAgain
        ' *idn? query will return something like (for AFG): "AFG3021C,C033116,SCPI:99.0,FV:1.0.4.8"
        If (InStr(idn, "AFG", CompareMethod.Text) Or InStr(idn, "FGX", CompareMethod.Text)) Then
            ' InStr gives a 1-based position or 0, so any non-zero match from either call makes
            ' the test true.
            Return True
        Else
            If portOpenFlag Then
                mbSession.Dispose()
                portOpenFlag = False
            End If
            Return False
        End If
    End Function
    ''' <summary>
    ''' Disposes the session only when Connect opened it. Errors go back to the caller.
    ''' </summary>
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
            If portOpenFlag Then
                ' Dispose of communications
                mbSession.Dispose()
                portOpenFlag = False
            End If
        Catch ex As Exception
            Throw ex   ' Let the caller decide what to do
        End Try
    End Sub
    ''' <summary>
    ''' Waits at least Delay_mS. It sleeps 10 ms per pass and calls DoEvents, so window messages,
    ''' and event handlers that may call back into this class, run during the wait. A value of 0 or
    ''' less returns at once.
    ''' </summary>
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
                ' Converts counter ticks to milliseconds. For example, 1,000,000 ticks at a
                ' frequency of 10,000,000 gives 100 ms.
                TimeElapsed = (1000 * (CounterEnd - CounterStart)) / PerformFreq
            Loop
        Catch ex As Exception
            Throw ex
        End Try


    End Sub
    ''' <summary>
    ''' Returns True only if the port is open and the write succeeded. A closed port returns False
    ''' with no error. Timeouts return False but are not added to ErrMessage, which keeps growing
    ''' because nothing here clears it.
    ''' </summary>
    Public Function SendCMD(ByVal CommandString As String, Optional ByVal Suffix As String = DefaultSuffix) As Boolean
        Try
            If IsOpen Then 'Make sure not to send a command unless the port is open 
                mbSession.Write(CommandString + Suffix)
                SendCMD = True
            End If
        Catch ex As Exception
            If ex.GetType.Name <> "TimeoutException" Then
                ErrMessage.Message = ErrMessage.Message + ex.Message
            End If
            SendCMD = False
        End Try
    End Function
    ''' <summary>
    ''' Sends the bytes as they are, with no line-ending suffix.
    ''' </summary>
    Public Function SendCMD_Bin(ByRef CommandString() As Byte) As Boolean

        Try
            If IsOpen Then 'Make sure not to send a command unless the port is open 
                mbSession.Write(CommandString)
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
    ''' The caller's array is replaced by the bytes the session returns. Errors are added to
    ''' ErrMessage and give False.
    ''' </summary>
    Public Function ReadByBytes(ByRef InByte ( ) As Byte, Optional ByVal Length As Int64 = 0) As Boolean
        Dim bytesBeingInput As Integer
        Try
            ReDim InByte(0 To bytesBeingInput - 1)
            InByte = If(Length > 0, mbSession.ReadByteArray(Length), mbSession.ReadByteArray())
            If InByte Is Nothing Then
                Return False
            Else
                Return True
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
    ''' inString is cleared first, so a failed read never leaves old text behind. An empty reply
    ''' counts as a failure.
    ''' </summary>
    Public Function ReadIncomBytes(ByRef inString As String) As Boolean
        Try
            inString = ""
            inString = mbSession.ReadString()

            If Len(inString) = 0 Then
                Return False
            Else
                Return True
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
    ''' The literal two-character text \n and \r in Command becomes LF and CR before the write.
    ''' Unlike the methods above, this one has no IsOpen check, and errors are added to ErrMessage
    ''' and then rethrown.
    ''' </summary>
    Public Function SendQuery(ByVal Command As String, ByRef inString As String) As Boolean

        Dim status As Boolean = False
        Dim result As String
        result = ""
        Try

            mbSession.Write(ReplaceCommonEscapeSequences(Command))
            result = mbSession.ReadString()
            If Len(result) > 0 Then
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
        If portOpenFlag = False Then
            Throw New Exception("Port Closed")
        End If

        ' In VB, "\n" is a backslash followed by n. ReplaceCommonEscapeSequences turns it into the
        ' LF that ends the query.
        SendQuery("*IDN?\n", ID)

        GetIDN = ID
    End Function
    ''' <summary>
    ''' For example, "*IDN?\n" (6 characters) becomes "*IDN?" followed by one LF (5 characters plus
    ''' 1).
    ''' </summary>
    Private Function ReplaceCommonEscapeSequences(ByVal s As String) As String
        Return s.Replace("\n", vbLf).Replace("\r", vbCr)
    End Function
    ''' <summary>
    ''' This is the reverse of ReplaceCommonEscapeSequences: LF and CR become visible \n and \r.
    ''' </summary>
    Private Function InsertCommonEscapeSequences(ByVal s As String) As String
        Return (s.Replace(vbLf, "\n").Replace(vbCr, "\r"))
    End Function
#End Region
End Class
