Namespace My

    ' Settings of the program, read from VelneVan.exe.config (applicationSettings/VelneVan.My.MySettings).
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0")> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ' Address of the registration web service RegHypo (RegWelrivia).
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.regservice.example/RegHypo.asmx")> _
        Public ReadOnly Property VelneVan_RegWelrivia_RegHypo() As String
            Get
                Return CType(Me("VelneVan_RegWelrivia_RegHypo"), String)
            End Get
        End Property
    End Class
End Namespace
