Option Compare Text
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class VBSOCKET
    Inherits System.Net.Sockets.TcpClient
    Declare Function timeGetTime Lib "winmm.dll" Alias "timeGetTime" () As UInteger
    Declare Function QueryPerformanceCounter Lib "Kernel32" (ByRef X As Long) As Short
    Declare Function QueryPerformanceFrequency Lib "Kernel32" (ByRef X As Long) As Short
    Private PerformFreq As Long
    Private IConnected As Boolean = False
    Private ErrMessage As ErrorMessage
    Private ReadCompleted As Boolean = False
    Private IPAddress As String
    Private IPPort As Integer = 1026
    Property LanIPAddress() As String
        Get
            Return IPAddress
        End Get
        Set(ByVal Value As String)
            IPAddress = Value
        End Set
    End Property
    Public Function ConnectDevice() As Boolean
        Dim IDN As String = ""
        Do
            Try
                If Me.Connected = False Then
                    Me.Connect(Me.IPAddress, Me.IPPort)
                    Me.GetStream.ReadTimeout = 3000
                    Me.GetStream.WriteTimeout = 60000
                    If Me.Connected = True Then
                        IDN = Me.GetIDN
                    End If
                End If
                Exit Do
            Catch ex As Exception
                Throw ex
            End Try
        Loop

        If Me.Connected = True Then
            If (InStr(IDN, "AFG", CompareMethod.Text) Or InStr(IDN, "MCF", CompareMethod.Text) Or InStr(IDN, "MFG", CompareMethod.Text) Or InStr(IDN, "FGX", CompareMethod.Text)) Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Sub Disconnect()
        Try
            If Me.Connected = True Then
                Me.GetStream.Close()
                Me.Close()
                Delay(500)
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    Public Sub Delay(ByVal Delay_mS As Long)
        Try
            Dim T1 As Long, T2 As Long, DelayTime As Long
            QueryPerformanceFrequency(PerformFreq)
            QueryPerformanceCounter(T1)
            Do While DelayTime < Delay_mS
                System.Threading.Thread.Sleep(10)
                Application.DoEvents()
                QueryPerformanceCounter(T2)
                DelayTime = CLng((1000 * (T2 - T1)) / PerformFreq)
            Loop
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub
    'return Wait OPC or not
    Public Function DataProcess() As Boolean
        Dim DataProcessFalg As Boolean = False
        Dim Buffer As Byte()
        Dim BuffLen As Integer = 1024
        ReDim Buffer(BuffLen)
        Try
            If Me.Connected = True Then
                Delay(3000)
                Dim stream As NetworkStream
                Dim Length As Integer
                stream = Me.GetStream
                stream.ReadTimeout = 20000
                Length = Me.GetStream.Read(Buffer, 0, Buffer.Length)
                Dim Str1 As String = System.Text.Encoding.ASCII.GetString(Buffer, 0, Length)
                If String.Compare(Str1, "done") = 0 Then
                    DataProcessFalg = True
                End If
            End If
        Catch ex As Exception
            ErrMessage.Message = ErrMessage.Message & ex.Message
            Return False
        End Try
        Return DataProcessFalg
    End Function

    Private Sub OnReadComplete(ByVal result As IAsyncResult)
        Try
            Me.GetStream.EndRead(result)
            ReadCompleted = True

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Public Function SendCMD(ByVal CommandString As String, Optional ByVal Suffix As String = vbCrLf) As Boolean
        Dim sendBuffer As Byte()
        Try
            If Connected Then
                Try
                    Dim stream As NetworkStream = Me.GetStream
                    sendBuffer = System.Text.Encoding.Default.GetBytes(CommandString & Suffix)
                    stream.Write(sendBuffer, 0, sendBuffer.Length)
                Catch ex As Exception
                    ErrMessage.Message = ErrMessage.Message & ex.Message
                End Try
                Return True
            End If
        Catch ex As System.Exception
            ErrMessage.Message = ErrMessage.Message & ex.Message
            Return False
        End Try
    End Function

    Public Function SendCMD_Bin(ByRef CommandString() As Byte) As Boolean
        Try
            If Connected Then
                Try
                    Dim stream As NetworkStream = Me.GetStream
                    stream.Write(CommandString, 0, CommandString.Length)
                Catch ex As Exception
                    ErrMessage.Message = ErrMessage.Message & ex.Message
                End Try
                Return True
            End If
        Catch ex As System.Exception
            ErrMessage.Message = ErrMessage.Message & ex.Message
            Return False
        End Try

    End Function

    Public Function ReadByBytes(ByRef InByte() As Byte) As Boolean
        Dim nCount As Integer
        Try
            nCount = Me.Available
            If nCount > 0 Then
                ReDim InByte(nCount - 1)
                Dim stream As NetworkStream = Me.GetStream
                stream.Read(InByte, 0, InByte.Length)
                Return True
            End If
            Return False
        Catch ex As System.Exception
            ErrMessage.Message = ErrMessage.Message & ex.Message
            Return False
        End Try
    End Function

    Public Function ReadIncomBytes(ByRef InByte() As Byte) As Boolean
        Return ReadByBytes(InByte)
    End Function

    Public Function ReadIncomBytes(ByRef inString As String) As Boolean
        Dim recBuffer(1024) As Byte
        Dim Length As Integer
        Try
            While Not (Me.GetStream.DataAvailable)
                Application.DoEvents()
            End While
            Length = Me.GetStream.Read(recBuffer, 0, recBuffer.Length)
            inString = System.Text.Encoding.ASCII.GetString(recBuffer, 0, Length)
            Return True
        Catch ex As Exception
            ErrMessage.Message = ErrMessage.Message & ex.Message
            Return False
        End Try
    End Function

    Public Function SendQuery(ByVal Command As String, ByRef inbyte() As Byte, Optional ByVal Delay_mS As Long = 50, Optional ByVal BytesMustRecieve As Integer = 0, Optional ByVal TimeOut_S As Integer = 1) As Boolean
        SendQuery = False
        Dim timeStamp As Long

        TimeOut_S = TimeOut_S * 1000
        timeStamp = timeGetTime()

        If SendCMD(ReplaceCommonEscapeSequences(Command)) Then
            Delay(Delay_mS)
            Me.GetStream.Read(inbyte, 0, inbyte.Length)
            Return True
        Else
            Return False
        End If
    End Function

    Public Function SendQuery(ByVal Command As String, ByRef inString As String, Optional Delay_mS As Long = 50, Optional ByVal EOFChar As Char = ControlChars.Cr, Optional ByVal TimeOut_S As Integer = 1) As Boolean
        SendQuery = False
        Dim recBuffer() As Byte
        Dim rdString As String
        Dim RcvLength As Integer
        ReDim recBuffer(1024)
        rdString = ""

        Try
            Dim timeStamp As Long
            TimeOut_S = TimeOut_S * 1000
            timeStamp = timeGetTime()

            If SendCMD(ReplaceCommonEscapeSequences(Command)) Then
                Delay(Delay_mS)
                RcvLength = Me.GetStream.Read(recBuffer, 0, recBuffer.Length)
                rdString = System.Text.Encoding.ASCII.GetString(recBuffer, 0, RcvLength)
                SendQuery = True
            Else
                SendQuery = False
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
        If Me.Connected = False Then
            Throw New Exception("Socket Connect Failed")
        End If
        SendQuery("*IDN?\n", GetIDN)
    End Function
    '*****************************************************************
    Private Function ReplaceCommonEscapeSequences(ByVal s As String) As String
        Return s.Replace("\n", vbLf).Replace("\r", vbCr)
    End Function
    '*****************************************************************
    Private Function InsertCommonEscapeSequences(ByVal s As String) As String
        Return s.Replace(vbLf, "\n").Replace(vbCr, "\r")
    End Function
    Structure ErrorMessage
        Public Message As String
        Public Sub Clear()
            Message = ""
        End Sub
    End Structure
End Class
