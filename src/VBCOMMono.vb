''' <summary>
''' Under Mono, SerialPort.ReadExisting waits up to ReadTimeout (by default for ever) when nothing
''' is buffered, where .NET returns an empty string at once. VBCOM's queries read once more after
''' the reply has come, so they rely on the .NET behaviour, which this gives back.
''' </summary>
Partial Class VBCOM
    Public Shadows Function ReadExisting() As String
        If Me.BytesToRead = 0 Then Return ""
        Return MyBase.ReadExisting()
    End Function
End Class
