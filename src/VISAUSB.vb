' Wraps a VISA USB instrument session in a Windows Forms control. Connect opens the resource named
' by PortName, sizes its buffers and queue, asserts remote lockout and keeps the session only if
' the instrument's *IDN? reply contains "AFG". SendCMD, SendCMD_Bin and the read methods then talk
' to that session. SendQuery chains SendCMD, a fixed Delay and a string read, and GetIDN is built
' on SendQuery. bnisOpen is the shared gate: it is set only after a successful open and cleared
' whenever the session is disposed. Option Compare Text makes this file's string comparisons
' case-insensitive.
Option Compare Text
Imports System.Text
Imports NationalInstruments.VisaNS
Imports System.Threading
Public Class VISAUSB
    Inherits System.Windows.Forms.Control

    ''' <summary>
    ''' Counts per second from QueryPerformanceFrequency, refreshed on every Delay call and used to
    ''' turn counter ticks into milliseconds.
    ''' </summary>
    Private PerformFreq As Long
    Private IConnected As Boolean = False
    ''' <summary>
    ''' Valid only while bnisOpen is True; after Dispose the reference still points at the closed
    ''' session.
    ''' </summary>
    Public mbSession As UsbSession
    Private bnisOpen As Boolean = False

    ''' <summary>
    ''' Default resource string that Connect opens unless PortName is changed first.
    ''' </summary>
    Private strPortName As String = "USB0::0x2184::0x0011::00000000::INSTR"
    ' ReDEclarations
    <Runtime.InteropServices.DllImport("winmm.dll", EntryPoint:="timeGetTime")> Shared Function timeGetTime() As UInteger
    End Function
    ' High Precision timer declarations
    <Runtime.InteropServices.DllImport("Kernel32")> _
    Public Shared Function QueryPerformanceCounter(ByRef X As Long) As Short
    End Function

    <Runtime.InteropServices.DllImport("Kernel32")> _
    Public Shared Function QueryPerformanceFrequency(ByRef X As Long) As Short
    End Function

    Public Structure ErrorMessage
        Dim Message As String
        Public Sub Clear()
            Message = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Failure texts are appended here with no separator, so several errors run together; nothing
    ''' in this class calls Clear.
    ''' </summary>
    Private ErrMessage As ErrorMessage
    ''' <summary>
    ''' Appended to every text command unless the caller passes another suffix, so SendCMD("*IDN?")
    ''' writes "*IDN?" followed by a carriage return.
    ''' </summary>
    Const DefaultSuffix As String = vbCr

#Region "class property"
    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return bnisOpen
        End Get
    End Property
    Public Property PortName() As String
        Get
            Return strPortName
        End Get
        Set(ByVal value As String)
            strPortName = value
        End Set
    End Property
#End Region

#Region "GPIB functions"
    'Opens the device using visa
    Public Function Connect() As Boolean
        Dim IDN As String
        Dim ErrCnt As Integer
        ' Set only for the first UnauthorizedAccessException, so the open is tried at most twice
        ' for that error.
        Dim needtoTryAgain As Boolean
        IDN = ""
        ErrCnt = 0
        needtoTryAgain = False
        Do
            needtoTryAgain = False
            Try
                Try
                    ' Create a new UsbSession using the default USBTMC raw-USB resource string,
                    ' after letting go of one that an earlier pass left open.
                    If bnisOpen Then mbSession.Dispose()
                    bnisOpen = False
                    ' The cast fails with InvalidCastException if the resource is not a USB
                    ' session; bnisOpen then stays False.
                    mbSession = DirectCast(ResourceManager.GetLocalManager().Open(PortName), UsbSession)
                    mbSession.DefaultBufferSize = 65535
                    mbSession.MaximumInterruptSize = 32767
                    mbSession.SetAttributeInt16(AttributeType.MaxQueueLength, 32767)
                    mbSession.SetAttributeInt32(AttributeType.UsbMaxIntrSize, 65535)
                    ' Makes each write end with the END indicator, so the device can detect the
                    ' end of a message without a terminator byte.
                    mbSession.SendEndEnabled = True
                    bnisOpen = True
                Catch InvExcp As InvalidCastException
                    MessageBox.Show("Resource selected must be a message-based session")
                    ' Slightly different exceptions for .NET and Mono
                Catch exp As System.Reflection.TargetInvocationException
                Catch exp As Exception
                    MessageBox.Show(exp.ToString())
                Finally
                    Cursor.Current = Cursors.Default
                End Try
                ' Asserts remote enable and local lockout before the identity query. Disconnect
                ' later undoes this with go-to-local. When the open failed, GetIDN throws "Port
                ' Closed".
                If bnisOpen Then mbSession.ControlRen(RenMode.AssertAddressAndLlo)
                Delay(200)
                IDN = GetIDN()
                Delay(100)
            Catch ex As Exception
                ErrCnt += 1
                ' ErrCnt is 1 on the first failure, so only that one retries; a second failure of
                ' this type falls through to close the session and rethrow.
                If ex.GetType().Name = "UnauthorizedAccessException" = True And ErrCnt <= 1 Then
                    needtoTryAgain = True
                Else
                    If ex.GetType().Name = "IOException" Then
                        ' Leaves the Try with IDN still empty, so the check below closes the
                        ' session and Connect returns False instead of throwing.
                        Exit Try
                    Else
                        If bnisOpen Then
                            mbSession.ControlRen(RenMode.AddressGtl)
                            mbSession.Dispose()
                            bnisOpen = False
                        End If
                        ' A failed open therefore surfaces as an exception from Connect rather
                        ' than a False result, because GetIDN's "Port Closed" lands here.
                        Throw (ex)
                    End If
                End If
            End Try

        Loop While needtoTryAgain = True
        ' InStr returns the 1-based position or 0, so any reply with "AFG" anywhere, in any case,
        ' counts as a match.
        If InStr(IDN, "AFG", CompareMethod.Text) Then
            Return True
        Else
            If bnisOpen Then
                mbSession.ControlRen(RenMode.AddressGtl)
                mbSession.Dispose()
                bnisOpen = False
            End If
            Return False
        End If
    End Function

    'Closes the currently open session, if any.
    Public Sub Disconnect()
        Try
            If bnisOpen Then
                ' Go-to-local releases the lockout asserted in Connect; the 200 ms wait gives it
                ' time before the session is disposed.
                mbSession.ControlRen(RenMode.AddressGtl)
                Delay(200)
                mbSession.Dispose()
                bnisOpen = False


            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Waits while pumping window messages every 10 ms, so the UI stays responsive but event
    ''' handlers can run during the wait.
    ''' </summary>
    Sub Delay(ByVal Delay_mS As Long)
        Dim lTimer, lCurrent, lTimeDiff As Long
        ' Use the precision timer functions to test time between reads
        Try
            QueryPerformanceFrequency(PerformFreq)
            QueryPerformanceCounter(lTimer)
            ' lTimeDiff starts at 0, so a zero or negative delay returns at once.
            While (lTimeDiff < Delay_mS)
                Thread.Sleep(10)
                Application.DoEvents()
                QueryPerformanceCounter(lCurrent)
                ' Elapsed ms = 1000 × ticks / frequency; at 10,000,000 counts per second,
                ' 2,000,000 ticks gives 200 ms.
                lTimeDiff = (1000 * (lCurrent - lTimer)) / PerformFreq
            End While
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    'Sends and ASCII string command.
    Public Function SendCMD(ByVal CommandString As String, Optional ByVal Suffix As String = DefaultSuffix) As Boolean
        Try
            ' When the session is closed nothing is written and the function returns its default,
            ' False.
            If IsOpen Then
                mbSession.Write(CommandString & Suffix)

                SendCMD = True
            End If
        Catch ex As Exception
            ' Timeouts make the call return False without adding text to ErrMessage.
            If ex.GetType().Name <> "TimeoutException" Then
                ErrMessage.Message = ErrMessage.Message & ex.Message
            End If
            SendCMD = False
        End Try
    End Function

    Public Function SendCMD_Bin(ByRef CommandString() As Byte) As Boolean

        Try
            If IsOpen Then
                mbSession.Write(CommandString)
                SendCMD_Bin = True
            End If
        Catch ex As Exception
            If ex.GetType().Name <> "TimeoutException" Then
                ErrMessage.Message = ErrMessage.Message & ex.Message
            End If
            SendCMD_Bin = False
        End Try
    End Function

    'Reads data form the instrument in blocks of bytes.
    Public Function ReadByBytes(ByRef InByte() As Byte) As Boolean
        Dim Size As Int32
        Try
            ReDim InByte(Size - 1)
            ' The array returned by the read replaces the one just allocated.
            InByte = mbSession.ReadByteArray()
            If InByte Is Nothing Then
                ReadByBytes = False
                Exit Function
            End If
            ReadByBytes = True
        Catch ex As System.TimeoutException
            ErrMessage.Message = ErrMessage.Message & ex.Message
            ReadByBytes = False
        Catch ex As Exception
            ErrMessage.Message = ErrMessage.Message & ex.Message
            ReadByBytes = False
        End Try
    End Function

    'Reads data from the instrument in blocks of bytes.
    Public Function ReadIncomBytes(ByRef InByte() As Byte) As Boolean
        ' Byte overload kept under this name so callers can read bytes or a string with the same
        ' call.
        ReadIncomBytes = ReadByBytes(InByte)
    End Function

    'Reads data from the instrument in blocks of bytes.
    Public Function ReadIncomBytes(ByRef inString As String) As Boolean
        Try
            inString = ""
            inString = mbSession.ReadString
            ' An empty reply is treated as failure, the same as an error.
            If Len(inString) = 0 Then
                ReadIncomBytes = False
                Exit Function
            End If
            ReadIncomBytes = True
        Catch ex As System.TimeoutException

            ErrMessage.Message = ErrMessage.Message & ex.Message
            ReadIncomBytes = False
        Catch ex As Exception
            ErrMessage.Message = ErrMessage.Message & ex.Message
            ReadIncomBytes = False
        End Try
    End Function

    'Sends Query to device a returns the response if any.
    Public Function SendQuery(ByVal Command As String, ByRef inString As String, _
                Optional ByVal Delay_mS As Long = 10, Optional ByVal EOFChar As Char = ControlChars.Cr, _
                 Optional ByVal TimeOut_S As Integer = 1) As Boolean
        SendQuery = False
        Dim inbuffer As String
        inbuffer = ""

        'make use of the new readincombytes overloading procedure.
        Try
            ' The result of SendCMD is not checked; a failed write shows up as an empty read and a
            ' False return.
            SendCMD(Command)
            ' Fixed 500 ms wait before reading, whatever Delay_mS is passed.
            Delay(500)
            ReadIncomBytes(inbuffer)

            If Len(inbuffer) > 0 Then
                SendQuery = True
            Else
                SendQuery = False
            End If
        Catch ex As Exception
            ErrMessage.Message = ErrMessage.Message & ex.Message
            SendQuery = False
            Throw (ex)

        End Try


        ' Reached only when no exception was rethrown; inString gets the reply or an empty string.
        inString = inbuffer
    End Function

    'Queries the instrument to get its identity.
    Public Function GetIDN() As String
        ' Throws a plain Exception, which Connect's outer handler closes the session for and
        ' rethrows.
        If bnisOpen = False Then
            Throw (New Exception("Port Closed"))
        Else
            Dim R As String = ""
            SendQuery("*IDN?", R)
            Return R

        End If
    End Function
#End Region
End Class
