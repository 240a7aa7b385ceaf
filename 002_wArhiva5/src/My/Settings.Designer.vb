Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' Postavki na programata i na rabotnata stanica (My.Settings).
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "11.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ' Bazata preku zamenata za SQL Server na ovaa masina; korisnikot i lozinkata se od najavata.
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.ConnectionString),
         Global.System.Configuration.DefaultSettingValueAttribute("Data Source=127.0.0.1,1433;Initial Catalog=arhiva")>
        Public ReadOnly Property KonString() As String
            Get
                Return CType(Me("KonString"), String)
            End Get
        End Property

        ' Pocetna papka pri dodavanje skeniran dokument.
        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property PatekaScan() As String
            Get
                Return CType(Me("PatekaScan"), String)
            End Get
            Set(ByVal value As String)
                Me("PatekaScan") = value
            End Set
        End Property

        ' Jazik na izvestaite (MK, AL, SR).
        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("MK")>
        Public Property JazikIzv() As String
            Get
                Return CType(Me("JazikIzv"), String)
            End Get
            Set(ByVal value As String)
                Me("JazikIzv") = value
            End Set
        End Property

        ' "D": menito za prodazba ja ima opcijata a-matdok.
        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("N")>
        Public Property MeniProdMatDok() As String
            Get
                Return CType(Me("MeniProdMatDok"), String)
            End Get
            Set(ByVal value As String)
                Me("MeniProdMatDok") = value
            End Set
        End Property

        ' FTP serverot za novi verzii (host ili korisnik:lozinka@host).
        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("127.0.0.1")>
        Public Property VerServer() As String
            Get
                Return CType(Me("VerServer"), String)
            End Get
            Set(ByVal value As String)
                Me("VerServer") = value
            End Set
        End Property

        ' Papka za privremenite kopii na dokumentite otvoreni od izvestaite (vo nea ArhTempDoc).
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("/tmp/ib/temp/")>
        Public ReadOnly Property PatekaTemp() As String
            Get
                Return CType(Me("PatekaTemp"), String)
            End Get
        End Property
    End Class
End Namespace

Namespace My
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.wArhiva5.My.MySettings
            Get
                Return Global.wArhiva5.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
