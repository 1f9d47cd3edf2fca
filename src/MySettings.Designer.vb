Option Strict On
Option Explicit On


<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "14.0.0.0"),  _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase
    
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
    
    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode"),  _
     Global.System.Configuration.DefaultSettingValueAttribute("100")>  _
    Public Property FormTop() As Integer
        Get
            Return CType(Me("FormTop"),Integer)
        End Get
        Set
            Me("FormTop") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode"),  _
     Global.System.Configuration.DefaultSettingValueAttribute("100")>  _
    Public Property FormLeft() As Integer
        Get
            Return CType(Me("FormLeft"),Integer)
        End Get
        Set
            Me("FormLeft") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode"),  _
     Global.System.Configuration.DefaultSettingValueAttribute("100")>  _
    Public Property FormWidth() As Integer
        Get
            Return CType(Me("FormWidth"),Integer)
        End Get
        Set
            Me("FormWidth") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode"),  _
     Global.System.Configuration.DefaultSettingValueAttribute("400")>  _
    Public Property FormHeight() As Integer
        Get
            Return CType(Me("FormHeight"),Integer)
        End Get
        Set
            Me("FormHeight") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode"),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property ListenToSource() As Boolean
        Get
            Return CType(Me("ListenToSource"),Boolean)
        End Get
        Set
            Me("ListenToSource") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode"),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0.9")>  _
    Public Property Opacity() As Double
        Get
            Return CType(Me("Opacity"),Double)
        End Get
        Set
            Me("Opacity") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode"),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property Locked() As Global.System.Boolean
        Get
            Return CType(Me("Locked"),Boolean)
        End Get
        Set
            Me("Locked") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode"),  _
     Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
    Public Property StayOnTop() As Global.System.Boolean
        Get
            Return CType(Me("StayOnTop"),Boolean)
        End Get
        Set
            Me("StayOnTop") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode"),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property LogScaling() As Global.System.Boolean
        Get
            Return CType(Me("LogScaling"),Boolean)
        End Get
        Set
            Me("LogScaling") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode"),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property Rotate() As Double
        Get
            Return CType(Me("Rotate"),Double)
        End Get
        Set
            Me("Rotate") = value
        End Set
    End Property
End Class

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        Friend ReadOnly Property Settings() As Global.VUMetersWPF.MySettings
            Get
                Return Global.VUMetersWPF.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
