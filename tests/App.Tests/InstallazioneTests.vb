Imports Mono.Data.Sqlite

''' <summary>S4 and the SQL Server stand-in: InstallWorker, as the Installa button runs it.</summary>
Public Class InstallazioneTests

    Private Shared Function AvviaSqlServer(ByVal ambiente As AmbienteInstallazione, ByVal password As String) As StandIn
        Return New StandIn("sql-server/server.py", "--sa-password", password, "--data", Path.Combine(ambiente.Root, "sql"), "--schema", Path.Combine(StandIn.Repo, "002_GalmeTorCore", "src", "Schema"))
    End Function

    <Fact>
    Public Sub InstallWorkerInstallaSqlServerImpostaLItalianoEApreIlFirewall()
        Using ambiente As New AmbienteInstallazione(), sqlServer As StandIn = AvviaSqlServer(ambiente, "<SA_PASSWORD>")
            Dim risposta As InstallResponse = ambiente.NuovoDoInstall().InstallWorker()

            Assert.Equal({"Progress VERIFICA_SOFTWARE_INSTALLATO OK", "Progress INSTALLA_PACCHETTI_AGGIUNTIVI OK", "Progress VERIFICA_VELOCITA_CPU OK",
                          "Progress INIZIO_INSTALLAZIONE_SQL_SERVER OK", "Progress SET_DEFAULT_LANGUAGE_SA OK", "Terminato SETUP_COMPLETATO OK"}, ambiente.Eventi)
            Assert.All(risposta.Segnalazioni, Sub(s) Assert.Equal(EnumEsitoOperazione.OK, s.Value))
            Dim programmi As String = ambiente.ProgrammiAvviati("sqlservr.exe enable=yes")
            Assert.Contains("SQLEXPR_x86_ENU.exe /QS /SAPWD=<SA_PASSWORD> /INSTANCEID=GB_MSSQL_EXPRESS /ACTION=Install", programmi)
            Assert.Contains("cmd.exe /c netsh advfirewall firewall add rule name=GB-UDP-Port dir=in action=allow protocol=UDP localport=1434", programmi)
            Assert.Contains("program=" & ambiente.Root & "/Microsoft SQL Server/MSSQL10_50.GB_MSSQL_EXPRESS/MSSQL/Binn\sqlservr.exe enable=yes", programmi)
            Using master As New SqliteConnection("Data Source=" & Path.Combine(ambiente.Root, "sql", "master.sqlite"))
                master.Open()
                Assert.Equal("Italian", New SqliteCommand("SELECT default_language FROM logins WHERE name = 'sa'", master).ExecuteScalar())
            End Using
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

            Assert.Equal("Progress SET_DEFAULT_LANGUAGE_SA KO", ambiente.Eventi.Last())
            Assert.DoesNotContain("netsh", ambiente.ProgrammiAvviati())
        End Using
    End Sub

End Class
