Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' My.Settings: the viewer's settings (the MySettings class in MySettings.Designer.vb).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.wArhDokPregled.My.MySettings
            Get
                Return Global.wArhDokPregled.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
