Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' HideModuleName lets code reach this as My.Settings without naming MySettingsProperty; the
    ''' property only passes on MySettings.Default.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.ConnectionDBTigerHikvision.My.MySettings
            Get
                Return Global.ConnectionDBTigerHikvision.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
