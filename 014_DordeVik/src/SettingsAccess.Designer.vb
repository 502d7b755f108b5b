Option Strict On
Option Explicit On

<Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend Module SettingsAccess
    
    <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
    Friend ReadOnly Property Settings() As Global.DordeVik.MySettings
        Get
            Return Global.DordeVik.MySettings.Default
        End Get
    End Property
End Module
