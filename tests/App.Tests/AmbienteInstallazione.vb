Imports Microsoft.Win32

''' <summary>
''' What an install step meets on this host, for a test in this process: its own folders (the
''' current folder holds the drive C:), the Windows programs' stand-ins on PATH recording into
''' windows-programs.log, the firewall stand-in, and the setup program's singleton reset.
''' </summary>
Public Class AmbienteInstallazione
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "gbinstall-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly PathDownloads As String = Root & "/FilesInstallazione/"
    Public ReadOnly Eventi As New List(Of String)
    Private ReadOnly cartellaCorrente As String = Environment.CurrentDirectory
    Private ReadOnly pathDiPrima As String = Environment.GetEnvironmentVariable("PATH")

    Public Sub New(Optional ByVal conProgrammi As Boolean = True)
        Directory.CreateDirectory(PathDownloads)
        Directory.CreateDirectory(Path.Combine(Root, "C:", "Gb", "Servizio"))
        ' File.Exists keeps c:\Gb\Servizio\ as one name on Mono: the disk gives it both, as Windows would.
        Process.Start("ln", "-s C:/Gb/Servizio " & Root & "/'c:\Gb\Servizio\'").WaitForExit()
        Environment.CurrentDirectory = Root
        If conProgrammi Then Environment.SetEnvironmentVariable("PATH", Path.Combine(StandIn.Repo, "stubs", "windows-programs") & ":" & pathDiPrima)
        Environment.SetEnvironmentVariable("WINDOWS_PROGRAMS_LOG", Path.Combine(Root, "windows-programs.log"))
        Environment.SetEnvironmentVariable("PROGRAM_FILES", Root)
        Environment.SetEnvironmentVariable("HNETCFG_FIREWALL_ENABLED", "true")
        ' A pooled connection would still lead to the SQL Server stand-in of an earlier test.
        Data.SqlClient.SqlConnection.ClearAllPools()
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL10_50.GB_MSSQL_EXPRESS", False)

        With GlobalSingleton.Instance()
            .PathDownloads = PathDownloads
            .IsGBPresente = True
            .InstallaSSMS = False
            .UserConfermaSetupGb = False
            .ControlloInCorso = False
            .EsitiStep.Clear()
            .FilesToDownloads = New Dictionary(Of String, FileInfoProperties)
        End With
    End Sub

    ''' <summary>A DoInstall whose events are written down in Eventi as "Event STEP ESITO".</summary>
    Public Function NuovoDoInstall() As DoInstall
        Dim doInstall As New DoInstall
        AddHandler doInstall.ProgressSetupEvent, Sub(e) Annota("Progress", e)
        AddHandler doInstall.SetupTerminatoEvent, Sub(e) Annota("Terminato", e)
        AddHandler doInstall.SetupSSMSTerminatoEvent, Sub(e) Annota("SSMS", e)
        AddHandler doInstall.SetupGBTerminatoEvent, Sub(e) Annota("GB", e)
        Return doInstall
    End Function

    Private Sub Annota(ByVal evento As String, ByVal e As GbEventArgs)
        Eventi.Add(String.Format("{0} {1} {2}", evento, e.DatiEventArgs.StepEseguito, e.DatiEventArgs.EsitoStep))
    End Sub

    ''' <summary>The Access engine and Native Client on the registry, where ModMain looks; Dispose takes them off.</summary>
    Public Sub PacchettiSuRegistro()
        Registry.ClassesRoot.CreateSubKey("Microsoft.ACE.OLEDB.12.0").SetValue("", "Microsoft Office 12.0 Access Database Engine OLE DB Provider")
        Registry.LocalMachine.CreateSubKey("SOFTWARE\ODBC\ODBCINST.INI\ODBC Drivers").SetValue("SQL Server Native Client 10.0", "Installed")
    End Sub

    ''' <summary>What the Windows programs' stand-ins recorded, once the awaited text is there.</summary>
    Public Function ProgrammiAvviati(Optional ByVal atteso As String = "") As String
        Dim file As String = Path.Combine(Root, "windows-programs.log")
        Dim limite As Date = Date.Now.AddSeconds(10)
        Do
            Dim testo As String = If(System.IO.File.Exists(file), System.IO.File.ReadAllText(file), "")
            If testo.Contains(atteso) OrElse Date.Now > limite Then Return testo
            Threading.Thread.Sleep(100)
        Loop
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = cartellaCorrente
        Environment.SetEnvironmentVariable("PATH", pathDiPrima)
        Registry.ClassesRoot.DeleteSubKeyTree("Microsoft.ACE.OLEDB.12.0", False)
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\ODBC", False)
        Process.Start("rm", "-rf " & Root).WaitForExit()
    End Sub

End Class
