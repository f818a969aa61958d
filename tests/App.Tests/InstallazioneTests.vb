Imports Mono.Data.Sqlite

''' <summary>The install steps and the SQL Server stand-in: InstallWorker, as the Installa button runs it.</summary>
Public Class InstallazioneTests

    ''' <summary>
    ''' The sa password given decides whether the install's sa login is accepted. The tests passing
    ''' "un'altra" get a refused login. The schema comes from the repository's Schema folder.
    ''' </summary>
    Private Shared Function AvviaSqlServer(ByVal ambiente As AmbienteInstallazione, ByVal password As String) As StandIn
        Return New StandIn("sql-server/server.py", "--sa-password", password, "--data", Path.Combine(ambiente.Root, "sql"), "--schema", Path.Combine(StandIn.Repo, "GalmeTor.Core", "src", "Schema"))
    End Function

    <Fact>
    Public Sub InstallWorkerInstallaSqlServerImpostaLItalianoEApreIlFirewall()
        Using ambiente As New AmbienteInstallazione(), sqlServer As StandIn = AvviaSqlServer(ambiente, "<SA_PASSWORD>")
            ' The full run succeeds: six events in step order ending with Terminato, and every
            ' report OK.
            Dim risposta As InstallResponse = ambiente.NuovoDoInstall().InstallWorker()

            Assert.Equal({"Progress VERIFICA_SOFTWARE_INSTALLATO OK", "Progress INSTALLA_PACCHETTI_AGGIUNTIVI OK", "Progress VERIFICA_VELOCITA_CPU OK",
                          "Progress INIZIO_INSTALLAZIONE_SQL_SERVER OK", "Progress SET_DEFAULT_LANGUAGE_SA OK", "Terminato SETUP_COMPLETATO OK"}, ambiente.Eventi)
            Assert.All(risposta.Segnalazioni, Sub(s) Assert.Equal(EnumEsitoOperazione.OK, s.Value))
            ' Waiting for the firewall rule for sqlservr.exe, the last program expected, makes
            ' sure the log holds every earlier program too, up to ten seconds.
            Dim programmi As String = ambiente.ProgrammiAvviati("sqlservr.exe enable=yes")
            Assert.Contains("SQLEXPR_x86_ENU.exe /QS /SAPWD=<SA_PASSWORD> /INSTANCEID=GB_MSSQL_EXPRESS /ACTION=Install", programmi)
            Assert.Contains("cmd.exe /c netsh advfirewall firewall add rule name=GB-UDP-Port dir=in action=allow protocol=UDP localport=1434", programmi)
            ' The program path begins with Root because AmbienteInstallazione puts Root in
            ' PROGRAM_FILES.
            Assert.Contains("program=" & ambiente.Root & "/Microsoft SQL Server/MSSQL10_50.GB_MSSQL_EXPRESS/MSSQL/Binn\sqlservr.exe enable=yes", programmi)
            ' The default language is read from the logins table that the SQL Server process keeps
            ' in master.sqlite in its data folder.
            Using master As New SqliteConnection("Data Source=" & Path.Combine(ambiente.Root, "sql", "master.sqlite"))
                master.Open()
                Assert.Equal("Italian", New SqliteCommand("SELECT default_language FROM logins WHERE name = 'sa'", master).ExecuteScalar())
            End Using
        End Using
    End Sub

    ''' <summary>The installers of Native Client and SQL 2005 BC as DownloadFiles saves them, each also under its Windows name.</summary>
    Private Shared Sub PosaPacchettiScaricati(ByVal ambiente As AmbienteInstallazione)
        ' Each installer gets an empty file in the C: folder. It also gets a symbolic link whose
        ' single name is the Windows path, so both spellings find it.
        For Each msi As String In {"sqlncli.msi", "SQLServer2005_BC.msi"}
            System.IO.File.WriteAllText(Path.Combine(ambiente.Root, "C:", "Gb", "Servizio", msi), "")
            Process.Start("ln", "-s C:/Gb/Servizio/" & msi & " " & ambiente.Root & "/'C:\Gb\Servizio\" & msi & "'").WaitForExit()
        Next
    End Sub

    ''' <summary>
    ''' The first case has neither package, so msiexec installs both and each leaves its
    ''' _Installed.gb marker. The second case has the Access engine and Native Client on the
    ''' registry and the SQL 2005 BC marker in place, so msiexec is not started.
    ''' </summary>
    <Fact>
    Public Sub IPacchettiAggiuntiviSiInstallanoSeMancano()
        ' Both installers downloaded, neither package there: msiexec installs both, each leaves its marker file.
        Using ambiente As New AmbienteInstallazione(), sqlServer As StandIn = AvviaSqlServer(ambiente, "un'altra")
            PosaPacchettiScaricati(ambiente)
            ambiente.NuovoDoInstall().InstallWorker()

            Assert.Contains("Progress INSTALLA_PACCHETTI_AGGIUNTIVI OK", ambiente.Eventi)
            Dim programmi As String = ambiente.ProgrammiAvviati()
            Assert.Matches("msiexec.exe /i \S*sqlncli.msi /passive IACCEPTSQLNCLILICENSETERMS=YES", programmi)
            Assert.Matches("msiexec.exe /i \S*SQLServer2005_BC.msi /passive", programmi)
            Assert.True(System.IO.File.Exists(Path.Combine(ambiente.Root, "C:", "Gb", "Servizio", "sqlncli_Installed.gb")))
            Assert.True(System.IO.File.Exists(Path.Combine(ambiente.Root, "C:", "Gb", "Servizio", "SQLServer2005_BC_Installed.gb")))
        End Using

        ' Access engine and Native Client on the registry, the SQL 2005 BC marker there: msiexec is not started.
        Using ambiente As New AmbienteInstallazione(), sqlServer As StandIn = AvviaSqlServer(ambiente, "un'altra")
            PosaPacchettiScaricati(ambiente)
            ambiente.PacchettiSuRegistro()
            ' The marker is created under the one-name Windows path with the lowercase drive
            ' letter.
            Process.Start("touch", ambiente.Root & "/'c:\Gb\Servizio\SQLServer2005_BC_Installed.gb'").WaitForExit()
            ambiente.NuovoDoInstall().InstallWorker()

            Assert.Contains("Progress INSTALLA_PACCHETTI_AGGIUNTIVI OK", ambiente.Eventi)
            ' With no awaited text, ProgrammiAvviati returns at its first read, because every
            ' string contains "".
            Assert.DoesNotContain("msiexec", ambiente.ProgrammiAvviati())
        End Using
    End Sub

    <Fact>
    Public Sub UnPassoKoFermaLInstallazione()
        ' SQL Server's setup cannot start: the run stops at that step.
        Using ambiente As New AmbienteInstallazione(conProgrammi:=False)
            ambiente.NuovoDoInstall().InstallWorker()

            Assert.Equal("Progress INIZIO_INSTALLAZIONE_SQL_SERVER KO", ambiente.Eventi.Last())
            Assert.Equal(EnumEsitoOperazione.KO, GlobalSingleton.Instance.EsitiStep(EnumStepInstallazione.INIZIO_INSTALLAZIONE_SQL_SERVER))
        End Using

        ' SQL Server refuses the sa login: the run stops at the connection step.
        Using ambiente As New AmbienteInstallazione(), sqlServer As StandIn = AvviaSqlServer(ambiente, "un'altra")
            ambiente.NuovoDoInstall().InstallWorker()

            ' The refused sa login stops the run at the language step. No netsh appears, which
            ' shows the firewall step comes after it.
            Assert.Equal("Progress SET_DEFAULT_LANGUAGE_SA KO", ambiente.Eventi.Last())
            Assert.DoesNotContain("netsh", ambiente.ProgrammiAvviati())
        End Using
    End Sub

End Class
