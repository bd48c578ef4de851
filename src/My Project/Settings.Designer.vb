Namespace My

    ' The program's user settings, read and written through My.Settings.
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' The serial port where a GDS oscilloscope was last found.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property GDSPortName() As String
            Get
                Return CType(Me("GDSPortName"), String)
            End Get
            Set(ByVal value As String)
                Me("GDSPortName") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.ARBWaveform.My.MySettings
            Get
                Return Global.ARBWaveform.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
