Option Strict On
Option Explicit On


Namespace My

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property tutorialModeOn() As Boolean
            Get
                Return CType(Me("tutorialModeOn"),Boolean)
            End Get
            Set
                Me("tutorialModeOn") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property savedUserName() As String
            Get
                Return CType(Me("savedUserName"),String)
            End Get
            Set
                Me("savedUserName") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property regRunTimes() As String
            Get
                Return CType(Me("regRunTimes"),String)
            End Get
            Set
                Me("regRunTimes") = value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.example.com/projectgoo/help")>  _
        Public ReadOnly Property projectGooOnlineHelpURL() As String
            Get
                Return CType(Me("projectGooOnlineHelpURL"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.example.com/projectgoo/updates")>  _
        Public ReadOnly Property projectGooCheckForUpdatesURL() As String
            Get
                Return CType(Me("projectGooCheckForUpdatesURL"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public ReadOnly Property regFromAddress() As String
            Get
                Return CType(Me("regFromAddress"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public ReadOnly Property regFromPassword() As String
            Get
                Return CType(Me("regFromPassword"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public ReadOnly Property regFromHost() As String
            Get
                Return CType(Me("regFromHost"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public ReadOnly Property regFromPort() As String
            Get
                Return CType(Me("regFromPort"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public ReadOnly Property regFromUseSSL() As String
            Get
                Return CType(Me("regFromUseSSL"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public ReadOnly Property regToAddress() As String
            Get
                Return CType(Me("regToAddress"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><string>New</string><string>Feedback</string><string>Acknowledged</string><string>Confirmed</string><string>Assigned</string><string>Resolved</string><string>Postponed</string><string>Closed</string></ArrayOfString>")>  _
        Public ReadOnly Property defectStatuses() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("defectStatuses"),Global.System.Collections.Specialized.StringCollection)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><string>Blocker</string><string>Crash</string><string>Major</string><string>Normal</string><string>Low</string><string>Minor</string><string>Minimal</string><string>None</string></ArrayOfString>")>  _
        Public ReadOnly Property defectSeverity() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("defectSeverity"),Global.System.Collections.Specialized.StringCollection)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><string>Bug</string><string>Enhancement</string><string>Feature Request</string></ArrayOfString>")>  _
        Public ReadOnly Property defectTypes() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("defectTypes"),Global.System.Collections.Specialized.StringCollection)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><string>Always</string><string>Sometimes</string><string>Random</string><string>Unable To Reproduce</string></ArrayOfString>")>  _
        Public ReadOnly Property defectReproducibility() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("defectReproducibility"),Global.System.Collections.Specialized.StringCollection)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><string>Windows</string><string>Mac OS</string><string>Linux</string><string>Other</string></ArrayOfString>")>  _
        Public ReadOnly Property defectOS() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("defectOS"),Global.System.Collections.Specialized.StringCollection)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><string>Active</string><string>Escalated</string><string>Postponed</string><string>Closed</string></ArrayOfString>")>  _
        Public ReadOnly Property issueStatuses() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("issueStatuses"),Global.System.Collections.Specialized.StringCollection)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><string>Critical Issue</string><string>Major Issue</string><string>Normal Issue</string><string>Minor Issue</string><string>Warning Issue</string></ArrayOfString>")>  _
        Public ReadOnly Property issueCategory() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("issueCategory"),Global.System.Collections.Specialized.StringCollection)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><string>1 - High</string><string>2 - Medium</string><string>3 - Low</string></ArrayOfString>")>  _
        Public ReadOnly Property issuePriority() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("issuePriority"),Global.System.Collections.Specialized.StringCollection)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><string>Active</string><string>Escalated</string><string>Postponed</string><string>Closed</string></ArrayOfString>")>  _
        Public ReadOnly Property riskStatus() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("riskStatus"),Global.System.Collections.Specialized.StringCollection)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><string>Schedule Risk</string><string>Cost Risk</string><string>Staffing Risk</string><string>Implementation Risk</string></ArrayOfString>")>  _
        Public ReadOnly Property riskCategory() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("riskCategory"),Global.System.Collections.Specialized.StringCollection)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><string>High</string><string>Medium</string><string>Low</string></ArrayOfString>")>  _
        Public ReadOnly Property riskImpact() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("riskImpact"),Global.System.Collections.Specialized.StringCollection)
            End Get
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.ProjectGooRTM.My.MySettings
            Get
                Return Global.ProjectGooRTM.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
