' Holds one shared application-settings object, created once by the shared field initializer.
' Default returns it, and My.Settings returns Default, so every caller reads and writes the same
' loaded values.
<Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
Partial Friend NotInheritable Class Settings
    Inherits Global.System.Configuration.ApplicationSettingsBase
    
    ''' <summary>
    ''' This is built when the type is initialized, so Default never returns Nothing.
    ''' </summary>
    Private Shared defaultInstance As Settings = New Settings
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New()
        MyBase.New()
    End Sub
    
    Public Shared ReadOnly Property [Default]() As Settings
        Get
            Return defaultInstance
        End Get
    End Property
End Class

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.org.Settings
            Get
                ' This passes the shared instance through unchanged rather than creating a new
                ' Settings.
                Return Global.org.Settings.Default
            End Get
        End Property
    End Module
End Namespace
