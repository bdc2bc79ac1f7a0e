
<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"),  _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase
    
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
    
    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("http://203.0.113.10/service/controlcenter.asmx"),  _
     Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl)>  _
    Public ReadOnly Property MELVERO_WebControlCenter_WebControlCenter() As String
        Get
            Return CType(Me("MELVERO_WebControlCenter_WebControlCenter"),String)
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("http://203.0.113.10/service/controlcenter.asmx"),  _
     Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl)>  _
    Public ReadOnly Property MELVERO_WebControlCenter1_WebControlCenter() As String
        Get
            Return CType(Me("MELVERO_WebControlCenter1_WebControlCenter"),String)
        End Get
    End Property
End Class

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.MELVERO.MySettings
            Get
                Return Global.MELVERO.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
