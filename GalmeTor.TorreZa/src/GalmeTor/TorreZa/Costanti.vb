Namespace GalmeTor.TorreZa
''' <summary>
''' Holds the constants and enums shared by the setup code; everything is Shared or Const and is
''' referenced as Costanti.Name, so the class is never instantiated.
''' </summary>
Public Class Costanti

    Public Const G_TITOLO As String = "GalmeTor - SQL Setup"
    Public Const G_FONT As String = "Verdana"
    Public Const G_FONT_SIZE As Single = 9.75
    Public Const G_URL_DOWNLOAD_FILES As String = "www.download-server.example/Servizio/"
    Public Const G_URL_DOWNLOAD_FILES_GB_SETUP As String = "www.download-server.example/setup/"
    Public Const G_MAX_PROGRESS_BAR As Integer = 100

    Public Const G_NOMEFILELOG_SqlInstall As String = "SqlInstall.log"
    Public Const G_NOMEFILELOG_SSMSInstall As String = "SSMSInstall.log"
    Public Const G_BAT_FILEINSTALLAZIONE As String = "Installazione.bat"
    Public Const G_EXE_SQL_INSTALLAZIONE As String = "SQLEXPR_x86_ENU.exe"
    Public Const G_BAT_FILEINSTALLAZIONE_SSMS As String = "InstallazioneSSMS.bat"
    Public Const G_SQLPWD As String = "<SQL_SA_PASSWORD>"
    ''' <summary>
    ''' The value begins with the hive name (HKEY_CLASSES_ROOT), which is the full-key form that
    ''' Microsoft.Win32.Registry.GetValue accepts.
    ''' </summary>
    Public Const G_ACCESS_OLEDB_12_REGISTRY_KEY As String = "HKEY_CLASSES_ROOT\Microsoft.ACE.OLEDB.12.0"
    ''' <summary>
    ''' The trailing backslash lets a subkey or value name be appended directly.
    ''' </summary>
    Public Const G_SQLNCLI_REGISTRY_KEY As String = "HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBCINST.INI\ODBC Drivers\"
    ''' <summary>
    ''' This key has no hive prefix, so it must be opened under a RegistryKey root such as
    ''' LocalMachine or CurrentUser.
    ''' </summary>
    Public Const G_AUTORUN_REGISTRY_KEY As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Run"
    Public Const G_NOME_FILESQLCONNECTION As String = "SqlConnection.gb"
    Public Const G_NOME_EXE_SETUPSQL As String = "GalmeTor.TorreZa.exe"

    ''' <summary>
    ''' The values are explicit and non-contiguous (1, 2, 9), so they must not be used as indexes or
    ''' stepped through by incrementing.
    ''' </summary>
    Public Enum EnumEsitoOperazione
        OK = 1
        WARING = 2
        KO = 9
    End Enum

    ''' <summary>
    ''' The steps are numbered 1 to 14 in declaration order, and no member has the value 0.
    ''' </summary>
    Public Enum EnumStepInstallazione
        TIPO_INSTALLAZIONE = 1
        DOWNLOAD_FILES = 2
        VERIFICA_SOFTWARE_INSTALLATO = 3
        VERIFICA_PRESENZA_NET_FRAMEWORK = 4
        VERIFICA_RAM_INSTALLATA = 5
        VERIFICA_SPAZIO_HD = 6
        VERIFICA_VELOCITA_CPU = 7
        INSTALLA_PACCHETTI_AGGIUNTIVI = 8
        INIZIO_INSTALLAZIONE_SQL_SERVER = 9
        SET_DEFAULT_LANGUAGE_SA = 10
        SET_REGOLA_FIREWALL = 11
        SETUP_COMPLETATO = 12
        AVVIO_INSTALLAZIONE_GB = 13
        SETUP_SSMS_COMPLETATO = 14
    End Enum

End Class
End Namespace
