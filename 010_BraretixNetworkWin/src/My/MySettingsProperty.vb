' Exposes the application's settings object as My.Settings by returning the Default member of
' MySettings on each read, so every caller gets the same object.
Namespace My
    
    ''' <summary>
    ''' HideModuleName lets callers write My.Settings without naming MySettingsProperty.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.Braretix.Network.Win.My.MySettings
            Get
                ' This always returns the single synchronized settings instance created by
                ' MySettings.
                Return Global.Braretix.Network.Win.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
