' Stand-in for an arbitrary function generator (AFG). It listens on 127.0.0.1 port 1026 and on the
' program end of a pty pair whose path is its first argument:
'   mono AFGStandIn.exe /tmp/afg-pty
' A command ends at CR or LF and empty ones are ignored. *IDN? answers the identity, "HEADER value"
' stores the value and "HEADER?" answers it. A command that carries a definite-length block (#, a
' digit n, n digits of length, then the bytes) stores the block, and on TCP then sends exactly
' "done". Replies end with CR LF.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Private Const Identity As String = "Stand-in,AFG-0000,0,1.00"
    Private Values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Sub Main(ByVal Args() As String)
        Dim Listener As New TcpListener(IPAddress.Loopback, 1026)
        Listener.Start()
        If Args.Length > 0 Then
            ' Mono's FileStream shares one buffer between reads and writes, so each way has its own.
            Dim PtyIn As New IO.FileStream(Args(0), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite, 1)
            Dim PtyOut As New IO.FileStream(Args(0), IO.FileMode.Open, IO.FileAccess.Write, IO.FileShare.ReadWrite, 1)
            StartThread(Sub() Serve(PtyIn, PtyOut, False))
        End If
        Do
            Dim Client As TcpClient = Listener.AcceptTcpClient()
            StartThread(Sub() Serve(Client.GetStream(), Client.GetStream(), True))
        Loop
    End Sub

    Private Sub StartThread(ByVal Work As ThreadStart)
        Dim Worker As New Thread(Work)
        Worker.IsBackground = True
        Worker.Start()
    End Sub

    Private Sub Serve(ByVal Input As IO.Stream, ByVal Output As IO.Stream, ByVal OnTcp As Boolean)
        Dim Command As New Text.StringBuilder
        Dim Value As Integer
        Dim Digits As Integer
        Dim Length As Integer
        Try
            Do
                Value = Input.ReadByte()
                If Value < 0 Then Exit Do
                If Value = 13 OrElse Value = 10 Then
                    Answer(Output, Command.ToString().Trim())
                    Command.Clear()
                ElseIf Value = AscW("#") Then
                    Command.Append("#"c)
                    Digits = Input.ReadByte() - AscW("0")
                    Command.Append(Digits)
                    Dim LengthText As String = ReadText(Input, Digits)
                    Length = CInt(LengthText)
                    Command.Append(LengthText)
                    Command.Append(ReadText(Input, Length))
                    Answer(Output, Command.ToString().TrimStart())
                    Command.Clear()
                    If OnTcp Then Send(Output, "done")
                Else
                    Command.Append(ChrW(Value))
                End If
            Loop
        Catch ex As IO.IOException
        End Try
        Input.Close()
    End Sub

    ''' <summary>
    ''' Reads Count bytes as text, one character a byte.
    ''' </summary>
    Private Function ReadText(ByVal Link As IO.Stream, ByVal Count As Integer) As String
        Dim Text As New Text.StringBuilder
        Dim Value As Integer
        Do While Text.Length < Count
            Value = Link.ReadByte()
            If Value < 0 Then Throw New IO.EndOfStreamException()
            Text.Append(ChrW(Value))
        Loop
        Return Text.ToString()
    End Function

    Private Sub Answer(ByVal Link As IO.Stream, ByVal Command As String)
        Dim Header As String
        Dim Reply As String = ""
        If Command = "" Then Exit Sub
        Header = Command.Split(" "c)(0)
        SyncLock Values
            If Header.Equals("*IDN?", StringComparison.OrdinalIgnoreCase) Then
                Send(Link, Identity & vbCrLf)
            ElseIf Header.EndsWith("?") Then
                Values.TryGetValue(Header.TrimEnd("?"c), Reply)
                Send(Link, Reply & vbCrLf)
            Else
                Values(Header) = Command.Substring(Header.Length).Trim()
            End If
        End SyncLock
    End Sub

    Private Sub Send(ByVal Link As IO.Stream, ByVal Text As String)
        Dim Data() As Byte = Text.Select(Function(c) CByte(AscW(c) And &HFF)).ToArray()
        Link.Write(Data, 0, Data.Length)
        Link.Flush()
    End Sub
End Module
