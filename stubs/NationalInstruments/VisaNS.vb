' Stand-in for NI-VISA's NationalInstruments.VisaNS: sessions that carry their I/O over TCP
' (see InstrumentLink).
Namespace NationalInstruments.VisaNS

    Public Enum AttributeType
        MaxQueueLength
        UsbMaxIntrSize
    End Enum

    Public Enum RenMode
        AssertAddressAndLlo
        AddressGtl
    End Enum

    Public Enum Parity
        None
        Odd
        Even
    End Enum

    Public Enum StopBitType
        One
        Two
    End Enum

    Public Enum SerialTerminationMethod
        None
        TerminationCharacter
    End Enum

    Public Class ResourceManager
        Private Shared LocalManager As New ResourceManager

        Public Shared Function GetLocalManager() As ResourceManager
            Return LocalManager
        End Function

        ''' <summary>
        ''' Gives a UsbSession for a USB... name and a SerialSession for an ASRL... name.
        ''' </summary>
        Public Function Open(ByVal ResourceName As String) As MessageBasedSession
            If ResourceName.StartsWith("USB", StringComparison.OrdinalIgnoreCase) Then Return New UsbSession()
            If ResourceName.StartsWith("ASRL", StringComparison.OrdinalIgnoreCase) Then Return New SerialSession()
            Throw New ArgumentException("No such resource: " & ResourceName)
        End Function
    End Class

    Public Class MessageBasedSession
        Implements IDisposable
        Friend Link As New InstrumentLink
        Private Attributes As New Dictionary(Of AttributeType, Integer)

        ''' <summary>
        ''' The most bytes that one ReadString or ReadByteArray() takes.
        ''' </summary>
        Public Property DefaultBufferSize() As Integer = 4096
        Public Property SendEndEnabled() As Boolean = True

        Public Property Timeout() As Integer
            Get
                Return Link.Timeout
            End Get
            Set(ByVal value As Integer)
                Link.Timeout = value
            End Set
        End Property

        Public Sub SetAttributeInt16(ByVal Attribute As AttributeType, ByVal Value As Short)
            ' Attributes are only stored in this stub and change nothing in the I/O, unlike
            ' NI-VISA, which sets them on the session.
            Attributes(Attribute) = Value
        End Sub

        Public Sub SetAttributeInt32(ByVal Attribute As AttributeType, ByVal Value As Integer)
            Attributes(Attribute) = Value
        End Sub

        Public Sub Write(ByVal Text As String)
            Link.Write(Text)
        End Sub

        Public Sub Write(ByVal Data() As Byte)
            Link.Write(Data)
        End Sub

        ''' <summary>
        ''' Reads up to LF.
        ''' </summary>
        Public Function ReadString() As String
            Return Link.ReadString(DefaultBufferSize)
        End Function

        Public Function ReadByteArray() As Byte()
            Return Link.Read(DefaultBufferSize)
        End Function

        ''' <summary>
        ''' Reads Count bytes, fewer when a LF ends the reply first.
        ''' </summary>
        Public Function ReadByteArray(ByVal Count As Integer) As Byte()
            Return Link.Read(Count)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Link.Close()
        End Sub
    End Class

    Public Class UsbSession
        Inherits MessageBasedSession
        Public Property MaximumInterruptSize() As Integer
        ''' <summary>
        ''' The remote-enable state that ControlRen set last.
        ''' </summary>
        Private RenState As RenMode = RenMode.AddressGtl

        Public Sub ControlRen(ByVal Mode As RenMode)
            ' The mode is only recorded here, where NI-VISA sends the remote-enable control to the
            ' instrument.
            RenState = Mode
        End Sub
    End Class

    Public Class SerialSession
        Inherits MessageBasedSession
        ''' <summary>
        ''' These serial settings are only stored; the bytes go over TCP, where NI-VISA would
        ''' configure the port with them.
        ''' </summary>
        Public Property BaudRate() As Integer = 9600
        Public Property DataBits() As Short = 8
        Public Property Parity() As Parity = Parity.None
        Public Property StopBits() As StopBitType = StopBitType.One
        Public Property ReadTermination() As SerialTerminationMethod = SerialTerminationMethod.TerminationCharacter
    End Class
End Namespace
