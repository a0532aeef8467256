Namespace My

    ' The user's folders and options, kept between runs. "..." means no folder has been chosen yet.
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("...")>
        Public Property SourceFolder() As String
            Get
                Return CType(Me("SourceFolder"), String)
            End Get
            Set(value As String)
                Me("SourceFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("...")>
        Public Property DestinationFolder() As String
            Get
                Return CType(Me("DestinationFolder"), String)
            End Get
            Set(value As String)
                Me("DestinationFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property WithSubFolders() As Boolean
            Get
                Return CType(Me("WithSubFolders"), Boolean)
            End Get
            Set(value As Boolean)
                Me("WithSubFolders") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property ConvertWithCADs() As Boolean
            Get
                Return CType(Me("ConvertWithCADs"), Boolean)
            End Get
            Set(value As Boolean)
                Me("ConvertWithCADs") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.ConvertMeasurementRoutinesToCurrentVersion.My.MySettings
            Get
                Return Global.ConvertMeasurementRoutinesToCurrentVersion.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
