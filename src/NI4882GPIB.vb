' Wraps one NI-488.2 GPIB device, opened at BoardNo and PriAddress, in a WinForms control for
' sending commands and reading replies. Connect opens the device with a 3 s I/O timeout, queries
' *IDN?, and keeps it open only when the reply names AFG or FGX. portOpenFlag is the shared open
' state: the send methods and GetIDN check it, and Connect and Disconnect clear it when they
' dispose the device. Send and read errors are appended to ErrMessage.Message and reported as
' False, except in SendQuery, which also rethrows.
Option Compare Text
Imports NationalInstruments.NI4882

Public Class NI4882GPIB
    Inherits System.Windows.Forms.Control
    Declare Function timeGetTime Lib "winmm.dll" Alias "timeGetTime" () As UInteger
    Declare Function QueryPerformanceCounter Lib "Kernel32" (ByRef X As Long) As Short
    Declare Function QueryPerformanceFrequency Lib "Kernel32" (ByRef X As Long) As Short
    ''' <summary>
    ''' Counter ticks per second, refreshed by Delay on each call and used to turn tick differences
    ''' into milliseconds.
    ''' </summary>
    Private PerformFreq As Long
    Private IConnected As Boolean = False
    Private portOpenFlag As Boolean = False
    Private strPortName As String = "10"
    Private PriAddress As Integer = 10
    Public GpibDevice As NationalInstruments.NI4882.Device
    Public BoardNo As Integer = 0
    Private ErrMessage As ErrorMessage
    Private WriteCompleted As Boolean = False
    Private WriteFailed As Boolean = False
    Private asyncHandle As IAsyncResult
    Private Const DefaultSuffix As String = vbCrLf

    ReadOnly Property IsOpen As Boolean
        Get
            Return portOpenFlag
        End Get
    End Property

    Property PortName() As String
        Get
            Return strPortName
        End Get
        Set(ByVal Value As String)
            strPortName = Value
        End Set
    End Property
    Property PrimaryAddress() As Integer
        Get
            Return PriAddress
        End Get
        Set(ByVal Value As Integer)
            PriAddress = Value
        End Set
    End Property

    Public Function Connect() As Boolean
        Dim intCount As Integer
        Dim IDN As String
        intCount = 0
        Dim _Continue As Boolean = False
        IDN = ""

        ' Loops a second time only for an UnauthorizedAccessException on the first failure. An
        ' IOException ends the loop with IDN still empty, so Connect returns False.
        Do
            _Continue = False

            Try
                Try
                    ' If the constructor fails, the error is only shown and portOpenFlag stays
                    ' False. GetIDN then throws "Port Closed", which reaches the outer handler and
                    ' is rethrown. A retry first lets go of the device that the failed try opened.
                    Disconnect()
                    GpibDevice = New NationalInstruments.NI4882.Device(BoardNo, PriAddress)
                    GpibDevice.IOTimeout = TimeoutValue.T3s
                    portOpenFlag = True
                Catch ex As System.InvalidCastException
                    MsgBox(ex.ToString)
                Catch ex As System.Reflection.TargetInvocationException

                Catch ex As System.Exception
                    MessageBox.Show(ex.ToString)
                Finally
                    System.Windows.Forms.Cursor.Current = Cursors.Default
                End Try
                IDN = GetIDN()
                Delay(100)

            Catch ex As System.Exception
                intCount += 1
                If ((ex.GetType.Name = "UnauthorizedAccessException") And (intCount <= 1)) Then
                    _Continue = True
                ElseIf ex.GetType.Name = "IOException" Then
                Else : If portOpenFlag Then GpibDevice.Dispose() : portOpenFlag = False
                    Throw ex
                End If
            End Try
        Loop Until _Continue = False
        ' InStr returns a position, or 0 when the text is absent, and a nonzero Or result counts
        ' as True. For example, "X,AFG31022,..." gives 3 Or 0 = 3, so the device stays open.
        If (InStr(IDN, "AFG", CompareMethod.Text) Or InStr(IDN, "FGX", CompareMethod.Text)) Then
            Return True
        Else
            If portOpenFlag Then GpibDevice.Dispose() : portOpenFlag = False
            Return False
        End If
    End Function

    Public Sub Disconnect()
        Try
            If portOpenFlag Then GpibDevice.Dispose() : portOpenFlag = False
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Waits without freezing the UI by sleeping in 10 ms slices and pumping messages between them.
    ''' The wait can overrun by about one slice, and Delay(0) returns at once.
    ''' </summary>
    Public Sub Delay(ByVal Delay_mS As Long)
        Try
            Dim T1 As Long, T2 As Long, DelayTime As Long
            QueryPerformanceFrequency(PerformFreq)
            QueryPerformanceCounter(T1)
            Do While DelayTime < Delay_mS
                System.Threading.Thread.Sleep(10)
                Application.DoEvents()
                QueryPerformanceCounter(T2)
                ' Converts elapsed ticks to milliseconds. At 10,000,000 ticks per second, a gap of
                ' 1,000,000 ticks gives 1000 * 1,000,000 / 10,000,000 = 100 ms.
                DelayTime = CLng((1000 * (T2 - T1)) / PerformFreq)
            Loop
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Appends Suffix, which is CR LF by default, to the command. When the port is closed nothing
    ''' is written and the function returns False.
    ''' </summary>
    Public Function SendCMD(ByVal CommandString As String, Optional ByVal Suffix As String = vbCrLf) As Boolean
        Try
            If IsOpen Then
                GpibDevice.Write(CommandString & Suffix)
                Return True
            End If
        Catch ex As System.Exception
            ' A timeout still returns False but is not recorded, so ErrMessage holds only other
            ' failures.
            If ex.GetType.Name <> "TimeoutException" Then
                ErrMessage.Message = ErrMessage.Message & ex.Message
            End If
            Return False
        End Try
    End Function

    Public Function SendCMD_Bin(ByRef CommandString() As Byte) As Boolean
        Try
            If IsOpen Then
                GpibDevice.Write(CommandString)
                ' Blocks until the driver reports that the write has finished, so True means the
                ' whole buffer was sent.
                GpibDevice.Wait(GpibStatusFlags.IOComplete)
                Return True

            End If
        Catch ex As System.Exception
            If ex.GetType.Name <> "TimeoutException" Then
                ErrMessage.Message = ErrMessage.Message & ex.Message
            End If
            Return False
        End Try
    End Function

    Public Function SendCMD_Bin_Asynchronous(ByRef CommandString() As Byte) As Boolean
        Try
            If IsOpen Then
                GpibDevice.SynchronizeCallbacks = True
                ' The flags are reset before BeginWrite so that a previous call's outcome cannot
                ' end the wait loop early.
                WriteCompleted = False
                WriteFailed = False

                asyncHandle = GpibDevice.BeginWrite(CommandString, AddressOf OnWriteComplete, Nothing)
                ' Messages are pumped until OnWriteComplete sets WriteCompleted after EndWrite
                ' succeeds, or WriteFailed when it throws.
                Do Until WriteCompleted Or WriteFailed
                    Application.DoEvents()
                Loop

                Return WriteCompleted
            End If
        Catch ex As Exception
            ErrMessage.Message = ErrMessage.Message & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs when the asynchronous write ends. EndWrite raises any error from the transfer, and
    ''' setting either flag releases the loop in SendCMD_Bin_Asynchronous.
    ''' </summary>
    Private Sub OnWriteComplete(ByVal result As IAsyncResult)
        Try
            GpibDevice.EndWrite(result)
            WriteCompleted = True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            WriteFailed = True
        End Try
    End Sub

    ''' <summary>
    ''' With a positive Length, reads at most that many bytes. Otherwise it reads until the device
    ''' ends the message. A Nothing result or any exception gives False.
    ''' </summary>
    Public Function ReadByBytes(ByRef InByte() As Byte, Optional ByVal Length As Long = 0) As Boolean
        Dim nCount As Integer
        Try
            ' This empty array is replaced by the read result on the next line.
            ReDim InByte(nCount - 1)
            InByte = If(Length > 0, GpibDevice.ReadByteArray(Length), GpibDevice.ReadByteArray())
            If InByte Is Nothing Then Return False
            Return True
        Catch ex As TimeoutException
            ErrMessage.Message = ErrMessage.Message & ex.Message
            Return False
        Catch ex2 As System.Exception
            ErrMessage.Message = ErrMessage.Message & ex2.Message
            Return False
        End Try
    End Function

    Public Function ReadIncomBytes(ByRef InByte() As Byte) As Boolean
        Return ReadByBytes(InByte)
    End Function

    ''' <summary>
    ''' An empty reply is treated as a failure, the same as an exception.
    ''' </summary>
    Public Function ReadIncomBytes(ByRef inString As String) As Boolean
        Try
            inString = ""
            inString = GpibDevice.ReadString()
            If Len(inString) = 0 Then Return False
            Return True
        Catch ex As TimeoutException
            ErrMessage.Message = ErrMessage.Message & ex.Message
            Return False
        Catch ex2 As System.Exception
            ErrMessage.Message = ErrMessage.Message & ex2.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Turns the literal text \n and \r in Command into real LF and CR before writing, then reads
    ''' one reply. On an exception the error is recorded and rethrown, so inString is left
    ''' unchanged.
    ''' </summary>
    Public Function SendQuery(ByVal Command As String, ByRef inString As String) As Boolean
        SendQuery = False
        Dim rdString As String
        rdString = ""
        Try
            GpibDevice.Write(ReplaceCommonEscapeSequences(Command))
            rdString = GpibDevice.ReadString()
            If Len(rdString) > 0 Then
                SendQuery = True
            Else : SendQuery = False
            End If
        Catch ex As System.Exception
            ErrMessage.Message = ErrMessage.Message & ex.Message
            SendQuery = False
            Throw ex
        End Try
        inString = rdString
    End Function

    Public Function GetIDN() As String
        GetIDN = ""
        If Not portOpenFlag Then
            Throw New Exception("Port Closed")
        End If
        ' "*IDN?\n" goes out as *IDN? followed by a LF character. The reply is written straight
        ' into the function's return value through the ByRef argument.
        SendQuery("*IDN?\n", GetIDN)
    End Function
    '*****************************************************************
    Private Function ReplaceCommonEscapeSequences(ByVal s As String) As String
        ' Replaces the two-character sequences backslash-n and backslash-r, because Visual Basic
        ' string literals have no escape sequences of their own.
        Return s.Replace("\n", vbLf).Replace("\r", vbCr)
    End Function
    '*****************************************************************
    Private Function InsertCommonEscapeSequences(ByVal s As String) As String
        ' Inverse of ReplaceCommonEscapeSequences, turning real LF and CR characters back into the
        ' visible text \n and \r.
        Return s.Replace(vbLf, "\n").Replace(vbCr, "\r")
    End Function
    ''' <summary>
    ''' Collects error text across calls. Message starts as Nothing, which the &amp; operator treats
    ''' as an empty string, and only Clear resets it.
    ''' </summary>
    Structure ErrorMessage
        Public Message As String
        Public Sub Clear()
            Message = ""
        End Sub
    End Structure
End Class
