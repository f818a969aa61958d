Namespace My

    ''' <summary>
    ''' The description of each installation step, shown under the title of frmSqlSetup.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("Scegliere il tipo di installazione: solo MS SQL Server oppure MS SQL Server con SQL Server Management Studio, quindi premere Installa.")> _
        Public ReadOnly Property TIPO_INSTALLAZIONE() As String
            Get
                Return CType(Me("TIPO_INSTALLAZIONE"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("Download dal server GalmeTor dei file necessari all'installazione.")> _
        Public ReadOnly Property DOWNLOAD_FILES() As String
            Get
                Return CType(Me("DOWNLOAD_FILES"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("Verifica dei requisiti del sistema: sistema operativo, software installato, RAM, spazio su disco e velocità della CPU.")> _
        Public ReadOnly Property VERIFICHE() As String
            Get
                Return CType(Me("VERIFICHE"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("Installazione dei pacchetti aggiuntivi e dell'istanza GB_MSSQL_EXPRESS di MS SQL Server.")> _
        Public ReadOnly Property INIZIO_INSTALLAZIONE_SQL_SERVER() As String
            Get
                Return CType(Me("INIZIO_INSTALLAZIONE_SQL_SERVER"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("Verifica della connessione al database e impostazione della lingua italiana per l'utente sa.")> _
        Public ReadOnly Property SET_DEFAULT_LANGUAGE_SA() As String
            Get
                Return CType(Me("SET_DEFAULT_LANGUAGE_SA"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("Impostazione delle regole di Windows Firewall per MS SQL Server.")> _
        Public ReadOnly Property SET_REGOLA_FIREWALL() As String
            Get
                Return CType(Me("SET_REGOLA_FIREWALL"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("Installazione del GB: estrazione degli archivi, delle librerie e degli eseguibili.")> _
        Public ReadOnly Property AVVIO_INSTALLAZIONE_GB() As String
            Get
                Return CType(Me("AVVIO_INSTALLAZIONE_GB"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
