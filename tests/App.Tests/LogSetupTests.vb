''' <summary>
''' The resume (Riprendi), View Log and Re-run Step: DoInstall.LogSetupAggiornato reads the SqlInstall.log of an
''' earlier install; View Log shows the program's log.
''' </summary>
Public Class LogSetupTests

    Private Const ERRORE As String = "ERR-Errore nell'Installazione"
    Private Const FINE As String = "INF-Installazione terminata correttamente"

    ''' <summary>
    ''' Writes the markers one per line, separated by CRLF, into SqlInstall.log, where
    ''' LogSetupAggiornato reads them. The file name is joined to PathDownloads by plain
    ''' concatenation, so that path has to end with a separator.
    ''' </summary>
    Private Shared Sub ScriviLog(ByVal ambiente As AmbienteInstallazione, ByVal ParamArray marcatori As String())
        File.WriteAllText(ambiente.PathDownloads & "SqlInstall.log", String.Join(vbCrLf, marcatori))
    End Sub

    <Fact>
    Public Sub UnLogConErroreFinisceKoEUnMarcatoreKoVinceSuQuelloOk()
        Using ambiente As New AmbienteInstallazione()
            ' CHECK_RAM_OK comes before CHECK_RAM_USER_EXIT, yet the expected RAM step is KO.
            ' CHECK_NO_SP2 turns the software step to KO, and the trailing ERRORE line makes
            ' SETUP_COMPLETATO KO.
            ScriviLog(ambiente, "INST_FRM_OK", "CHECK_SW_OK", "CHECK_NO_SP2", "CHECK_RAM_OK", "CHECK_RAM_USER_EXIT", "CHECK_HD_SPACE_OK", "CHECK_CPU_SPEED_OK", ERRORE)

            ambiente.NuovoDoInstall().LogSetupAggiornato()

            Assert.Equal({"Progress VERIFICA_PRESENZA_NET_FRAMEWORK OK", "Progress VERIFICA_SOFTWARE_INSTALLATO KO", "Progress VERIFICA_RAM_INSTALLATA KO",
                          "Progress VERIFICA_SPAZIO_HD OK", "Progress VERIFICA_VELOCITA_CPU OK", "Terminato SETUP_COMPLETATO KO"}, ambiente.Eventi)
            ' An empty string means no external program was started while resuming from the log.
            Assert.Equal("", ambiente.ProgrammiAvviati())
        End Using
    End Sub

    <Fact>
    Public Sub UnLogConLaFineSenzaFirewallFinisceOk()
        Using ambiente As New AmbienteInstallazione()
            Environment.SetEnvironmentVariable("HNETCFG_FIREWALL_ENABLED", "false")
            ' The database-connection line yields SET_DEFAULT_LANGUAGE_SA OK, and the FINE line
            ' yields SETUP_COMPLETATO OK. With the firewall variable set to false, no program is
            ' expected to start.
            ScriviLog(ambiente, "INST_SQL_OK", "INF-Verifica Connessione al Database", FINE)

            ambiente.NuovoDoInstall().LogSetupAggiornato()

            Assert.Equal({"Progress INIZIO_INSTALLAZIONE_SQL_SERVER OK", "Progress SET_DEFAULT_LANGUAGE_SA OK", "Terminato SETUP_COMPLETATO OK"}, ambiente.Eventi)
            Assert.Equal("", ambiente.ProgrammiAvviati())
        End Using
    End Sub

    <Fact>
    Public Sub IlReRunRidisegnaGliStepEImpostaIlFirewall()
        Using ambiente As New AmbienteInstallazione()
            ScriviLog(ambiente, "INST_SQL_OK", ERRORE)

            ' True selects the re-run. The log still ends with ERRORE, but the outcome is
            ' SETUP_COMPLETATO OK and a netsh firewall rule is started.
            ambiente.NuovoDoInstall().LogSetupAggiornato(True)

            Assert.Equal({"Progress INIZIO_INSTALLAZIONE_SQL_SERVER OK", "Terminato SETUP_COMPLETATO OK"}, ambiente.Eventi)
            Assert.Contains("netsh advfirewall firewall add rule name=GB-UDP-Port", ambiente.ProgrammiAvviati("GB-UDP-Port"))
        End Using
    End Sub

    <Fact>
    Public Sub ViewLogMostraIlLogDelProgramma()
        ' A fresh GUID makes the marker unique, so the assertion cannot match a line left by an
        ' earlier test or run.
        Dim segno As String = "segno " & Guid.NewGuid().ToString()
        LogService.INSTANCE.Info(segno)

        Using form As New frmViewLog
            ' The check runs straight after Show, so the log text must already be in txtLog once
            ' the form is shown.
            form.Show()

            Assert.Contains(segno, form.txtLog.Text)
        End Using
    End Sub

End Class
