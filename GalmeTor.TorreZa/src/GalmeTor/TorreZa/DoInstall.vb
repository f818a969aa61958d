' Drives the installation of a local SQL Server Express instance and the GB application, and
' reports each step's outcome to listeners through events and to a shared results table.
' InstallWorker runs the steps in order: operating-system check, extra packages, SQL Server setup,
' sa language change, firewall rules, and optionally GB extraction. Each step returns OK or KO,
' and the first KO stops the chain. The results are written into
' GlobalSingleton.Instance.EsitiStep and sent out on one reused GbEventArgs. LogSetupAggiornato
' and LogSSMS rebuild the same step events by searching marker strings in SqlInstall.log and
' SSMSInstall.log under PathDownloads. A shared ControlloInCorso flag keeps those two log scans
' from overlapping.
#Region "Imports"

Imports GalmeTor.Core
Imports Microsoft.Win32
Imports System.Net
Imports log4net
Imports System.IO

#End Region

Namespace GalmeTor.TorreZa
''' <summary>
''' Keeps no per-run state of its own: paths, step results and the ControlloInCorso flag are all
''' read from and written to GlobalSingleton.Instance, so they are shared with the rest of the
''' program.
''' </summary>
Public Class DoInstall

#Region " Private Members "

    Private clientWeb As WebClient

    ''' <summary>
    ''' Every event below uses this signature, and listeners read the step id, the OK/KO outcome and
    ''' the UpdateInfo text from e.DatiEventArgs.
    ''' </summary>
    Public Delegate Sub ProgressSetupEventHandler(ByVal e As GbEventArgs)

    ''' <summary>
    ''' Raised after each step of InstallWorker and after each step marker that LogSetupAggiornato
    ''' finds, usually right after SplashFormEvent with the same arguments.
    ''' </summary>
    Public Event ProgressSetupEvent As ProgressSetupEventHandler

    ''' <summary>
    ''' Signals the end of the SQL Server part with step SETUP_COMPLETATO. It is OK after the
    ''' firewall rules are set or when the firewall is off, and KO when LogSetupAggiornato finds the
    ''' installation-error marker.
    ''' </summary>
    Public Event SetupTerminatoEvent As ProgressSetupEventHandler

    ''' <summary>
    ''' Raised once after the GB extraction attempt with step AVVIO_INSTALLAZIONE_GB, and only when
    ''' GB was missing and the user confirmed its setup.
    ''' </summary>
    Public Event SetupGBTerminatoEvent As ProgressSetupEventHandler

    ''' <summary>
    ''' Raised by LogSSMS with step SETUP_SSMS_COMPLETATO, KO or OK depending on which marker
    ''' appears in SSMSInstall.log.
    ''' </summary>
    Public Event SetupSSMSTerminatoEvent As ProgressSetupEventHandler

    ''' <summary>
    ''' Paired with nearly every progress update. In the firewall-failure paths it is the only event
    ''' raised, so a listener watching just ProgressSetupEvent will not see that KO.
    ''' </summary>
    Public Event SplashFormEvent As ProgressSetupEventHandler

    ''' <summary>
    ''' Carries only free-text descriptions in UpdateInfo, with no step outcome, while
    ''' Avvio_Installazione_GB moves through its extraction phases.
    ''' </summary>
    Public Event AggiornaDescrizioneStep As ProgressSetupEventHandler

#End Region

#Region " Metodi Pubblici "

    ''' <summary>
    ''' Opera una serie di check per verificare se le condizioni
    ''' da cui dipende l'installazione sono soddisfatte.
    ''' Inizia quindi l'installazione, monitorando il suo avanzamento
    ''' e scatenando l'evento ProgressSetupEvent
    ''' </summary>
    ''' <remarks></remarks>
    Public Function InstallWorker() As InstallResponse
        ' Collects one message per completed step up to the sa language step. The firewall and GB
        ' outcomes go only to EsitiStep and events, not into this response.
        Dim risposta As New InstallResponse
        ' A single event-args object is reused for every step. Reset moves it to the next step id,
        ' so a listener that keeps a reference will see it change.
        Dim e As New GbEventArgs

        ' A KO in any checked step uses Exit Try to jump straight to the return, which also skips
        ' the closing EXIT debug line.
        Try
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> INIZIO")

            ' Empties step results left by an earlier run, so the plain Add calls below can record
            ' each step without first checking for its key.
            GlobalSingleton.Instance.EsitiStep.Clear()

            'Verifica installazione SP per il SO
            '***********************************
            e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.VERIFICA_SOFTWARE_INSTALLATO)
            ' Chk_Software turns KO for Windows 5.1 without Service Pack 3, and for 5.2 below
            ' Service Pack 2 or on a 64-bit system. Any other version passes.
            If (Chk_Software() = Costanti.EnumEsitoOperazione.OK) Then

                GlobalSingleton.Instance.EsitiStep.Add(Costanti.EnumStepInstallazione.VERIFICA_SOFTWARE_INSTALLATO, Costanti.EnumEsitoOperazione.OK)

                e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.OK
                risposta.AddSegnalazione("Controllo SP installati OK", Costanti.EnumEsitoOperazione.OK)

            Else

                GlobalSingleton.Instance.EsitiStep.Add(Costanti.EnumStepInstallazione.VERIFICA_SOFTWARE_INSTALLATO, Costanti.EnumEsitoOperazione.KO)

                e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.KO
                risposta.AddSegnalazione("Controllo SP installati KO", Costanti.EnumEsitoOperazione.KO)

            End If

            ' The splash listener is notified before the progress listener on every step, and both
            ' receive the same object.
            RaiseEvent SplashFormEvent(e)
            RaiseEvent ProgressSetupEvent(e)

            ' Stops here when the Windows version is not supported, before any package or SQL
            ' Server is installed.
            If (e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.KO) Then Exit Try

            'Installazione Pacchetti aggiuntivi - da eseguire prima della scrittura della Path per GB
            '***********************************
            e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.INSTALLA_PACCHETTI_AGGIUNTIVI)
            ' Must run before SQL Server setup: it installs the Access database engine, the SQL
            ' native client and the backward-compatibility package when they are missing.
            If (Chk_Pacchetti_Aggiuntivi() = Costanti.EnumEsitoOperazione.OK) Then

                GlobalSingleton.Instance.EsitiStep.Add(Costanti.EnumStepInstallazione.INSTALLA_PACCHETTI_AGGIUNTIVI, Costanti.EnumEsitoOperazione.OK)

                e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.OK
                risposta.AddSegnalazione("Installazione Pacchetti aggiuntivi OK", Costanti.EnumEsitoOperazione.OK)

            Else

                GlobalSingleton.Instance.EsitiStep.Add(Costanti.EnumStepInstallazione.INSTALLA_PACCHETTI_AGGIUNTIVI, Costanti.EnumEsitoOperazione.KO)

                e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.KO
                risposta.AddSegnalazione("Installazione Pacchetti aggiuntivi KO", Costanti.EnumEsitoOperazione.KO)

            End If

            RaiseEvent SplashFormEvent(e)
            RaiseEvent ProgressSetupEvent(e)

            ' Chk_Pacchetti_Aggiuntivi turns KO only when an exception is thrown. A missing
            ' installer file is logged but still counts as OK.
            If (e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.KO) Then Exit Try

            'Verifica velocità CPU
            '***********************************
            e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.VERIFICA_VELOCITA_CPU)

            'Test velocità cpu, sempre OK
            e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.OK
            ' The CPU step is not measured here and is always recorded as OK. Its key is upserted
            ' instead of added, so a value already written by LogSetupAggiornato is overwritten
            ' rather than duplicated.
            e.DatiEventArgs.UpdateInfo = String.Format("Verifica velocità CPU eseguita. In corso installazione SQL Server")
            'SCRIVO SU GLOBALSINGLETON ESITOSTEP
            If GlobalSingleton.Instance.EsitiStep.ContainsKey(Costanti.EnumStepInstallazione.VERIFICA_VELOCITA_CPU) Then
                GlobalSingleton.Instance.EsitiStep(Costanti.EnumStepInstallazione.VERIFICA_VELOCITA_CPU) = e.DatiEventArgs.EsitoStep
            Else
                GlobalSingleton.Instance.EsitiStep.Add(Costanti.EnumStepInstallazione.VERIFICA_VELOCITA_CPU, e.DatiEventArgs.EsitoStep)
            End If
            RaiseEvent SplashFormEvent(e)
            RaiseEvent ProgressSetupEvent(e)

            'Installazione SQL SERVER
            '***********************************
            e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.INIZIO_INSTALLAZIONE_SQL_SERVER)
            ' Returns OK at once if the instance executable already exists. Otherwise it runs the
            ' SQL Express setup and blocks, while still pumping UI messages, until the setup
            ' process exits.
            If (Installazione_SQL_SERVER() = Costanti.EnumEsitoOperazione.OK) Then

                GlobalSingleton.Instance.EsitiStep.Add(Costanti.EnumStepInstallazione.INIZIO_INSTALLAZIONE_SQL_SERVER, Costanti.EnumEsitoOperazione.OK)

                e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.OK
                e.DatiEventArgs.UpdateInfo = String.Format("Installazione SQL Server eseguita. In corso verifica connessione database")
                risposta.AddSegnalazione("Installazione SQL SERVER OK", Costanti.EnumEsitoOperazione.OK)

                ' On success SplashFormEvent fires here with the "in progress" text and fires
                ' again just below, so the splash listener gets this step twice.
                RaiseEvent SplashFormEvent(e)

                '***********************************
            Else

                GlobalSingleton.Instance.EsitiStep.Add(Costanti.EnumStepInstallazione.INIZIO_INSTALLAZIONE_SQL_SERVER, Costanti.EnumEsitoOperazione.KO)

                e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.KO
                risposta.AddSegnalazione("Installazione SQL SERVER KO", Costanti.EnumEsitoOperazione.KO)
            End If


            RaiseEvent SplashFormEvent(e)
            RaiseEvent ProgressSetupEvent(e)

            ' A failed SQL Server install ends the run before any database connection is tried.
            If (e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.KO) Then Exit Try


            'Verifica Connessione Database e impostazione Default language utente SA
            '***********************************
            e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.SET_DEFAULT_LANGUAGE_SA)

            ' Opens a connection as sa to the new instance and sets its default language. It turns
            ' KO on any connection or command error, for example when setup exited without
            ' creating the instance.
            If (Chk_ConnessioneDB_e_SetLanguageSA() = Costanti.EnumEsitoOperazione.OK) Then

                GlobalSingleton.Instance.EsitiStep.Add(Costanti.EnumStepInstallazione.SET_DEFAULT_LANGUAGE_SA, Costanti.EnumEsitoOperazione.OK)

                e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.OK
                risposta.AddSegnalazione("Chk_ConnessioneDB_e_SetLanguageSA OK", Costanti.EnumEsitoOperazione.OK)
                e.DatiEventArgs.UpdateInfo = String.Format("Verifica connessione database ed impostazione lingua utente eseguita. In corso impostazione regola firewall")
            Else

                GlobalSingleton.Instance.EsitiStep.Add(Costanti.EnumStepInstallazione.SET_DEFAULT_LANGUAGE_SA, Costanti.EnumEsitoOperazione.KO)

                e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.KO
                risposta.AddSegnalazione("Chk_ConnessioneDB_e_SetLanguageSA KO", Costanti.EnumEsitoOperazione.KO)
                e.DatiEventArgs.UpdateInfo = String.Format("Verifica connessione database ed impostazione lingua utente non eseguita")
            End If

            RaiseEvent SplashFormEvent(e)
            RaiseEvent ProgressSetupEvent(e)

            ' Only after the database answers does the code touch firewall rules and the GB
            ' package.
            If (e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.KO) Then Exit Try

            'Set regola firewall
            '***********************************
            If ModMain.WindowsFirewallAttivo() Then
                'Windows Firewall Attivo
                If (Set_Regola_Firewall() = Costanti.EnumEsitoOperazione.OK) Then

                    ' The firewall rules being added counts as the end of the SQL Server part,
                    ' reported through SetupTerminatoEvent rather than ProgressSetupEvent.
                    e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.SETUP_COMPLETATO)
                    e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.OK
                    RaiseEvent SetupTerminatoEvent(e)

                Else
                    ' On a firewall failure no SetupTerminatoEvent is raised and the run does not
                    ' stop: the GB step below still runs.
                    e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.SET_REGOLA_FIREWALL)
                    e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.KO
                    e.DatiEventArgs.UpdateInfo = String.Format("Impostazione regola firewall non eseguita")

                    'SCRIVO SU GLOBALSINGLETON ESITOSTEP
                    If GlobalSingleton.Instance.EsitiStep.ContainsKey(Costanti.EnumStepInstallazione.SET_REGOLA_FIREWALL) Then
                        GlobalSingleton.Instance.EsitiStep(Costanti.EnumStepInstallazione.SET_REGOLA_FIREWALL) = e.DatiEventArgs.EsitoStep
                    Else
                        GlobalSingleton.Instance.EsitiStep.Add(Costanti.EnumStepInstallazione.SET_REGOLA_FIREWALL, e.DatiEventArgs.EsitoStep)
                    End If

                    RaiseEvent SplashFormEvent(e)
                End If
            Else
                ' Windows Firewall non attivo
                e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.SETUP_COMPLETATO)
                e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.OK
                RaiseEvent SetupTerminatoEvent(e)
            End If

            ' Both flags are evaluated because And does not short-circuit. GB is extracted only
            ' when it is not already present and the user has confirmed its setup.
            If Not GlobalSingleton.Instance.IsGBPresente And GlobalSingleton.Instance.UserConfermaSetupGb Then

                ' solo su sistemi senza GB precedente
                'Avvio installazione GB
                '***********************************

                If Avvio_Installazione_GB() = Costanti.EnumEsitoOperazione.OK Then
                    ' Both branches set the same step id and differ only in the outcome, which
                    ' then goes into EsitiStep and out through SetupGBTerminatoEvent.
                    e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.AVVIO_INSTALLAZIONE_GB)
                    e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.OK
                Else
                    e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.AVVIO_INSTALLAZIONE_GB)
                    e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.KO
                End If

                'SCRIVO SU GLOBALSINGLETON ESITOSTEP
                If GlobalSingleton.Instance.EsitiStep.ContainsKey(Costanti.EnumStepInstallazione.AVVIO_INSTALLAZIONE_GB) Then
                    GlobalSingleton.Instance.EsitiStep(Costanti.EnumStepInstallazione.AVVIO_INSTALLAZIONE_GB) = e.DatiEventArgs.EsitoStep
                Else
                    GlobalSingleton.Instance.EsitiStep.Add(Costanti.EnumStepInstallazione.AVVIO_INSTALLAZIONE_GB, e.DatiEventArgs.EsitoStep)
                End If

                RaiseEvent SetupGBTerminatoEvent(e)

            End If

            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> EXIT")
        Catch ex As Exception
            ' Exceptions reach the caller instead of a response, so any messages already added to
            ' risposta are lost in that case.
            Throw ex
        End Try

        Return risposta
    End Function

    ''' <summary>
    ''' Reads the SSMS setup outcome from SSMSInstall.log in PathDownloads. Each call reads the
    ''' whole file again and raises an event for every outcome marker it finds.
    ''' </summary>
    Public Sub LogSSMS()

        Dim testoLog As String = ""
        Dim e As New GbEventArgs

        Try
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> INIZIO")
            ' Shared guard with LogSetupAggiornato: while either one is reading a log, a new call
            ' to either returns after logging and does nothing else.
            If Not GlobalSingleton.Instance.ControlloInCorso Then
                GlobalSingleton.Instance.ControlloInCorso = True
                If My.Computer.FileSystem.FileExists(GlobalSingleton.Instance.PathDownloads + "SSMSInstall.log") Then
                    ' If ElaborazioneCompletata returns False, testoLog stays empty. Then neither
                    ' marker matches, no event is raised, and the flag is released for a later
                    ' call.
                    If ElaborazioneCompletata(GlobalSingleton.Instance.PathDownloads + "SSMSInstall.log") Then
                        testoLog = IO.File.ReadAllText(GlobalSingleton.Instance.PathDownloads + "SSMSInstall.log")
                    Else
                        LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " Impossibile ottenere il controllo in lettura per il file " + GlobalSingleton.Instance.PathDownloads + "SSMSInstall.log dopo 5 minuti.")
                    End If
                    'ERROR su install
                    If testoLog.Contains("ERR-Errore nell'Installazione") Then
                        e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.SETUP_SSMS_COMPLETATO)
                        e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.KO
                        RaiseEvent SetupSSMSTerminatoEvent(e)
                    End If
                    If testoLog.Contains("INF-Installazione terminata correttamente") Then
                        e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.SETUP_SSMS_COMPLETATO)
                        e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.OK
                        RaiseEvent SetupSSMSTerminatoEvent(e)
                    End If
                End If
                ' Cleared on every normal path and also in the catch. Without that, one failure
                ' would block every later log scan of both methods.
                GlobalSingleton.Instance.ControlloInCorso = False
            Else
                LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " Controllo file .log già in esecuzione")
            End If

            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> EXIT")
        Catch ex As Exception
            GlobalSingleton.Instance.ControlloInCorso = False
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> ERRORE " + ex.Message + " " + ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the installation steps from the markers in SqlInstall.log, reading the whole file
    ''' on each call. forzaRegolaFirewall set to True skips the KO completion and goes to the
    ''' firewall step even when the success marker is missing.
    ''' </summary>
    Public Sub LogSetupAggiornato(Optional ByVal forzaRegolaFirewall As Boolean = False)

        Dim logSetup As String = ""
        Dim e As New GbEventArgs

        Try
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> INIZIO")
            ' Uses the same ControlloInCorso guard as LogSSMS, so the two scans never run at the
            ' same time.
            If Not GlobalSingleton.Instance.ControlloInCorso Then
                GlobalSingleton.Instance.ControlloInCorso = True
                If My.Computer.FileSystem.FileExists(GlobalSingleton.Instance.PathDownloads + "SqlInstall.log") Then
                    ' When the file cannot be read, logSetup stays empty, no marker matches, and
                    ' the call only releases the guard.
                    If ElaborazioneCompletata(GlobalSingleton.Instance.PathDownloads + "SqlInstall.log") Then
                        logSetup = IO.File.ReadAllText(GlobalSingleton.Instance.PathDownloads + "SqlInstall.log")
                    Else
                        LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " Impossibile ottenere il controllo in lettura per il file " + GlobalSingleton.Instance.PathDownloads + "SqlInstall.log dopo 5 minuti.")
                    End If
                    'FRM SUCCESSO
                    If logSetup.Contains("INST_FRM_OK") Then
                        e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.VERIFICA_PRESENZA_NET_FRAMEWORK)
                        e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.OK
                        e.DatiEventArgs.UpdateInfo = String.Format("Verifica Framework .Net eseguita. In corso verifica software installato")
                        'SCRIVO SU GLOBALSINGLETON ESITOSTEP
                        If GlobalSingleton.Instance.EsitiStep.ContainsKey(Costanti.EnumStepInstallazione.VERIFICA_PRESENZA_NET_FRAMEWORK) Then
                            GlobalSingleton.Instance.EsitiStep(Costanti.EnumStepInstallazione.VERIFICA_PRESENZA_NET_FRAMEWORK) = Costanti.EnumEsitoOperazione.OK
                        Else
                            GlobalSingleton.Instance.EsitiStep.Add(Costanti.EnumStepInstallazione.VERIFICA_PRESENZA_NET_FRAMEWORK, Costanti.EnumEsitoOperazione.OK)
                        End If
                        RaiseEvent SplashFormEvent(e)
                        RaiseEvent ProgressSetupEvent(e)
                    End If
                    'VERIFICA SW -- OK  | SP2 | SP3 | XP64
                    If logSetup.Contains("CHECK_SW_OK") Or logSetup.Contains("CHECK_NO_SP3") Or logSetup.Contains("CHECK_NO_SP2") Or logSetup.Contains("CHECK_XP64_NON_SUPPORTATO") Then
                        e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.VERIFICA_SOFTWARE_INSTALLATO)
                        If logSetup.Contains("CHECK_NO_SP3") Or logSetup.Contains("CHECK_NO_SP2") Or logSetup.Contains("CHECK_XP64_NON_SUPPORTATO") Then
                            e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.KO
                        Else
                            e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.OK
                        End If
                        e.DatiEventArgs.UpdateInfo = String.Format("Verifica software installato eseguita. In corso verifica RAM installata")
                        'SCRIVO SU GLOBALSINGLETON ESITOSTEP
                        If GlobalSingleton.Instance.EsitiStep.ContainsKey(Costanti.EnumStepInstallazione.VERIFICA_SOFTWARE_INSTALLATO) Then
                            GlobalSingleton.Instance.EsitiStep(Costanti.EnumStepInstallazione.VERIFICA_SOFTWARE_INSTALLATO) = e.DatiEventArgs.EsitoStep
                        Else
                            GlobalSingleton.Instance.EsitiStep.Add(Costanti.EnumStepInstallazione.VERIFICA_SOFTWARE_INSTALLATO, e.DatiEventArgs.EsitoStep)
                        End If
                        RaiseEvent SplashFormEvent(e)
                        RaiseEvent ProgressSetupEvent(e)
                    End If
                    'VERIFICA RAM
                    If logSetup.Contains("CHECK_RAM_USER_EXIT") Or logSetup.Contains("CHECK_RAM_OK") Then
                        e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.VERIFICA_RAM_INSTALLATA)
                        If logSetup.Contains("CHECK_RAM_USER_EXIT") Then
                            e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.KO
                        Else
                            e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.OK
                        End If
                        e.DatiEventArgs.UpdateInfo = String.Format("Verifica RAM installata eseguita. In corso verifica spazio su disco")
                        'SCRIVO SU GLOBALSINGLETON ESITOSTEP
                        If GlobalSingleton.Instance.EsitiStep.ContainsKey(Costanti.EnumStepInstallazione.VERIFICA_RAM_INSTALLATA) Then
                            GlobalSingleton.Instance.EsitiStep(Costanti.EnumStepInstallazione.VERIFICA_RAM_INSTALLATA) = e.DatiEventArgs.EsitoStep
                        Else
                            GlobalSingleton.Instance.EsitiStep.Add(Costanti.EnumStepInstallazione.VERIFICA_RAM_INSTALLATA, e.DatiEventArgs.EsitoStep)
                        End If
                        RaiseEvent SplashFormEvent(e)
                        RaiseEvent ProgressSetupEvent(e)
                    End If
                    'VERIFICA SPAZIO DISCO
                    If logSetup.Contains("CHECK_HD_SPACE_KO") Or logSetup.Contains("CHECK_HD_SPACE_OK") Then
                        e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.VERIFICA_SPAZIO_HD)
                        If logSetup.Contains("CHECK_HD_SPACE_KO") Then
                            e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.KO
                        Else
                            e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.OK
                        End If
                        e.DatiEventArgs.UpdateInfo = String.Format("Verifica spazio su disco eseguita. In corso verifica velocità CPU")
                        'SCRIVO SU GLOBALSINGLETON ESITOSTEP
                        If GlobalSingleton.Instance.EsitiStep.ContainsKey(Costanti.EnumStepInstallazione.VERIFICA_SPAZIO_HD) Then
                            GlobalSingleton.Instance.EsitiStep(Costanti.EnumStepInstallazione.VERIFICA_SPAZIO_HD) = e.DatiEventArgs.EsitoStep
                        Else
                            GlobalSingleton.Instance.EsitiStep.Add(Costanti.EnumStepInstallazione.VERIFICA_SPAZIO_HD, e.DatiEventArgs.EsitoStep)
                        End If
                        RaiseEvent SplashFormEvent(e)
                        RaiseEvent ProgressSetupEvent(e)
                    End If
                    'VERIFICA CPU
                    If logSetup.Contains("CHECK_CPU_SPEED_USER_EXIT") Or logSetup.Contains("CHECK_CPU_SPEED_OK") Then
                        e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.VERIFICA_VELOCITA_CPU)
                        If logSetup.Contains("CHECK_CPU_SPEED_USER_EXIT") Then
                            e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.KO
                        Else
                            e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.OK
                        End If
                        e.DatiEventArgs.UpdateInfo = String.Format("Verifica velocità CPU eseguita. In corso installazione SQL Server")
                        'SCRIVO SU GLOBALSINGLETON ESITOSTEP
                        If GlobalSingleton.Instance.EsitiStep.ContainsKey(Costanti.EnumStepInstallazione.VERIFICA_VELOCITA_CPU) Then
                            GlobalSingleton.Instance.EsitiStep(Costanti.EnumStepInstallazione.VERIFICA_VELOCITA_CPU) = e.DatiEventArgs.EsitoStep
                        Else
                            GlobalSingleton.Instance.EsitiStep.Add(Costanti.EnumStepInstallazione.VERIFICA_VELOCITA_CPU, e.DatiEventArgs.EsitoStep)
                        End If
                        RaiseEvent SplashFormEvent(e)
                        RaiseEvent ProgressSetupEvent(e)
                    End If
                    'ISTALLA SQL OK
                    If logSetup.Contains("INST_SQL_OK") Then
                        e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.INIZIO_INSTALLAZIONE_SQL_SERVER)
                        e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.OK
                        e.DatiEventArgs.UpdateInfo = String.Format("Installazione SQL Server eseguita. In corso verifica connessione database")
                        'SCRIVO SU GLOBALSINGLETON ESITOSTEP
                        If GlobalSingleton.Instance.EsitiStep.ContainsKey(Costanti.EnumStepInstallazione.INIZIO_INSTALLAZIONE_SQL_SERVER) Then
                            GlobalSingleton.Instance.EsitiStep(Costanti.EnumStepInstallazione.INIZIO_INSTALLAZIONE_SQL_SERVER) = e.DatiEventArgs.EsitoStep
                        Else
                            GlobalSingleton.Instance.EsitiStep.Add(Costanti.EnumStepInstallazione.INIZIO_INSTALLAZIONE_SQL_SERVER, e.DatiEventArgs.EsitoStep)
                        End If
                        RaiseEvent SplashFormEvent(e)
                        RaiseEvent ProgressSetupEvent(e)
                    End If

                    'Verifica Connessione Database e impostazione Default language utente SA
                    '***********************************
                    If logSetup.Contains("INF-Verifica Connessione al Database") Then
                        e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.SET_DEFAULT_LANGUAGE_SA)
                        e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.OK
                        e.DatiEventArgs.UpdateInfo = String.Format("Verifica connessione database ed impostazione lingua utente eseguita. In corso impostazione regola firewall")
                        'SCRIVO SU GLOBALSINGLETON ESITOSTEP
                        If GlobalSingleton.Instance.EsitiStep.ContainsKey(Costanti.EnumStepInstallazione.SET_DEFAULT_LANGUAGE_SA) Then
                            GlobalSingleton.Instance.EsitiStep(Costanti.EnumStepInstallazione.SET_DEFAULT_LANGUAGE_SA) = e.DatiEventArgs.EsitoStep
                        Else
                            GlobalSingleton.Instance.EsitiStep.Add(Costanti.EnumStepInstallazione.SET_DEFAULT_LANGUAGE_SA, e.DatiEventArgs.EsitoStep)
                        End If
                        RaiseEvent SplashFormEvent(e)
                        RaiseEvent ProgressSetupEvent(e)
                    End If

                    ' With forzaRegolaFirewall set to False, the error marker ends the run with a
                    ' KO SetupTerminatoEvent. With it set to True, this block is skipped and the
                    ' firewall block below runs.
                    If (logSetup.Contains("ERR-Errore nell'Installazione")) And Not forzaRegolaFirewall Then
                        e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.SETUP_COMPLETATO)
                        e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.KO
                        RaiseEvent SetupTerminatoEvent(e)
                    End If
                    ' Example: a log holding both the error and the success marker, read with
                    ' forzaRegolaFirewall False, raises a KO completion and then runs the firewall
                    ' step, which can raise an OK completion as well.
                    If (logSetup.Contains("INF-Installazione terminata correttamente")) Or forzaRegolaFirewall Then

                        'Set regola firewall
                        '***********************************
                        If ModMain.WindowsFirewallAttivo() Then
                            'Windows Firewall Attivo
                            If (Set_Regola_Firewall() = Costanti.EnumEsitoOperazione.OK) Then

                                e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.SETUP_COMPLETATO)
                                e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.OK
                                RaiseEvent SetupTerminatoEvent(e)
                            Else
                                e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.SET_REGOLA_FIREWALL)
                                e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.KO
                                e.DatiEventArgs.UpdateInfo = String.Format("Impostazione regola firewall non eseguita")

                                'SCRIVO SU GLOBALSINGLETON ESITOSTEP
                                If GlobalSingleton.Instance.EsitiStep.ContainsKey(Costanti.EnumStepInstallazione.SET_REGOLA_FIREWALL) Then
                                    GlobalSingleton.Instance.EsitiStep(Costanti.EnumStepInstallazione.SET_REGOLA_FIREWALL) = e.DatiEventArgs.EsitoStep
                                Else
                                    GlobalSingleton.Instance.EsitiStep.Add(Costanti.EnumStepInstallazione.SET_REGOLA_FIREWALL, e.DatiEventArgs.EsitoStep)
                                End If

                                RaiseEvent SplashFormEvent(e)
                            End If
                        Else
                            ' Windows Firewall non attivo
                            e.DatiEventArgs.Reset(Costanti.EnumStepInstallazione.SETUP_COMPLETATO)
                            e.DatiEventArgs.EsitoStep = Costanti.EnumEsitoOperazione.OK
                            RaiseEvent SetupTerminatoEvent(e)
                        End If

                    End If
                End If
                ' Released here after all markers have been processed, whether or not the log file
                ' existed.
                GlobalSingleton.Instance.ControlloInCorso = False
            Else
                LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " Controllo file .log già in esecuzione")
            End If
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> EXIT")
        Catch ex As Exception
            GlobalSingleton.Instance.ControlloInCorso = False
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> ERRORE " + ex.Message + " " + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the SSMS setup through InstallazioneSSMS.bat in PathDownloads without waiting for it.
    ''' LogSSMS is the method that later looks for the outcome markers in SSMSInstall.log.
    ''' </summary>
    Public Sub InstallaSSMS()

        Dim myProcess As New Process

        Try

            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> INIZIO")

            ' The check is on the SSMS installer executable, but the file actually started is the
            ' batch file next to it.
            If My.Computer.FileSystem.FileExists(GlobalSingleton.Instance.PathDownloads + "SQLManagementStudio_x86_ENU.exe") Then

                Dim infoProcessStartInfo As New ProcessStartInfo(GlobalSingleton.Instance.PathDownloads + "InstallazioneSSMS.bat")

                ' Shell execute is needed to launch a .bat file directly, without naming cmd.exe
                ' as the program.
                infoProcessStartInfo.UseShellExecute = True
                myProcess.StartInfo = infoProcessStartInfo
                myProcess.Start()

                LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " SSMS avvio installazione")
            Else

                LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " File SQLManagementStudio_x86_ENU.exe non presente. SSMS non installato")

            End If

            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> EXIT")
        Catch ex As Exception
            ' Errors are only logged. Callers get no outcome and no event from this method.
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> ERROR " + ex.Message + " - " + ex.StackTrace)
        End Try

    End Sub

#End Region

#Region " Metodi Privati "

    ''' <summary>
    ''' Avvia il processo di installazione GB e provvede ad attendere l'estrazione dai file ZIP degli archivi da installare e la loro registrazione.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Avvio_Installazione_GB() As Costanti.EnumEsitoOperazione

        ' One Process object is reused for all three extractions. Each run gets a fresh StartInfo
        ' and is started only after the previous run has exited.
        Dim myProcess As New Process
        Dim infoProcessStartInfo As ProcessStartInfo

        ' Labels the current extraction phase, so the error log in the catch shows which archive
        ' was being handled.
        Dim args As String = ""
        Dim sArg As New System.Text.StringBuilder
        Dim e As New GbEventArgs

        Try

            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> INIZIO")
            ' Writes the value into the current user's Environment registry key only if it is not
            ' already present, before any archive is extracted.
            If Not ModMain.IsGbSqlVersionPresenteSuRegistro() Then
                LogService.INSTANCE.Info("Chiave installazione SQL su registro non presente la scrivo")
                Dim rk As RegistryKey
                Dim subKey As String
                ' variabile ambiente 32/64 bit
                ' settata da GBStationSetup
                subKey = "Environment\"
                rk = Registry.CurrentUser
                ' OpenSubKey needs True as its second argument to open the key for writing,
                ' otherwise SetValue throws. A missing Environment key would return Nothing and
                ' end up in the catch as KO.
                rk = rk.OpenSubKey(subKey, True)
                rk.SetValue("GalmeTor.GBSqlVersion", "INSTALLA_COM_COMUNE", RegistryValueKind.String)
                LogService.INSTANCE.Info("Chiave installazione SQL scritta su registro")
            End If

            e.DatiEventArgs.UpdateInfo = String.Format("Installazione GB estrazione archivi in corso.")
            RaiseEvent AggiornaDescrizioneStep(e)

            'Procedo all'estrazione del pacchetto GB nella root della partizione di sistema
            '******************************************************************************

            infoProcessStartInfo = New ProcessStartInfo
            args = "UNZIP APP.ZIP"
            infoProcessStartInfo.WorkingDirectory = GlobalSingleton.Instance.PathDownloads
            infoProcessStartInfo.FileName = "unzip.exe"

            ' -n tells unzip never to overwrite existing files, so files already present in
            ' PathGbExe from app.zip are kept. -d sets the target folder.
            sArg.AppendFormat(" -n {0}app.zip -d {1}", GlobalSingleton.Instance.PathDownloads, GlobalSingleton.Instance.PathGbExe)
            infoProcessStartInfo.Arguments = sArg.ToString
            infoProcessStartInfo.CreateNoWindow = True
            infoProcessStartInfo.WindowStyle = ProcessWindowStyle.Hidden

            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " WorkingDirectory -->" + GlobalSingleton.Instance.PathDownloads)
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " FileName -->unzip.exe")
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " Arguments -->" + sArg.ToString())

            myProcess.StartInfo = infoProcessStartInfo
            myProcess.Start()

            ' Polls every 100 ms and calls DoEvents, so the calling UI thread keeps handling
            ' messages, such as repaints from the events raised here, while unzip runs.
            While myProcess.HasExited = False
                Threading.Thread.Sleep(100)
                System.Windows.Forms.Application.DoEvents()
            End While


            'Procedo all'estrazione e registrazione delle librerie necessarie per funzionamento GB


            e.DatiEventArgs.UpdateInfo = String.Format("Installazione GB estrazione e registrazione librerie in corso.")
            RaiseEvent AggiornaDescrizioneStep(e)

            ' Clears the builder. Without this the new arguments would be added to the previous
            ' ones and unzip would get both archives' options.
            sArg.Length = 0
            infoProcessStartInfo = New ProcessStartInfo
            args = "UNZIP LIB.ZIP"
            infoProcessStartInfo.WorkingDirectory = GlobalSingleton.Instance.PathDownloads
            infoProcessStartInfo.FileName = "unzip.exe"

            ' -o overwrites existing files without asking, so the library files are always
            ' replaced. This archive goes to the fixed folder C:\GB\ instead of PathGbExe.
            sArg.AppendFormat(" -o {0}lib.zip -d {1}", GlobalSingleton.Instance.PathDownloads, "C:\GB\")
            infoProcessStartInfo.Arguments = sArg.ToString
            infoProcessStartInfo.CreateNoWindow = True
            infoProcessStartInfo.WindowStyle = ProcessWindowStyle.Hidden

            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " WorkingDirectory -->" + GlobalSingleton.Instance.PathDownloads)
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " FileName -->unzip.exe")
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " Arguments -->" + sArg.ToString())


            myProcess.StartInfo = infoProcessStartInfo
            myProcess.Start()

            While myProcess.HasExited = False
                Threading.Thread.Sleep(100)
                System.Windows.Forms.Application.DoEvents()
            End While

            'Procedo all'estrazione e registrazione degli eseguibili GB
            e.DatiEventArgs.UpdateInfo = String.Format("Installazione GB estrazione eseguibili in corso.")
            RaiseEvent AggiornaDescrizioneStep(e)
            sArg.Length = 0

            infoProcessStartInfo = New ProcessStartInfo
            args = "UNZIP GB.EXE.ZIP"
            infoProcessStartInfo.WorkingDirectory = GlobalSingleton.Instance.PathDownloads
            infoProcessStartInfo.FileName = "unzip.exe"


            ' The executables are also extracted with -o, so each run replaces the GB executables
            ' in PathGbExe.
            sArg.AppendFormat(" -o {0}gb.exe.zip -d {1}", GlobalSingleton.Instance.PathDownloads, GlobalSingleton.Instance.PathGbExe)
            infoProcessStartInfo.Arguments = sArg.ToString
            infoProcessStartInfo.CreateNoWindow = True
            infoProcessStartInfo.WindowStyle = ProcessWindowStyle.Hidden

            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " WorkingDirectory -->" + GlobalSingleton.Instance.PathDownloads)
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " FileName -->unzip.exe")
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " Arguments -->" + sArg.ToString())


            myProcess.StartInfo = infoProcessStartInfo
            myProcess.Start()

            While myProcess.HasExited = False
                Threading.Thread.Sleep(100)
                System.Windows.Forms.Application.DoEvents()
            End While

            ' The result depends only on whether an exception was thrown. The exit codes of the
            ' unzip runs are not read.
            e.DatiEventArgs.UpdateInfo = String.Format("Installazione GB completata.")
            RaiseEvent AggiornaDescrizioneStep(e)
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> EXIT")
        Catch ex As Exception
            ' args gives the phase that failed, for example "UNZIP LIB.ZIP" if the second
            ' extraction threw.
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> STEP: " + args + " ERRORE " + ex.Message + " " + ex.StackTrace)

            e.DatiEventArgs.UpdateInfo = String.Format("Installazione GB interrotta.")
            RaiseEvent AggiornaDescrizioneStep(e)

            Return Costanti.EnumEsitoOperazione.KO
        Finally

            If Not IsNothing(myProcess) Then
                myProcess = Nothing
            End If

        End Try

        Return Costanti.EnumEsitoOperazione.OK

    End Function

    ''' <summary>
    ''' Installs up to three prerequisites one after another, each only when it is missing and its
    ''' installer is in PathFissaServizio, and waits for each to finish. It returns KO only on an
    ''' exception, so missing installers still give OK.
    ''' </summary>
    Private Function Chk_Pacchetti_Aggiuntivi() As Costanti.EnumEsitoOperazione

        Dim infoProcessStartInfoNativeClient As ProcessStartInfo
        Dim infoProcessStartInfoBackward As ProcessStartInfo
        Dim infoProcessStartInfoAccess2007 As ProcessStartInfo

        Dim myProcessNativeClient As New Process
        Dim myProcessBackward As New Process
        Dim myProcessAccessDriver2007 As New Process

        Dim proseguiInstallazione As Boolean = False
        Dim installFile As String = ""


        'test separazione packageAccessDriver da sql native e backward
        Try

            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> INIZIO")

            'AccessDatabaseEngine
            If Not ModMain.Ace12SuRegistro() And My.Computer.FileSystem.FileExists(GlobalSingleton.Instance.PathFissaServizio + "AccessDatabaseEngine.exe") Then


                ' /passive runs the installer with a progress bar and no prompts, which lets it
                ' finish without user input.
                infoProcessStartInfoAccess2007 = New ProcessStartInfo(GlobalSingleton.Instance.PathFissaServizio + "AccessDatabaseEngine.exe", " /passive ")
                infoProcessStartInfoAccess2007.UseShellExecute = True
                myProcessAccessDriver2007.StartInfo = infoProcessStartInfoAccess2007
                myProcessAccessDriver2007.Start()
                ' WaitForExit returns False after two minutes if the process is still running, so
                ' this loop keeps waiting in two-minute slices until the installer exits. There is
                ' no overall time limit.
                Do
                Loop Until myProcessAccessDriver2007.WaitForExit(120000)

                LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " AccessDatabaseEngine installato")
            Else

                LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " AccessDatabaseEngine già su registro o file non scaricato")

            End If

            'SQL NATIVE CLIENT
            If Not ModMain.SqlncliSuRegistro() Then


                installFile = ""
                proseguiInstallazione = False

                installFile = GlobalSingleton.Instance.PathFissaServizio + "sqlncli.msi"

                If My.Computer.FileSystem.FileExists(installFile) Then

                    proseguiInstallazione = True
                    ' msiexec /i installs the package. The license property accepts the native
                    ' client terms so the passive install does not stop for consent.
                    infoProcessStartInfoNativeClient = New ProcessStartInfo("msiexec.exe", " /i " + installFile + " /passive IACCEPTSQLNCLILICENSETERMS=YES")
                    infoProcessStartInfoNativeClient.UseShellExecute = True

                Else

                    LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " SQL Native client file sqlncli.msi non scaricato")

                End If

                If proseguiInstallazione Then

                    myProcessNativeClient.StartInfo = infoProcessStartInfoNativeClient
                    myProcessNativeClient.Start()
                    Do
                    Loop Until myProcessNativeClient.WaitForExit(120000)
                    LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " SQL Native client installato file:" + installFile)

                    ' Written right after msiexec exits. The msiexec exit code is not checked, so
                    ' the file shows that the install ran, not that it succeeded.
                    ModMain.CreaFile("c:\Gb\Servizio\sqlncli_Installed.gb")

                End If

            Else

                LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " SQL Native client già su registro")

            End If

            'SQL 2005 BACKWARD COMPATIBILITY
            If Not My.Computer.FileSystem.FileExists("c:\Gb\Servizio\SQLServer2005_BC_Installed.gb") Then

                installFile = ""
                proseguiInstallazione = False

                installFile = GlobalSingleton.Instance.PathFissaServizio + "SQLServer2005_BC.msi"

                If My.Computer.FileSystem.FileExists(installFile) Then

                    proseguiInstallazione = True
                    infoProcessStartInfoBackward = New ProcessStartInfo("msiexec.exe", " /i " + installFile + " /passive ")
                    infoProcessStartInfoBackward.UseShellExecute = True

                Else

                    LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " SQL 2005 Backward file SQLServer2005_BC.msi non scaricato")

                End If

                If proseguiInstallazione Then

                    myProcessBackward.StartInfo = infoProcessStartInfoBackward
                    myProcessBackward.Start()
                    Do
                    Loop Until myProcessBackward.WaitForExit(120000)
                    LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " SQL 2005 Backward installato file:" + installFile)

                    ModMain.CreaFile("c:\Gb\Servizio\SQLServer2005_BC_Installed.gb")

                End If

            Else

                LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " SQL 2005 Backward già su registro")

            End If

            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> EXIT")

        Catch ex As Exception
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> ERRORE " + ex.Message + " " + ex.StackTrace)
            Return Costanti.EnumEsitoOperazione.KO
        Finally

            ' Only the local references are dropped. Each Process object is released without
            ' calling Close or Dispose.
            If Not IsNothing(myProcessAccessDriver2007) Then
                myProcessAccessDriver2007 = Nothing
            End If

            If Not IsNothing(myProcessNativeClient) Then
                myProcessNativeClient = Nothing
            End If

            If Not IsNothing(myProcessBackward) Then
                myProcessBackward = Nothing
            End If

        End Try

        Return Costanti.EnumEsitoOperazione.OK

    End Function

    ''' <summary>
    ''' Verifica la versione di Windows su cui si sta installando GB.
    ''' Questa funzionalità abilita/disabilita i vari pezzi del setup. 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Chk_Software() As Costanti.EnumEsitoOperazione

        Dim argomento As String = ""
        Dim stringa As String = ""
        Dim _build As String = ""
        Dim id As String = ""

        Dim esito As Costanti.EnumEsitoOperazione

        Try
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> INIZIO")

            esito = Costanti.EnumEsitoOperazione.OK

            Dim _text As String = "OSVersion: " + System.Environment.OSVersion.ToString()
            ' The lazy groups capture the parts between dots. For "Microsoft Windows NT 5.1.2600
            ' Service Pack 3" this gives Argument "5", stringa "1", build "2600" and id "3".
            ' Because id is lazy at the end of the pattern, it takes a single character.
            Dim _regex As New System.Text.RegularExpressions.Regex("Microsoft Windows NT (?<Argument>.+?)\.(?<stringa>.+?)\.(?<build>.+?)\ Service Pack (?<id>.+?)")
            Dim _match As System.Text.RegularExpressions.Match = _regex.Match(_text)

            If (_match.Success) Then

                argomento = _match.Groups("Argument").Value
                stringa = _match.Groups("stringa").Value
                id = _match.Groups("id").Value
                _build = _match.Groups("build").Value

            Else
                ' Used for versions without a service pack. For "Microsoft Windows NT 6.1.7601" it
                ' gives Argument "6" and stringa "1", and id stays empty.
                _regex = New System.Text.RegularExpressions.Regex("Microsoft Windows NT (?<Argument>.+?)\.(?<stringa>.+?)\.(?<build>.+?)")
                _match = _regex.Match(_text)

                If (_match.Success) Then
                    argomento = _match.Groups("Argument").Value
                    stringa = _match.Groups("stringa").Value
                    _build = _match.Groups("build").Value
                Else

                    LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> Impossibile verificare il Sistema Operativo")

                End If

            End If

            ' Any major version other than "5", such as "6" or "10", matches neither rule below
            ' and stays OK.
            If (argomento.Length > 0) Then
                'Win 7 deve installare GB, quindi lascio solo controllo minimo versione nt e sp
                If argomento = "5" And stringa = "1" And (id <> "3") Then
                    esito = Costanti.EnumEsitoOperazione.KO
                End If

                ' Version 5.2 needs service pack 2 or higher. CInt("1") gives 1, which is below 2,
                ' so KO, and an empty id is KO as well.
                If argomento = "5" And stringa = "2" Then
                    If (id.Length > 0) Then
                        If (CInt(id) < 2) Then
                            esito = Costanti.EnumEsitoOperazione.KO
                        End If
                    Else
                        If (id.Length = 0) Then
                            esito = Costanti.EnumEsitoOperazione.KO
                        End If
                    End If

                    ' On 5.2 a 64-bit system is always KO, even with a high enough service pack.
                    If System.Environment.Is64BitOperatingSystem Then
                        'obsolescenza xp64 - non esiste un service pack x64 per xp, la release 2 si applica solo a x86
                        esito = Costanti.EnumEsitoOperazione.KO
                    End If

                End If

            End If

            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> EXIT")
        Catch ex As Exception
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> ERRORE " + ex.Message + " " + ex.StackTrace)
            ' A parse error such as CInt on a non-numeric id lands here and is treated as an
            ' unsupported system.
            Return Costanti.EnumEsitoOperazione.KO
        End Try

        Return esito

    End Function

    ''' <summary>
    ''' Installs the instance GB_MSSQL_EXPRESS silently from SQLEXPR_x86_ENU.exe in PathDownloads,
    ''' unless its executable already exists. The result is OK once the setup process exits, and its
    ''' exit code is not read.
    ''' </summary>
    Private Function Installazione_SQL_SERVER() As Costanti.EnumEsitoOperazione

        Dim myProcess As New Process

        Dim sArg As New System.Text.StringBuilder
        Dim pathExeSql As String

        Try

            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> INIZIO")

            pathExeSql = ModMain.GetPathExeSql()

            ' When ModMain reports an existing executable, the instance counts as installed and
            ' setup is skipped, which makes repeated runs of InstallWorker harmless for this step.
            If Len(pathExeSql) > 0 And My.Computer.FileSystem.FileExists(pathExeSql) Then
                'Verificato che esista, l'istanza GB_MSSQL_EXPRESS, impossibile reinstallare
                LogService.INSTANCE.Info(ModMain.GetCurrentMethod() + " --> Path exe sql:" + pathExeSql)
                LogService.INSTANCE.Info(ModMain.GetCurrentMethod() + " --> Instanza GB_MSSQL_EXPRESS già installata")
                Return Costanti.EnumEsitoOperazione.OK
            End If

            'Verifico se esiste una cartella sql server on GB_MSSQL_EXPRESS
            '**************************************************************
            pathExeSql = ModMain.GetPathDataBaseSistemaSql()

            'verificato che non esista l'istanza GB_MSSQL_EXPRESS, controllo se prsente la cartella di installazione e procedo alla sua eliminazione.
            If Len(pathExeSql) > 0 And My.Computer.FileSystem.DirectoryExists(pathExeSql) Then
                'tentativo di eliminazione della cartella dell'istanza.
                Try
                    ' The deletion is permanent, not to the Recycle Bin. Errors are shown only as
                    ' dialogs, and a canceled dialog throws, which is caught below and returns KO
                    ' before setup starts.
                    My.Computer.FileSystem.DeleteDirectory(pathExeSql, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently, FileIO.UICancelOption.ThrowException)
                Catch ex As Exception
                    LogService.INSTANCE.Info(ModMain.GetCurrentMethod() + " --> Impossibile eliminare la cartella:" + pathExeSql)
                    LogService.INSTANCE.Info(ModMain.GetCurrentMethod() + " --> Instanza GB_MSSQL_EXPRESS interrotta")
                    Return Costanti.EnumEsitoOperazione.KO
                End Try
            End If

            'Procedo all'installazione dell'istanza GB_MSSQL_EXPRESS
            '******************************************************

            Dim infoProcessStartInfo As New ProcessStartInfo

            '***************** ATTENZIONE Gb_MSSQL_Express x86: sempre 32 bit anche su x64 per uniformare il sistema
            sArg.Append(" /QS")
            sArg.AppendFormat(" /SAPWD={0}", "<SA_PASSWORD>")
            sArg.Append(" /INSTANCEID=GB_MSSQL_EXPRESS")
            sArg.Append(" /ACTION=Install")
            sArg.Append(" /FEATURES=SQLENGINE")
            sArg.Append(" /HELP=False")
            sArg.Append(" /INDICATEPROGRESS=False")
            sArg.Append(" /ERRORREPORTING=False")
            sArg.Append(" /SQMREPORTING=False")
            sArg.Append(" /INSTANCENAME=GB_MSSQL_EXPRESS")
            sArg.Append(" /SQLSVCSTARTUPTYPE=Automatic")
            sArg.Append(" /ENABLERANU=True")
            ' The service runs as LocalSystem and starts automatically. Local Administrators and
            ' the current user become sysadmins, so later steps can log in as sa.
            sArg.Append(" /SQLSVCACCOUNT=""NT AUTHORITY\SYSTEM""")
            sArg.Append(" /SQLSYSADMINACCOUNTS=BUILTIN\ADMINISTRATORS")
            sArg.Append(" /SECURITYMODE=SQL")
            sArg.Append(" /ADDCURRENTUSERASSQLADMIN=True")
            sArg.Append(" /TCPENABLED=1")
            sArg.Append(" /NPENABLED=0")
            ' The Browser service set to Automatic lets clients find the named instance over UDP
            ' 1434, which is the port the firewall step opens.
            sArg.Append(" /BROWSERSVCSTARTUPTYPE=Automatic")
            sArg.Append(" /IACCEPTSQLSERVERLICENSETERMS=True")

            infoProcessStartInfo.WorkingDirectory = GlobalSingleton.Instance.PathDownloads
            infoProcessStartInfo.FileName = "SQLEXPR_x86_ENU.exe"

            infoProcessStartInfo.Arguments = sArg.ToString

            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " WorkingDirectory -->" + GlobalSingleton.Instance.PathDownloads)
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " FileName -->SQLEXPR_x86_ENU.exe")
            ' The logged copy of the arguments has the sa password replaced with ######. The real
            ' string passed to setup is unchanged.
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " Arguments -->" + sArg.ToString().Replace("<SA_PASSWORD>", "######"))

            myProcess.StartInfo = infoProcessStartInfo

            ' Avvio l'installazione
            '**********************
            myProcess.Start()

            ' Blocks the caller until setup exits, pumping UI messages every 100 ms so the window
            ' stays responsive.
            While myProcess.HasExited = False
                Threading.Thread.Sleep(100)
                System.Windows.Forms.Application.DoEvents()
            End While

            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> EXIT")
        Catch ex As Exception
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> ERRORE " + ex.Message + " " + ex.StackTrace)
            Return Costanti.EnumEsitoOperazione.KO
        End Try

        Return Costanti.EnumEsitoOperazione.OK
    End Function

    ''' <summary>
    ''' Checks that the new instance accepts sa logins and sets sa's default language to Italian.
    ''' Both are done on one connection to master, so a failed login and a failed ALTER LOGIN both
    ''' return KO.
    ''' </summary>
    Private Function Chk_ConnessioneDB_e_SetLanguageSA() As Costanti.EnumEsitoOperazione
        Dim sArg As New System.Text.StringBuilder

        ' forzo la lingua su utente sa con l'installazione appena effettuata - ed in caso sia impostata nel SO (win 10) la lingua inglese-
        ' per compatibilità con toscano, quando attivo il pool gb_mssql_express l'utente di default viene impostato come acim - una lingua dialetto - che non è riconosciuta dal toscano.

        Try
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> INIZIO")
            Dim connessioneOk As Boolean = False
            Dim sqlDbConnection = New SqlClient.SqlConnection
            Try

                ' The connect timeout is in seconds, so 520 gives an instance that is still
                ' starting almost nine minutes to answer before the step fails.
                sqlDbConnection.ConnectionString = String.Format("Data Source=.\GB_MSSQL_EXPRESS;Database=master;User Id=sa;Password=<SA_PASSWORD>;Connect Timeout=520;")
                sqlDbConnection.Open()

                ' impostazione default_language per la gestione corretta della connessione verso toscano
                ' la lingua impostata sul SO è inglese, lingua che il driver acim non è in grado gestire e forza la transaction manager
                ' su dtc su regisrto (come vedremo) per la gestione dei log

                Using cmd As New SqlClient.SqlCommand("ALTER LOGIN sa WITH DEFAULT_LANGUAGE = Italian;", sqlDbConnection)
                    ' ALTER LOGIN sets only the default for new sessions of sa. Sessions that are
                    ' already open keep their language.
                    cmd.ExecuteNonQuery()
                End Using
                sqlDbConnection.Close()
                LogService.INSTANCE.Debug("Impostata Lingua Italian per utente sa")
            Catch ex As Exception
                Throw ex
            Finally
                ' Closes the connection on every path, including after the exception above is
                ' rethrown to the outer catch, which turns it into KO.
                If sqlDbConnection.State = ConnectionState.Open Then
                    sqlDbConnection.Close()
                End If
            End Try
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> EXIT Impostata lingua default utente sa")
        Catch ex As Exception
            LogService.INSTANCE.Errore(ModMain.GetCurrentMethod() + " --> ERRORE " + ex.Message + " " + ex.StackTrace)
            Return Costanti.EnumEsitoOperazione.KO
        End Try

        Return Costanti.EnumEsitoOperazione.OK
    End Function

    ''' <summary>
    ''' Adds two inbound rules through netsh: UDP port 1434 and the SQL executable from
    ''' GetPathExeSql. It chooses the older firewall syntax on Windows 5.x and advfirewall syntax
    ''' otherwise.
    ''' </summary>
    Public Function Set_Regola_Firewall() As Costanti.EnumEsitoOperazione

        Dim infoProcessStartInfo As ProcessStartInfo
        Dim myProcess As New Process
        Dim pathExeSql As String = ""

        Try

            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> INIZIO")

            pathExeSql = ModMain.GetPathExeSql() '"C:\Program Files\Microsoft SQL Server\100\Shared\SqlWriter.exe"

            'Aggiungo le righe necessarie affinchè venga abilitato la connessione/autenticazione SQL verso porta 1434 e verso eseguibile
            'Occorre inserire il parametro enable per versioni da Win7 trattandosi di enable e non overwritte

            If Microsoft.VisualBasic.Mid(System.Environment.OSVersion.Version.ToString, 1, 1) = "5" Then
                'Operazione su SO <7-2003-XP
                LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> Versione SO 5.x")
                'Apre la porta UDP 1434 ma al momento non la imposta nella regola applicata
                infoProcessStartInfo = New ProcessStartInfo
                infoProcessStartInfo.WindowStyle = ProcessWindowStyle.Hidden
                infoProcessStartInfo.FileName = "cmd.exe"
                infoProcessStartInfo.Arguments = " /c netsh firewall add portopening UDP 1434 GB-UDP-Port"
                ' Each netsh call is started without waiting for it to finish or reading its exit
                ' code. OK therefore means the commands were launched without an exception, not
                ' that the rules exist.
                System.Diagnostics.Process.Start(infoProcessStartInfo)
                LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> Regola UDP OK")

                ' Quotes are added because the executable path usually contains spaces, and netsh
                ' would split an unquoted path into several arguments.
                Dim ClientSQLExpr As String = Chr(34) + pathExeSql + Chr(34)
                infoProcessStartInfo = New ProcessStartInfo
                infoProcessStartInfo.WindowStyle = ProcessWindowStyle.Hidden
                infoProcessStartInfo.FileName = "cmd.exe"
                infoProcessStartInfo.Arguments = " /c netsh firewall add allowedprogram " + ClientSQLExpr + " GB-GB_MSSQL_EXPRESS ENABLE"
                System.Diagnostics.Process.Start(infoProcessStartInfo)
                LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> Regola GB-GB_MSSQL_EXPRESS OK")


            Else
                'Operazione su SO >=7
                LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> Versione SO 6.x")

                infoProcessStartInfo = New ProcessStartInfo
                infoProcessStartInfo.WindowStyle = ProcessWindowStyle.Hidden
                infoProcessStartInfo.FileName = "cmd.exe"
                ' advfirewall adds a new rule each time it is called, so running this step twice
                ' creates duplicate rules with the same name.
                infoProcessStartInfo.Arguments = " /c netsh advfirewall firewall add rule name=GB-UDP-Port dir=in action=allow protocol=UDP localport=1434 "
                System.Diagnostics.Process.Start(infoProcessStartInfo)
                LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> Regola UDP OK")

                Dim ClientSQLExpr As String = Chr(34) + pathExeSql + Chr(34)

                infoProcessStartInfo = New ProcessStartInfo
                infoProcessStartInfo.WindowStyle = ProcessWindowStyle.Hidden
                infoProcessStartInfo.FileName = "cmd.exe"
                ' enable=yes makes sure the program rule is active as soon as it is created.
                infoProcessStartInfo.Arguments = " /c netsh advfirewall firewall add rule name=" + Chr(34) + "GB-GB_MSSQL_EXPRESS" + Chr(34) + " dir=in action=allow program=" + ClientSQLExpr + " enable=yes"
                System.Diagnostics.Process.Start(infoProcessStartInfo)
                LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> Regola GB-GB_MSSQL_EXPRESS OK")

            End If

            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> EXIT")
        Catch ex As Exception
            LogService.INSTANCE.Debug(ModMain.GetCurrentMethod() + " --> ERRORE " + ex.Message + " " + ex.StackTrace)
            ' A KO here reaches InstallWorker and LogSetupAggiornato only as a splash update,
            ' without a SetupTerminatoEvent.
            Return Costanti.EnumEsitoOperazione.KO
        End Try

        Return Costanti.EnumEsitoOperazione.OK

    End Function

#End Region

End Class
End Namespace
