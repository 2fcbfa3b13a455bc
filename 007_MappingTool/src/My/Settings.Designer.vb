Option Strict On
Option Explicit On

Namespace My
    ''' <summary>
    ''' The part's settings, read from MappingTool.exe.config (App.config, applicationSettings): the
    ''' OleDb connection string of the MIT database and the template whose masters are mapped.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Provider=SQLOLEDB;Data Source=.;Initial Catalog=ray_migration;Integrated Security=SSPI")>
        Public ReadOnly Property MITConnection() As String
            Get
                Return CStr(Me("MITConnection"))
            End Get
        End Property

        ''' <summary>rmt_product_fk / rmp_product_fk of the template.</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public ReadOnly Property ProductPk() As Integer
            Get
                Return CInt(Me("ProductPk"))
            End Get
        End Property

        ''' <summary>rmt_template_tag / rmp_mig_type_tag of the template.</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public ReadOnly Property TemplateTag() As String
            Get
                Return CStr(Me("TemplateTag"))
            End Get
        End Property

        ''' <summary>RMTT_TEMPLATEFK / rmtr_templatefk: the template's key (QueryDesignerDialog.queryPk).</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public ReadOnly Property TemplatePk() As Integer
            Get
                Return CInt(Me("TemplatePk"))
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.MappingTool.My.MySettings
            Get
                Return Global.MappingTool.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
