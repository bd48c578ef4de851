' Stand-in for NI-488.2's NationalInstruments.NI4882: a GPIB device whose I/O goes over TCP
' (see InstrumentLink).
Imports System.Threading
Imports System.Threading.Tasks

Namespace NationalInstruments.NI4882

    ''' <summary>
    ''' I/O time limits, in milliseconds.
    ''' </summary>
    Public Enum TimeoutValue
        T3s = 3000
    End Enum

    <Flags()> _
    Public Enum GpibStatusFlags
        IOComplete = &H100
    End Enum

    Public Class Device
        Implements IDisposable
        Private Link As New InstrumentLink
        Private Pending As Task = Task.FromResult(0)

        Public Property SynchronizeCallbacks() As Boolean
        Public Property LastStatus() As GpibStatusFlags

        ''' <summary>
        ''' The board and address name no bus here: every device is the instrument at
        ''' NI_INSTRUMENT_ADDRESS.
        ''' </summary>
        Public Sub New(ByVal BoardNumber As Integer, ByVal PrimaryAddress As Integer)
        End Sub

        Public Property IOTimeout() As TimeoutValue
            Get
                Return CType(Link.Timeout, TimeoutValue)
            End Get
            Set(ByVal value As TimeoutValue)
                Link.Timeout = CInt(value)
            End Set
        End Property

        Public Sub Write(ByVal Text As String)
            Link.Write(Text)
            LastStatus = GpibStatusFlags.IOComplete
        End Sub

        Public Sub Write(ByVal Data() As Byte)
            Link.Write(Data)
            LastStatus = GpibStatusFlags.IOComplete
        End Sub

        Public Function ReadString() As String
            Return Link.ReadString(4096)
        End Function

        Public Function ReadByteArray() As Byte()
            Return Link.Read(4096)
        End Function

        Public Function ReadByteArray(ByVal Count As Integer) As Byte()
            Return Link.Read(Count)
        End Function

        ''' <summary>
        ''' Waits until the pending asynchronous I/O has reached the status in Mask.
        ''' </summary>
        Public Sub Wait(ByVal Mask As GpibStatusFlags)
            Do Until (LastStatus And Mask) = Mask
                Pending.Wait()
            Loop
        End Sub

        ''' <summary>
        ''' Writes in the background; the callback runs on the caller's synchronization context when
        ''' SynchronizeCallbacks is set and there is one.
        ''' </summary>
        Public Function BeginWrite(ByVal Data() As Byte, ByVal Callback As AsyncCallback, ByVal State As Object) As IAsyncResult
            Dim Context As SynchronizationContext = If(SynchronizeCallbacks, SynchronizationContext.Current, Nothing)
            LastStatus = 0
            Pending = Task.Factory.StartNew(Sub(s) Write(Data), State)
            Pending.ContinueWith(Sub(t)
                                     If Context Is Nothing Then
                                         Callback(t)
                                     Else
                                         Context.Post(Sub(x) Callback(t), Nothing)
                                     End If
                                 End Sub)
            Return Pending
        End Function

        Public Sub EndWrite(ByVal Result As IAsyncResult)
            DirectCast(Result, Task).GetAwaiter().GetResult()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Link.Close()
        End Sub
    End Class
End Namespace
