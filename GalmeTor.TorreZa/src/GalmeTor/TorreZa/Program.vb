Imports System.Text
Namespace GalmeTor.TorreZa
Public Class Program

    ''' <summary>
    ''' Kept in a shared field so that ExitForzato can remove the same AssemblyResolve handler that
    ''' Main adds.
    ''' </summary>
    Private Shared currentDomain As AppDomain
    Private Shared args As String()
    <STAThreadAttribute()> _
    Public Shared Sub Main()

        Dim argomenti() As String
        Dim cmdLine As String = String.Empty
        Dim endSearchParam As Boolean = False

        System.Windows.Forms.Application.EnableVisualStyles()
        System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(False)

        currentDomain = AppDomain.CurrentDomain
        ' The resolver is hooked before the first LogService call and unhooked both in ExitForzato
        ' and after the form closes.
        AddHandler currentDomain.AssemblyResolve, AddressOf GBAssemblyLoader.GBAssemblyLoader.GBResolveEventHandler
        LogService.INSTANCE.Info("*********************************************************************")
        LogService.INSTANCE.Info("***********************NUOVA ESECUZIONE******************************")
        'INIZIO CARICAMENTO PARAMETRI SQL SETUP
        args = System.Environment.GetCommandLineArgs()
        ' GetCommandLineArgs counts the executable itself, so this branch is taken on every start
        ' and PathDownloads begins as the program's own folder.
        If args.Length >= 1 Then
            GlobalSingleton.Instance().PathDownloads = My.Application.Info.DirectoryPath
            If args.Length > 1 Then
                For i As Integer = 0 To My.Application.CommandLineArgs.Count - 1
                    ' The user arguments, without the executable, are joined with a trailing space
                    ' each and then split on ";". For example, the arguments a;b and c give "a;b c
                    ' ", which splits into "a" and "b c ".
                    cmdLine &= My.Application.CommandLineArgs(i).ToString & " "
                Next
                argomenti = Split(cmdLine, ";")
            End If
        End If
        ' argomenti is only logged here; with no extra arguments it stays Nothing and nothing is
        ' logged.
        If Not IsNothing(argomenti) Then
            For i As Integer = LBound(argomenti) To UBound(argomenti)
                LogService.INSTANCE.Debug("Parms:" & i & " -->" & argomenti(i).ToString)
            Next
        End If
        ' A blank PathDownloads goes to ExitForzato, which ends the process.
        If GlobalSingleton.Instance().PathDownloads.Trim.Length = 0 Then
            ExitForzato(" EXIT FORZATO SQLSETUP")
        End If
        'FINE CARICAMENTO PARAMETRI SQL SETUP

        GlobalSingleton.Instance().IsGBPresente = False
        ' The search for Gb.exe starts in the program's folder and climbs one parent folder at a
        ' time.
        GlobalSingleton.Instance().PathGbExe = GlobalSingleton.Instance().PathDownloads

        Do While Not endSearchParam
            ' The loop stops either when the file named PathGbExe & "Gb.exe" exists or when the
            ' path is three characters or fewer, a drive root such as "C:\".
            If My.Computer.FileSystem.FileExists(GlobalSingleton.Instance().PathGbExe & "Gb.exe") Or Len(GlobalSingleton.Instance().PathGbExe) <= 3 Then
                endSearchParam = True
                ' A length over 3 means the file check ended the loop, so GB is already installed.
                ' Otherwise the climb reached the root, and the GB path is taken from the registry
                ' with a backslash appended.
                If Len(GlobalSingleton.Instance().PathGbExe) > 3 Then
                    GlobalSingleton.Instance().IsGBPresente = True
                    LogService.INSTANCE.Info(" Il GB risulta già essere installato nella Path:" & GlobalSingleton.Instance().PathGbExe & ". La procedura di installazione del GB non sarà eseguita ")
                Else
                    LogService.INSTANCE.Info(" Il GB NON risulta essere installato. La procedura di installazione GB sarà scaricata ed eseguita")
                    GlobalSingleton.Instance.PathGbExe = GetPathConBarraFinale(GetPathInstallazioneGBFromRegistry())
                End If
            Else
                'No sono il Setup SQL e cammino solo con le path
                GlobalSingleton.Instance().PathGbExe = My.Computer.FileSystem.GetParentPath(GlobalSingleton.Instance().PathGbExe)
            End If
        Loop

        ' The download folder is always under the GB path. For example, "C:\GB" gives
        ' "C:\GB\Prog\GB_SqlSetup\FilesInstallazione\", which is created if it is missing.
        GlobalSingleton.Instance().PathDownloads = GetPathConBarraFinale(GlobalSingleton.Instance().PathGbExe) & "Prog\GB_SqlSetup\FilesInstallazione\"
        If Not (My.Computer.FileSystem.DirectoryExists(GlobalSingleton.Instance().PathDownloads)) Then
            My.Computer.FileSystem.CreateDirectory(GlobalSingleton.Instance().PathDownloads)
        End If
        GlobalSingleton.Instance().StepInstallazione = Costanti.EnumStepInstallazione.TIPO_INSTALLAZIONE
        ' On a start with no Run value, this call ends the process before the form opens; on the
        ' next start it removes the value and returns.
        GestioneAutoRunRegistro()

        LogService.INSTANCE.Info(" APERTURA FORM SQLSETUP ")
        ' Application.Run blocks until the wizard form is closed; only then are the handler
        ' removed and the thread ended.
        Application.Run(New frmSqlSetup)
        LogService.INSTANCE.Info(" EXIT SQLSETUP")
        RemoveHandler currentDomain.AssemblyResolve, AddressOf GBAssemblyLoader.GBAssemblyLoader.GBResolveEventHandler
        Application.ExitThread()
    End Sub

    ''' <summary>
    ''' End terminates the process, so on success this method never returns. If logging or the
    ''' handler removal throws, the empty Catch swallows it and Main goes on.
    ''' </summary>
    Private Shared Sub ExitForzato(ByVal msg As String)
        Try
            LogService.INSTANCE.Info(msg)
            RemoveHandler currentDomain.AssemblyResolve, AddressOf GBAssemblyLoader.GBAssemblyLoader.GBResolveEventHandler
            End
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The Run value is the two-start switch. The first start writes it, offers a restart and ends.
    ''' The next start, through the Run value after the restart, deletes the value and carries on to
    ''' the wizard.
    ''' </summary>
    Private Shared Sub GestioneAutoRunRegistro()
        Dim sbMsg As New StringBuilder
        Try
            If Not IsAutoRunImpostatoSuRegistro() Then
                LogService.INSTANCE.Info("Chiave su registro non presente la scrivo")
                ' The key is opened for writing under HKLM. If OpenSubKey returns Nothing,
                ' SetValue throws, the Catch below logs it, and startup continues to the form.
                Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run\", True)
                ' The value points at this program's own executable, so Windows starts it again at
                ' the next logon.
                key.SetValue("GalmeTor.TorreZa", GetPathConBarraFinale(My.Application.Info.DirectoryPath) & Costanti.G_NOME_EXE_SETUPSQL, Microsoft.Win32.RegistryValueKind.String)
                LogService.INSTANCE.Info("Chiave scritta su registro")

                sbMsg.AppendLine("Per completare l'installazione è necessario eseguire il riavvio del sistema.")
                sbMsg.AppendLine("Riavviare il sistema ora?")
                ' Both answers reach the End that follows the If, so the first start never opens
                ' the form.
                If MessageBox.Show(sbMsg.ToString, "GalmeTor.TorreZa", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                    ' Shell returns as soon as shutdown has been launched, and the End below still
                    ' runs.
                    Shell("Shutdown -r ", AppWinStyle.MinimizedFocus)
                    LogService.INSTANCE.Info("Shutdown immediato")
                Else
                    MessageBox.Show("L'installazione di MS SQL Server 2008 R2 SQL sarà completata al prossimo riavvio del sistema.", "GalmeTor.TorreZa", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    LogService.INSTANCE.Info("Completamento installazione al prossimo riavvio")
                End If
                End
            Else
                LogService.INSTANCE.Info("Chiave su registro presente la elimino")
                Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run\", True)
                    ' With False, a value that is already gone raises no exception.
                    key.DeleteValue("GalmeTor.TorreZa", False)
                End Using
                LogService.INSTANCE.Info("Chiave su registro eliminata")
            End If


        Catch ex As Exception
            ' Any failure is only logged, and Main still opens the form.
            LogService.INSTANCE.Errore(ex.Message)
            LogService.INSTANCE.Errore(ex.StackTrace)
        End Try


    End Sub
  
End Class
End Namespace
