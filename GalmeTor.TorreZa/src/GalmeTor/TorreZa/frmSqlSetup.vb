Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Windows.Forms

Namespace GalmeTor.TorreZa
''' <summary>
''' Wizard form that walks the user through the SQL Server setup. It downloads the needed files
''' itself, then hands the install to G_doInstall and repaints its step list from the events that
''' object raises. Step outcomes live in GlobalSingleton.Instance.EsitiStep and the current step in
''' StepInstallazione, so both the handlers and the painting code read and write that shared state.
''' </summary>
Public Class frmSqlSetup

    ''' <summary>
    ''' Result of G_doInstall.InstallWorker, stored by btnOk_Click only when the download step ends
    ''' OK.
    ''' </summary>
    Dim _response As InstallResponse
    Private webClient As WebClient
    ''' <summary>
    ''' Started in DownloadFile and reset in Completed, once per file.
    ''' </summary>
    Private sw As New Stopwatch
    ''' <summary>
    ''' Handshake between the download wait loops in DownloadFiles and the Completed callback. The
    ''' loops set it False before each download and spin with Application.DoEvents until Completed
    ''' sets it True.
    ''' </summary>
    Private G_DownloadsCompleted As Boolean
    ''' <summary>
    ''' Key in GlobalSingleton.Instance.FilesToDownloads of the file now downloading.
    ''' ProgressChanged and Completed use it to find the entry to update, so it must be set before
    ''' DownloadFile is called.
    ''' </summary>
    Private G_NomeFileInDownloading As String = ""
    ''' <summary>
    ''' Set False by SetupTerminato before it starts the SSMS install and True by
    ''' SetupTerminatoSSMS; SetupTerminato polls until it flips.
    ''' </summary>
    Private G_SSMSTerminato As Boolean

    ''' <summary>
    ''' Wires the form to G_doInstall's progress and completion events, then labels the start button
    ''' and paints the initial step. Each handler attached here is detached in
    ''' frmSqlSetup_FormClosing; without that pairing G_doInstall would keep raising events into a
    ''' closed form.
    ''' </summary>
    Private Sub frmSqlSetup_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            ' The overall bar and the re-run button stay hidden until needed: PaintForm shows the
            ' bar at DOWNLOAD_FILES, and SetupTerminato shows re-run on KO.
            PBAvanzamento.Visible = False
            btnReRun.Visible = False

            AddHandler G_doInstall.ProgressSetupEvent, AddressOf AggiornaProgressSetup
            AddHandler G_doInstall.SetupTerminatoEvent, AddressOf SetupTerminato
            AddHandler G_doInstall.SetupGBTerminatoEvent, AddressOf SetupGBTerminato
            AddHandler G_doInstall.SetupSSMSTerminatoEvent, AddressOf SetupTerminatoSSMS
            AddHandler G_doInstall.SplashFormEvent, AddressOf SplashFormUpdate
            AddHandler G_doInstall.AggiornaDescrizioneStep, AddressOf AggiornaDescrizioneStep


            LogService.INSTANCE.Info(GetCurrentMethod() + " -> INIZIO")

            ' GestioneRiprendi runs before painting so the button already reads "Riprendi" when a
            ' previous setup log exists; exceptions it rethrows land in the Catch below.
            GestioneRiprendi()
            PaintForm()

            LogService.INSTANCE.Info(GetCurrentMethod() + " -> EXIT")
        Catch ex As Exception
            LogService.INSTANCE.Errore(GetCurrentMethod() + " --> ERRORE " + ex.Message + " " + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Routes the close button through the same cleanup as a real close. The handler is called
    ''' directly with UserClosing arguments, so events are unsubscribed and the thread's message
    ''' loop is ended.
    ''' </summary>
    Private Sub cmdChiudi_Click(sender As System.Object, e As System.EventArgs) Handles cmdChiudi.Click
        Try

            frmSqlSetup_FormClosing(Me, New FormClosingEventArgs(CloseReason.UserClosing, False))
        Catch ex As Exception
            LogService.INSTANCE.Errore(GetCurrentMethod() + " --> ERRORE " + ex.Message + " " + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Detaches every G_doInstall handler added in frmSqlSetup_Load, then calls
    ''' Application.ExitThread, which ends the message loop of the current thread rather than only
    ''' hiding this form. Reached when the window closes, from cmdChiudi_Click and from
    ''' SetupGBTerminato.
    ''' </summary>
    Private Sub frmSqlSetup_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            LogService.INSTANCE.Info(GetCurrentMethod() + " --> INIZIO")

            RemoveHandler G_doInstall.ProgressSetupEvent, AddressOf AggiornaProgressSetup
            RemoveHandler G_doInstall.SetupTerminatoEvent, AddressOf SetupTerminato
            RemoveHandler G_doInstall.SetupGBTerminatoEvent, AddressOf SetupGBTerminato
            RemoveHandler G_doInstall.SetupSSMSTerminatoEvent, AddressOf SetupTerminatoSSMS
            RemoveHandler G_doInstall.SplashFormEvent, AddressOf SplashFormUpdate
            RemoveHandler G_doInstall.AggiornaDescrizioneStep, AddressOf AggiornaDescrizioneStep

            LogService.INSTANCE.Info(GetCurrentMethod() + " --> EXIT")

            Application.ExitThread()
        Catch ex As Exception
            LogService.INSTANCE.Errore(GetCurrentMethod() + " --> ERRORE " + ex.Message + " " + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' The caption mirrors the branch in btnOk_Click. When SqlInstall.log exists in the download
    ''' folder, the button resumes through G_doInstall.LogSetupAggiornato instead of starting a new
    ''' install. Exceptions go back to frmSqlSetup_Load.
    ''' </summary>
    Private Sub GestioneRiprendi()
        Try
            btnOk.Text = "Installa"
            If My.Computer.FileSystem.FileExists(GlobalSingleton.Instance.PathDownloads + "SqlInstall.log") = True Then
                btnOk.Text = "Riprendi"
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Handler for G_doInstall's progress event, also called directly by btnOk_Click. It records
    ''' the reported step as the current one, then repaints with that step's outcome. The step must
    ''' be stored first because PaintForm picks the picture box to update from StepInstallazione.
    ''' </summary>
    Private Sub AggiornaProgressSetup(ByVal arg As GbEventArgs)
        Try
            GlobalSingleton.Instance.StepInstallazione = arg.DatiEventArgs.StepEseguito
            PaintForm(arg.DatiEventArgs.EsitoStep)
            ' Lets the form redraw while the caller is still busy; exceptions are rethrown to
            ' whoever raised the event.
            Application.DoEvents()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Ends the SSMS phase. Setting G_SSMSTerminato releases the polling loop in SetupTerminato,
    ''' and the splash label and bar are hidden before the outcome message appears.
    ''' </summary>
    Private Sub SetupTerminatoSSMS(ByVal arg As GbEventArgs)
        Try
            G_SSMSTerminato = True
            UpdateClose()
            Application.DoEvents()

            ' The SSMS outcome is only reported in a message box; neither branch changes the step
            ' icons.
            If arg.DatiEventArgs.EsitoStep = EnumEsitoOperazione.KO Then
                MsgBox("SSMS non installato." + vbNewLine + "Visualizzare il log per dettagli.", MsgBoxStyle.Critical, "GalmeTor - SQL Setup")
                LogService.INSTANCE.Info(GetCurrentMethod() + " --> EXIT Esito KO")
                Exit Sub
            Else
                MsgBox("SSMS installato.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "GalmeTor - SQL Setup")
                LogService.INSTANCE.Info(GetCurrentMethod() + " --> EXIT Esito OK")
            End If
        Catch ex As Exception
            LogService.INSTANCE.Errore(GetCurrentMethod() + " --> ERRORE " + ex.Message + " " + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Final handler for the GB install. It marks step 11 OK or KO and starts GB.exe from PathGbExe
    ''' only on OK and only when the file exists. In both cases it closes through
    ''' frmSqlSetup_FormClosing, which ends the thread's message loop.
    ''' </summary>
    Private Sub SetupGBTerminato(ByVal arg As GbEventArgs)
        Try
            If arg.DatiEventArgs.EsitoStep = EnumEsitoOperazione.OK Then
                SetImageToPBox(PcBStep11, EnumEsitoOperazione.OK)
                If (My.Computer.FileSystem.FileExists(GlobalSingleton.Instance.PathGbExe + "GB.exe")) Then
                    ExecuteGB(GlobalSingleton.Instance.PathGbExe + "GB.exe")
                End If
            Else
                SetImageToPBox(PcBStep11, EnumEsitoOperazione.KO)
                Dim stringa As New StringBuilder
                stringa.AppendLine("Attenzione!")
                stringa.AppendLine("Setup GB non completato correttamente, alcuni file non sono stati estratti correttamente.")
                stringa.Append("Non è possibile eseguire il GB.")
                MessageBox.Show(Me, stringa.ToString, "GalmeTor - SQL Setup", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            frmSqlSetup_FormClosing(Me, New FormClosingEventArgs(CloseReason.UserClosing, False))
        Catch ex As Exception
            LogService.INSTANCE.Errore(GetCurrentMethod() + " --> ERRORE " + ex.Message + " " + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Handler for the end of the SQL Server install. On KO it exposes the log and re-run buttons
    ''' and stops. On OK it checks the firewall, optionally installs SSMS and waits for it, then
    ''' asks whether to install GB when GB is absent. The answer is left in
    ''' GlobalSingleton.Instance.UserConfermaSetupGb.
    ''' </summary>
    Private Sub SetupTerminato(ByVal arg As GbEventArgs)
        Try
            ' The step is stored before PaintForm for the same reason as in AggiornaProgressSetup.
            GlobalSingleton.Instance.StepInstallazione = arg.DatiEventArgs.StepEseguito
            UpdateClose()
            Application.DoEvents()
            PaintForm(arg.DatiEventArgs.EsitoStep)

            If arg.DatiEventArgs.EsitoStep = EnumEsitoOperazione.KO Then

                ' Invoke marshals the button changes onto the thread that owns the form, so the
                ' buttons are usable once the message box below is dismissed.
                Me.Invoke(Sub()
                              btnVisLog.Visible = True
                              btnVisLog.Enabled = True
                              btnReRun.Visible = True
                              btnReRun.Enabled = True
                          End Sub)
                MsgBox("MS SQL Server non installato." + vbNewLine + "Visualizzare il log per dettagli oppure cliccare su 'Re-run Step'.", MsgBoxStyle.Critical, "GalmeTor - SQL Setup")
                LogService.INSTANCE.Info(GetCurrentMethod() + " --> EXIT Esito KO")
                Exit Sub
            Else
                'SqlServer installato
                'verifico se Firewall attivo 
                If WindowsFirewallAttivo() = False Then
                    LogService.INSTANCE.Info(GetCurrentMethod() + " --> Windows Firewall disattivato")
                    SetImageToPBox(PcBStep10, EnumEsitoOperazione.WARING)
                    MsgBox("Windows Firewall non è attivo la regola di esclusione MS SQL Server 2008 R2 Express dovrà essere fatta manualmente", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "GalmeTor - SQL Setup")
                Else
                    LogService.INSTANCE.Info(GetCurrentMethod() + " --> Windows Firewall attivato")
                End If
                If GlobalSingleton.Instance.InstallaSSMS Then
                    ' Reset before starting, so a True left from an earlier SSMS run cannot end
                    ' the wait at once.
                    G_SSMSTerminato = False
                    G_doInstall.InstallaSSMS()
                    ' Waits on the form's thread: each second it asks G_doInstall to read the SSMS
                    ' log and pumps messages. Only SetupTerminatoSSMS setting G_SSMSTerminato ends
                    ' the loop.
                    Do Until G_SSMSTerminato
                        G_doInstall.LogSSMS()
                        Application.DoEvents()
                        Threading.Thread.Sleep(1000)
                    Loop
                End If
                ' Cleared on every successful run so an earlier Yes does not carry over; it
                ' becomes True only when GB is missing and the user answers Yes.
                GlobalSingleton.Instance.UserConfermaSetupGb = False
                If GlobalSingleton.Instance.IsGBPresente = False Then
                    If MsgBox("MS SQL Server installato." + vbCr + vbCr + "Eseguire anche l'installazione del GB?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "GalmeTor - SQL Setup") = MsgBoxResult.Yes Then
                        LogService.INSTANCE.Info(GetCurrentMethod() + " --> Installazione GB richiesta")
                        GlobalSingleton.Instance.UserConfermaSetupGb = True
                    Else
                        LogService.INSTANCE.Info(GetCurrentMethod() + " --> Installazione GB non richiesta")
                    End If
                    LogService.INSTANCE.Info(GetCurrentMethod() + " --> EXIT Esito OK")
                Else
                    MsgBox("MS SQL Server installato.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "GalmeTor - SQL Setup")
                    LogService.INSTANCE.Info(GetCurrentMethod() + " --> EXIT Esito OK")
                End If
            End If
        Catch ex As Exception
            LogService.INSTANCE.Errore(GetCurrentMethod() + " --> ERRORE " + ex.Message + " " + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Records the step and pushes a status text and a percentage to the splash label and bar. It
    ''' serves as an event handler and is also called directly by btnOk_Click and DownloadFiles to
    ''' report download progress; a percentage of 0 puts the bar in marquee mode.
    ''' </summary>
    Private Sub SplashFormUpdate(ByVal arg As GbEventArgs)
        Try
            GlobalSingleton.Instance.StepInstallazione = arg.DatiEventArgs.StepEseguito
            UpdateInfo(arg.DatiEventArgs.UpdateInfo)
            UpdateProgress(arg.DatiEventArgs.UpdateProgress)
            Application.DoEvents()
        Catch ex As Exception
            LogService.INSTANCE.Errore(GetCurrentMethod() + " --> ERRORE " + ex.Message + " " + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the step-11 caption as the title and the event's text as the description; any exception
    ''' is swallowed, so a failed update never reaches the raiser.
    ''' </summary>
    Private Sub AggiornaDescrizioneStep(ByVal arg As GbEventArgs)
        Try
            lblTitolo.Text = lblStep11.Text
            lblDescrizioneStep.Text = arg.DatiEventArgs.UpdateInfo
            Application.DoEvents()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Reads the recorded outcome of an earlier step. If the step has no entry, the lookup throws
    ''' and the exception is swallowed. The function then falls through and returns the default
    ''' EnumEsitoOperazione value, which SetImageToPBox ignores unless it equals OK, KO or WARING.
    ''' </summary>
    Private Function GetMapKey(ByVal keyToFind As EnumStepInstallazione) As EnumEsitoOperazione
        Try
            Return GlobalSingleton.Instance.EsitiStep.Item(keyToFind)
        Catch ex As Exception
        End Try


    End Function

    ''' <summary>
    ''' Updates the step icons for the current StepInstallazione. The current step's box gets
    ''' esitoStep, each earlier box gets its recorded outcome from EsitiStep, and later boxes are
    ''' left as they are. It ends by calling the parameterless PaintForm for captions, fonts and the
    ''' overall bar.
    ''' </summary>
    Private Sub PaintForm(ByVal esitoStep As EnumEsitoOperazione)
        Dim messaggio As New StringBuilder
        Try

            ' Step 1 is always shown as done, whatever esitoStep says.
            PcBStep1.Image = My.Resources.Ok 'La prima volta che viene lanciato il GB setup significa che l'utente ha CONFERMATO l'installazione dall'apposito messaggio sul GB

            Select Case GlobalSingleton.Instance.StepInstallazione
                ' The installation-type step draws no icon here.
                Case EnumStepInstallazione.TIPO_INSTALLAZIONE

                Case EnumStepInstallazione.DOWNLOAD_FILES
                    SetImageToPBox(PcBStep2, esitoStep)
                ' The installed-software check (PcBStep4) comes before the .NET check (PcBStep3):
                ' the .NET case below reads the recorded software-check outcome.
                Case EnumStepInstallazione.VERIFICA_SOFTWARE_INSTALLATO
                    SetImageToPBox(PcBStep2, GetMapKey(EnumStepInstallazione.DOWNLOAD_FILES))
                    SetImageToPBox(PcBStep4, esitoStep)
                Case EnumStepInstallazione.VERIFICA_PRESENZA_NET_FRAMEWORK
                    SetImageToPBox(PcBStep2, GetMapKey(EnumStepInstallazione.DOWNLOAD_FILES))
                    SetImageToPBox(PcBStep4, GetMapKey(EnumStepInstallazione.VERIFICA_SOFTWARE_INSTALLATO))
                    SetImageToPBox(PcBStep3, esitoStep)
                Case EnumStepInstallazione.VERIFICA_RAM_INSTALLATA
                    SetImageToPBox(PcBStep2, GetMapKey(EnumStepInstallazione.DOWNLOAD_FILES))
                    SetImageToPBox(PcBStep3, GetMapKey(EnumStepInstallazione.VERIFICA_PRESENZA_NET_FRAMEWORK))
                    SetImageToPBox(PcBStep4, GetMapKey(EnumStepInstallazione.VERIFICA_SOFTWARE_INSTALLATO))
                    SetImageToPBox(PcBStep5, esitoStep)
                Case EnumStepInstallazione.VERIFICA_SPAZIO_HD
                    SetImageToPBox(PcBStep2, GetMapKey(EnumStepInstallazione.DOWNLOAD_FILES))
                    SetImageToPBox(PcBStep3, GetMapKey(EnumStepInstallazione.VERIFICA_PRESENZA_NET_FRAMEWORK))
                    SetImageToPBox(PcBStep4, GetMapKey(EnumStepInstallazione.VERIFICA_SOFTWARE_INSTALLATO))
                    SetImageToPBox(PcBStep5, GetMapKey(EnumStepInstallazione.VERIFICA_RAM_INSTALLATA))
                    SetImageToPBox(PcBStep6, esitoStep)
                Case EnumStepInstallazione.VERIFICA_VELOCITA_CPU
                    SetImageToPBox(PcBStep2, GetMapKey(EnumStepInstallazione.DOWNLOAD_FILES))
                    SetImageToPBox(PcBStep3, GetMapKey(EnumStepInstallazione.VERIFICA_PRESENZA_NET_FRAMEWORK))
                    SetImageToPBox(PcBStep4, GetMapKey(EnumStepInstallazione.VERIFICA_SOFTWARE_INSTALLATO))
                    SetImageToPBox(PcBStep5, GetMapKey(EnumStepInstallazione.VERIFICA_RAM_INSTALLATA))
                    SetImageToPBox(PcBStep6, GetMapKey(EnumStepInstallazione.VERIFICA_SPAZIO_HD))
                    SetImageToPBox(PcBStep7, esitoStep)
                ' Both values map to box 8, so the additional packages and the SQL Server start
                ' share one icon.
                Case EnumStepInstallazione.INSTALLA_PACCHETTI_AGGIUNTIVI, EnumStepInstallazione.INIZIO_INSTALLAZIONE_SQL_SERVER
                    SetImageToPBox(PcBStep2, GetMapKey(EnumStepInstallazione.DOWNLOAD_FILES))
                    SetImageToPBox(PcBStep3, GetMapKey(EnumStepInstallazione.VERIFICA_PRESENZA_NET_FRAMEWORK))
                    SetImageToPBox(PcBStep4, GetMapKey(EnumStepInstallazione.VERIFICA_SOFTWARE_INSTALLATO))
                    SetImageToPBox(PcBStep5, GetMapKey(EnumStepInstallazione.VERIFICA_RAM_INSTALLATA))
                    SetImageToPBox(PcBStep6, GetMapKey(EnumStepInstallazione.VERIFICA_SPAZIO_HD))
                    SetImageToPBox(PcBStep7, GetMapKey(EnumStepInstallazione.VERIFICA_VELOCITA_CPU))
                    SetImageToPBox(PcBStep8, esitoStep)
                    ' The data-folder hint appears only when a KO arrives and
                    ' INIZIO_INSTALLAZIONE_SQL_SERVER already has an entry in EsitiStep. A KO at
                    ' INSTALLA_PACCHETTI_AGGIUNTIVI before that entry exists shows nothing. And
                    ' evaluates both sides, so ContainsKey runs even on OK.
                    If esitoStep = EnumEsitoOperazione.KO And GlobalSingleton.Instance.EsitiStep.ContainsKey(EnumStepInstallazione.INIZIO_INSTALLAZIONE_SQL_SERVER) Then
                        messaggio.AppendLine("Attenzione!")
                        messaggio.AppendLine("Verificare se sono presenti files nella cartella {Program Files}\Microsoft SQL Server\MSSQL10_50.GB_MSSQL_EXPRESS\MSSQL\DATA")
                        messaggio.AppendLine("in caso positivo eliminarli ed eseguire nuovamente il setup.")
                        MessageBox.Show(Me, messaggio.ToString, "GalmeTor - SQL Setup", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                Case EnumStepInstallazione.SET_DEFAULT_LANGUAGE_SA
                    SetImageToPBox(PcBStep2, GetMapKey(EnumStepInstallazione.DOWNLOAD_FILES))
                    SetImageToPBox(PcBStep3, GetMapKey(EnumStepInstallazione.VERIFICA_PRESENZA_NET_FRAMEWORK))
                    SetImageToPBox(PcBStep4, GetMapKey(EnumStepInstallazione.VERIFICA_SOFTWARE_INSTALLATO))
                    SetImageToPBox(PcBStep5, GetMapKey(EnumStepInstallazione.VERIFICA_RAM_INSTALLATA))
                    SetImageToPBox(PcBStep6, GetMapKey(EnumStepInstallazione.VERIFICA_SPAZIO_HD))
                    SetImageToPBox(PcBStep7, GetMapKey(EnumStepInstallazione.VERIFICA_VELOCITA_CPU))
                    SetImageToPBox(PcBStep8, GetMapKey(EnumStepInstallazione.INIZIO_INSTALLAZIONE_SQL_SERVER))
                    SetImageToPBox(PcBStep9, esitoStep)
                ' Icons change here only on OK; a KO at these steps leaves every box as it was.
                Case EnumStepInstallazione.SET_REGOLA_FIREWALL, EnumStepInstallazione.SETUP_COMPLETATO
                    If esitoStep = EnumEsitoOperazione.OK Then
                        SetImageToPBox(PcBStep2, GetMapKey(EnumStepInstallazione.DOWNLOAD_FILES))
                        SetImageToPBox(PcBStep3, GetMapKey(EnumStepInstallazione.VERIFICA_PRESENZA_NET_FRAMEWORK))
                        SetImageToPBox(PcBStep4, GetMapKey(EnumStepInstallazione.VERIFICA_SOFTWARE_INSTALLATO))
                        SetImageToPBox(PcBStep5, GetMapKey(EnumStepInstallazione.VERIFICA_RAM_INSTALLATA))
                        SetImageToPBox(PcBStep6, GetMapKey(EnumStepInstallazione.VERIFICA_SPAZIO_HD))
                        SetImageToPBox(PcBStep7, GetMapKey(EnumStepInstallazione.VERIFICA_VELOCITA_CPU))
                        SetImageToPBox(PcBStep8, GetMapKey(EnumStepInstallazione.INIZIO_INSTALLAZIONE_SQL_SERVER))
                        SetImageToPBox(PcBStep9, GetMapKey(EnumStepInstallazione.SET_DEFAULT_LANGUAGE_SA))
                        SetImageToPBox(PcBStep10, esitoStep)
                    End If
                ' Box 10 and box 11 both take the current outcome.
                Case EnumStepInstallazione.AVVIO_INSTALLAZIONE_GB
                    SetImageToPBox(PcBStep2, GetMapKey(EnumStepInstallazione.DOWNLOAD_FILES))
                    SetImageToPBox(PcBStep3, GetMapKey(EnumStepInstallazione.VERIFICA_PRESENZA_NET_FRAMEWORK))
                    SetImageToPBox(PcBStep4, GetMapKey(EnumStepInstallazione.VERIFICA_SOFTWARE_INSTALLATO))
                    SetImageToPBox(PcBStep5, GetMapKey(EnumStepInstallazione.VERIFICA_RAM_INSTALLATA))
                    SetImageToPBox(PcBStep6, GetMapKey(EnumStepInstallazione.VERIFICA_SPAZIO_HD))
                    SetImageToPBox(PcBStep7, GetMapKey(EnumStepInstallazione.VERIFICA_VELOCITA_CPU))
                    SetImageToPBox(PcBStep8, GetMapKey(EnumStepInstallazione.INIZIO_INSTALLAZIONE_SQL_SERVER))
                    SetImageToPBox(PcBStep9, GetMapKey(EnumStepInstallazione.SET_DEFAULT_LANGUAGE_SA))
                    SetImageToPBox(PcBStep10, esitoStep)
                    SetImageToPBox(PcBStep11, esitoStep)

            End Select
            PaintForm()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Maps an outcome to its resource image. A Nothing box is ignored, and any value other than
    ''' OK, KO or WARING leaves the existing image in place.
    ''' </summary>
    Private Sub SetImageToPBox(ByVal _pb As System.Windows.Forms.PictureBox, ByVal _esito As EnumEsitoOperazione)
        Try
            If Not IsNothing(_pb) Then
                If _esito = EnumEsitoOperazione.OK Then
                    _pb.Image = My.Resources.Ok
                End If
                If _esito = EnumEsitoOperazione.KO Then
                    _pb.Image = My.Resources.Critical
                End If
                If _esito = EnumEsitoOperazione.WARING Then
                    _pb.Image = My.Resources.Attenzione
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Draws captions, bold fonts and the overall progress bar for StepInstallazione. It reads only
    ''' global state, so it can run before any outcome exists, as frmSqlSetup_Load does. Most
    ''' control changes go through Me.Invoke, which runs them on the form's thread.
    ''' </summary>
    Private Sub PaintForm()
        Try
            LogService.INSTANCE.Info(GetCurrentMethod() + " --> INIZIO")

            lblPath.Text = String.Format("Path={0}", GlobalSingleton.Instance.PathDownloads)
            ' Step 11, the GB install, is shown only when GB is not already present.
            If GlobalSingleton.Instance.IsGBPresente = False Then

                Me.Invoke(Sub()
                              lblStep11.Visible = True
                              PcBStep11.Visible = True
                          End Sub)

            Else
                Me.Invoke(Sub()
                              lblStep11.Visible = False
                              PcBStep11.Visible = False
                          End Sub)
            End If

            Select Case GlobalSingleton.Instance.StepInstallazione
                Case EnumStepInstallazione.TIPO_INSTALLAZIONE
                    Me.Invoke(Sub()
                                  lblTitolo.Text = lblStep1.Text
                                  lblDescrizioneStep.Text = My.Settings.TIPO_INSTALLAZIONE
                                  ' A new bold font is created on lblStep1 and shared with each
                                  ' later label, so every step up to the current one appears bold.
                                  ' The cases differ only in how many labels they include and
                                  ' which settings text they show.
                                  lblStep1.Font = New System.Drawing.Font(G_FONT, G_FONT_SIZE, System.Drawing.FontStyle.Bold)
                              End Sub)

                Case EnumStepInstallazione.DOWNLOAD_FILES
                    ' From the download step on, the installation-type choice is hidden and the
                    ' overall bar appears.
                    GRBTipoInstallazione.Visible = False
                    PBAvanzamento.Visible = True
                    Me.Invoke(Sub()
                                  lblTitolo.Text = lblStep2.Text
                                  lblDescrizioneStep.Text = My.Settings.DOWNLOAD_FILES
                                  lblStep1.Font = New System.Drawing.Font(G_FONT, G_FONT_SIZE, System.Drawing.FontStyle.Bold)
                                  lblStep2.Font = lblStep1.Font
                              End Sub)

                Case EnumStepInstallazione.VERIFICA_PRESENZA_NET_FRAMEWORK
                    Me.Invoke(Sub()
                                  lblTitolo.Text = lblStep3.Text
                                  lblDescrizioneStep.Text = My.Settings.VERIFICHE
                                  lblStep1.Font = New System.Drawing.Font(G_FONT, G_FONT_SIZE, System.Drawing.FontStyle.Bold)
                                  lblStep2.Font = lblStep1.Font
                                  lblStep3.Font = lblStep1.Font
                              End Sub)

                Case EnumStepInstallazione.VERIFICA_SOFTWARE_INSTALLATO
                    Me.Invoke(Sub()
                                  lblTitolo.Text = lblStep4.Text
                                  lblDescrizioneStep.Text = My.Settings.VERIFICHE
                                  lblStep1.Font = New System.Drawing.Font(G_FONT, G_FONT_SIZE, System.Drawing.FontStyle.Bold)
                                  lblStep2.Font = lblStep1.Font
                                  lblStep3.Font = lblStep1.Font
                                  lblStep4.Font = lblStep1.Font
                              End Sub)

                Case EnumStepInstallazione.VERIFICA_RAM_INSTALLATA
                    Me.Invoke(Sub()
                                  lblTitolo.Text = lblStep5.Text
                                  lblDescrizioneStep.Text = My.Settings.VERIFICHE
                                  lblStep1.Font = New System.Drawing.Font(G_FONT, G_FONT_SIZE, System.Drawing.FontStyle.Bold)
                                  lblStep2.Font = lblStep1.Font
                                  lblStep3.Font = lblStep1.Font
                                  lblStep4.Font = lblStep1.Font
                                  lblStep5.Font = lblStep1.Font
                              End Sub)

                Case EnumStepInstallazione.VERIFICA_SPAZIO_HD
                    Me.Invoke(Sub()
                                  lblTitolo.Text = lblStep6.Text
                                  lblDescrizioneStep.Text = My.Settings.VERIFICHE
                                  lblStep1.Font = New System.Drawing.Font(G_FONT, G_FONT_SIZE, System.Drawing.FontStyle.Bold)
                                  lblStep2.Font = lblStep1.Font
                                  lblStep3.Font = lblStep1.Font
                                  lblStep4.Font = lblStep1.Font
                                  lblStep5.Font = lblStep1.Font
                                  lblStep6.Font = lblStep1.Font
                              End Sub)

                Case EnumStepInstallazione.VERIFICA_VELOCITA_CPU
                    Me.Invoke(Sub()
                                  lblTitolo.Text = lblStep7.Text
                                  lblDescrizioneStep.Text = My.Settings.VERIFICHE
                                  lblStep1.Font = New System.Drawing.Font(G_FONT, G_FONT_SIZE, System.Drawing.FontStyle.Bold)
                                  lblStep2.Font = lblStep1.Font
                                  lblStep3.Font = lblStep1.Font
                                  lblStep4.Font = lblStep1.Font
                                  lblStep5.Font = lblStep1.Font
                                  lblStep6.Font = lblStep1.Font
                                  lblStep7.Font = lblStep1.Font
                              End Sub)

                Case EnumStepInstallazione.INSTALLA_PACCHETTI_AGGIUNTIVI, EnumStepInstallazione.INIZIO_INSTALLAZIONE_SQL_SERVER
                    Me.Invoke(Sub()
                                  lblTitolo.Text = lblStep8.Text
                                  lblDescrizioneStep.Text = My.Settings.INIZIO_INSTALLAZIONE_SQL_SERVER
                                  lblStep1.Font = New System.Drawing.Font(G_FONT, G_FONT_SIZE, System.Drawing.FontStyle.Bold)
                                  lblStep2.Font = lblStep1.Font
                                  lblStep3.Font = lblStep1.Font
                                  lblStep4.Font = lblStep1.Font
                                  lblStep5.Font = lblStep1.Font
                                  lblStep6.Font = lblStep1.Font
                                  lblStep7.Font = lblStep1.Font
                                  lblStep8.Font = lblStep1.Font
                              End Sub)


                ' This case bolds labels 1 through 10, one more than its own step.
                Case EnumStepInstallazione.SET_DEFAULT_LANGUAGE_SA
                    Me.Invoke(Sub()
                                  lblTitolo.Text = lblStep9.Text
                                  lblDescrizioneStep.Text = My.Settings.SET_DEFAULT_LANGUAGE_SA
                                  lblStep1.Font = New System.Drawing.Font(G_FONT, G_FONT_SIZE, System.Drawing.FontStyle.Bold)
                                  lblStep2.Font = lblStep1.Font
                                  lblStep3.Font = lblStep1.Font
                                  lblStep4.Font = lblStep1.Font
                                  lblStep5.Font = lblStep1.Font
                                  lblStep6.Font = lblStep1.Font
                                  lblStep7.Font = lblStep1.Font
                                  lblStep8.Font = lblStep1.Font
                                  lblStep9.Font = lblStep1.Font
                                  lblStep10.Font = lblStep1.Font
                              End Sub)

                Case EnumStepInstallazione.SET_REGOLA_FIREWALL, EnumStepInstallazione.SETUP_COMPLETATO
                    Me.Invoke(Sub()
                                  lblTitolo.Text = lblStep10.Text
                                  lblDescrizioneStep.Text = My.Settings.SET_REGOLA_FIREWALL
                                  lblStep1.Font = New System.Drawing.Font(G_FONT, G_FONT_SIZE, System.Drawing.FontStyle.Bold)
                                  lblStep2.Font = lblStep1.Font
                                  lblStep3.Font = lblStep1.Font
                                  lblStep4.Font = lblStep1.Font
                                  lblStep5.Font = lblStep1.Font
                                  lblStep6.Font = lblStep1.Font
                                  lblStep7.Font = lblStep1.Font
                                  lblStep8.Font = lblStep1.Font
                                  lblStep9.Font = lblStep1.Font
                                  lblStep10.Font = lblStep1.Font
                              End Sub)

                Case EnumStepInstallazione.AVVIO_INSTALLAZIONE_GB
                    Me.Invoke(Sub()
                                  lblTitolo.Text = lblStep11.Text
                                  lblDescrizioneStep.Text = My.Settings.AVVIO_INSTALLAZIONE_GB
                                  lblStep1.Font = New System.Drawing.Font(G_FONT, G_FONT_SIZE, System.Drawing.FontStyle.Bold)
                                  lblStep2.Font = lblStep1.Font
                                  lblStep3.Font = lblStep1.Font
                                  lblStep4.Font = lblStep1.Font
                                  lblStep5.Font = lblStep1.Font
                                  lblStep6.Font = lblStep1.Font
                                  lblStep7.Font = lblStep1.Font
                                  lblStep8.Font = lblStep1.Font
                                  lblStep9.Font = lblStep1.Font
                                  lblStep10.Font = lblStep1.Font
                                  lblStep11.Font = lblStep1.Font

                              End Sub)
            End Select


            ' The bar advances by its Step for each unit of the current step's enum value, capped
            ' at Maximum. With Step 10 and Maximum 100, a value of 4 gives 40, while a value of 12
            ' would give 120, so Maximum is used instead. This relies on the numeric order of
            ' EnumStepInstallazione.
            If PBAvanzamento.Step * GlobalSingleton.Instance.StepInstallazione > PBAvanzamento.Maximum Then
                Me.Invoke(Sub()
                              PBAvanzamento.Value = PBAvanzamento.Maximum
                          End Sub)
            Else
                Me.Invoke(Sub()
                              PBAvanzamento.Value = PBAvanzamento.Step * GlobalSingleton.Instance.StepInstallazione
                          End Sub)
            End If
            LogService.INSTANCE.Info(GetCurrentMethod() + " --> EXIT")

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Starts or resumes the install. If SqlInstall.log exists, it only asks G_doInstall to pick up
    ''' that log and returns. Otherwise it clears earlier outcomes and the stored password, reads
    ''' the SSMS choice and downloads all files. It then records the download outcome and, only on
    ''' OK, runs G_doInstall.InstallWorker.
    ''' </summary>
    Private Sub btnOk_Click(sender As Object, e As System.EventArgs) Handles btnOk.Click
        'inizio installazione
        Try
            LogService.INSTANCE.Info(GetCurrentMethod() + " --> INIZIO")
            If My.Computer.FileSystem.FileExists(GlobalSingleton.Instance.PathDownloads + "SqlInstall.log") Then
                G_doInstall.LogSetupAggiornato()
                Exit Sub
            End If

            ' Cleared first so the icons painted later reflect only this run, and the
            ' DOWNLOAD_FILES entry added below starts from an empty set.
            GlobalSingleton.Instance.EsitiStep.Clear()
            GlobalSingleton.Instance.PasswordUtente = ""
            UpdateShow()
            UpdateInfo("Avvio installazione.")
            ' Defaults to no SSMS and switches only when the radio button is checked;
            ' DownloadFiles reads this flag to decide whether to fetch the SSMS files.
            GlobalSingleton.Instance.InstallaSSMS = False
            If rbWithSSMS.Checked = True Then
                GlobalSingleton.Instance.InstallaSSMS = True
            End If


            ' The step must be DOWNLOAD_FILES before PaintForm runs, so the type choice is hidden
            ' and the bar shown.
            GlobalSingleton.Instance.StepInstallazione = EnumStepInstallazione.DOWNLOAD_FILES  'La prima volta che viene lanciato il GB setup significa che l'utente ha CONFERMATO l'installazione dall'apposito messaggio sul GB
            PaintForm()
            ' Start, re-run and log buttons stay disabled for the rest of this run; SetupTerminato
            ' re-enables log and re-run after a KO.
            btnOk.Enabled = False
            btnReRun.Enabled = False
            btnVisLog.Enabled = False

            Dim evento As New GbEventArgs
            evento.DatiEventArgs.Reset(EnumStepInstallazione.DOWNLOAD_FILES)
            ' Both branches record the outcome in EsitiStep before notifying, since later repaints
            ' read earlier steps from there.
            If DownloadFiles() = EnumEsitoOperazione.OK Then
                GlobalSingleton.Instance.EsitiStep.Add(EnumStepInstallazione.DOWNLOAD_FILES, EnumEsitoOperazione.OK)
                evento.DatiEventArgs.EsitoStep = EnumEsitoOperazione.OK
                SplashFormUpdate(evento)
                AggiornaProgressSetup(evento)
            Else
                'al termine metto a KO lo step se ko torno su download
                GlobalSingleton.Instance.EsitiStep.Add(EnumStepInstallazione.DOWNLOAD_FILES, EnumEsitoOperazione.KO)
                evento.DatiEventArgs.EsitoStep = EnumEsitoOperazione.KO
                SplashFormUpdate(evento)
                AggiornaProgressSetup(evento)
                MessageBox.Show(Me, "Attenzione!" + vbCrLf + "Non tutti i files sono stati scaricati correttamente, chiudere ed eseguire di nuovo il setup.", lblStep2.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            ' A failed download stops the flow here: no install is started, and the user has been
            ' told to close and run the setup again.
            If evento.DatiEventArgs.EsitoStep = EnumEsitoOperazione.OK Then
                _response = G_doInstall.InstallWorker()

            End If

            ' Hides the splash label and bar once InstallWorker returns or the download has
            ' failed.
            LblStep.Visible = False
            PBSplash.Visible = False
            LogService.INSTANCE.Info(GetCurrentMethod() + " --> EXIT")

        Catch ex As Exception
            LogService.INSTANCE.Errore(GetCurrentMethod() + " --> ERRORE " + ex.Message + " " + ex.StackTrace)
        End Try

    End Sub

    Public Sub DownloadFile(ByVal urlAddress As String, ByVal location As String)

        Using webClient = New WebClient()

            AddHandler webClient.DownloadFileCompleted, AddressOf Completed
            AddHandler webClient.DownloadProgressChanged, AddressOf ProgressChanged

            Dim uri As New Uri(If(urlAddress.StartsWith("http://", StringComparison.OrdinalIgnoreCase), urlAddress, "http://" + urlAddress))
            sw.Start()

            Try
                ' Only errors raised while starting the download are caught here and shown;
                ' failures during the transfer reach Completed through e.Error.
                webClient.DownloadFileAsync(uri, location)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Stores the byte counts on the entry for the current file, when it is tracked, and forwards
    ''' the percentage to the splash bar.
    ''' </summary>
    Private Sub ProgressChanged(ByVal sender As Object, ByVal e As DownloadProgressChangedEventArgs)


        If GlobalSingleton.Instance.FilesToDownloads.ContainsKey(G_NomeFileInDownloading) Then
            GlobalSingleton.Instance.FilesToDownloads.Item(G_NomeFileInDownloading).TotalBytesToReceive = e.TotalBytesToReceive
            GlobalSingleton.Instance.FilesToDownloads.Item(G_NomeFileInDownloading).BytesReceived = e.BytesReceived
        End If

        UpdateProgress(e.ProgressPercentage)
    End Sub

    ''' <summary>
    ''' Marks the current download as finished, which releases the wait loop in DownloadFiles. It
    ''' flags the file's entry as interrupted when the transfer was cancelled or failed, and clears
    ''' the flag on success so a retried file can pass the final check.
    ''' </summary>
    Private Sub Completed(ByVal sender As Object, ByVal e As AsyncCompletedEventArgs)
        sw.Reset()

        G_DownloadsCompleted = True
        LogService.INSTANCE.Debug(GetCurrentMethod() + " --> G_DownloadsCompleted:" + CStr(G_DownloadsCompleted))
        If e.Cancelled = True Or Not (IsNothing(e.Error)) Then
            If GlobalSingleton.Instance.FilesToDownloads.ContainsKey(G_NomeFileInDownloading) Then
                GlobalSingleton.Instance.FilesToDownloads.Item(G_NomeFileInDownloading).DownloadInterrotto = True
            End If
            LogService.INSTANCE.Debug(GetCurrentMethod() + " --> Download interrotto.")
        Else
            If GlobalSingleton.Instance.FilesToDownloads.ContainsKey(G_NomeFileInDownloading) Then
                GlobalSingleton.Instance.FilesToDownloads.Item(G_NomeFileInDownloading).DownloadInterrotto = False
            End If
            LogService.INSTANCE.Debug(GetCurrentMethod() + " --> Download completato")
        End If

    End Sub

    ''' <summary>
    ''' Builds the list of files this machine needs and downloads each one not already on disk. It
    ''' retries once every tracked file flagged as interrupted or not correct, then returns KO if
    ''' any tracked file is still flagged, deleting those files. Files found on disk are skipped and
    ''' never added to FilesToDownloads, so the retry and the final check do not cover them.
    ''' </summary>
    Private Function DownloadFiles() As EnumEsitoOperazione
        Dim filesToDowload As List(Of String) = New Generic.List(Of String)
        Dim cont As Integer = 0
        Dim esito As EnumEsitoOperazione
        Dim nomeFileInDownload As String = ""
        Dim pathToSave As String = ""
        Dim numFiles As Int16 = 0
        Dim evento As New GbEventArgs
        Try

            ' The GB archives are added only when GB is missing and are always the first three
            ' entries, which the cont <= 3 test below relies on.
            If GlobalSingleton.Instance.IsGBPresente = False Then
                filesToDowload.Add("GB.exe.zip")
                numFiles = numFiles + 1
                filesToDowload.Add("app.zip")
                numFiles = numFiles + 1
                filesToDowload.Add("lib.zip")
                numFiles = numFiles + 1

            End If
            filesToDowload.Add("DatabaseBrowserPortable.paf.exe")
            numFiles = numFiles + 1
            filesToDowload.Add("InstallazioneSQLServer2008/SQLEXPR_x86_ENU.exe")
            numFiles = numFiles + 1
            If GlobalSingleton.Instance.InstallaSSMS = True Then
                filesToDowload.Add("InstallazioneSQLServer2008/SQLManagementStudio_x86_ENU.exe")
                numFiles = numFiles + 1
                filesToDowload.Add("InstallazioneSQLServer2008/InstallazioneSSMS.bat")
                numFiles = numFiles + 1
            End If

            ' The Access engine and the native client package are added only when the registry
            ' checks report them missing; the native client's x64 or x86 package follows the OS
            ' bitness.
            If Ace12SuRegistro() = False Then
                'estraggo package redistributable framework
                filesToDowload.Add("AccessDatabaseEngine.exe")
                numFiles = numFiles + 1
            End If

            If SqlncliSuRegistro() = False Then
                If Environment.Is64BitOperatingSystem = True Then
                    filesToDowload.Add("sqlncli_x64.msi")
                Else
                    filesToDowload.Add("sqlncli_x86.msi")
                End If
                numFiles = numFiles + 1
            End If
            ' The marker file under c:\Gb\Servizio decides whether the backward-compatibility
            ' package is needed.
            If My.Computer.FileSystem.FileExists("c:\Gb\Servizio\SQLServer2005_BC_Installed.gb") = False Then
                If Environment.Is64BitOperatingSystem = True Then
                    filesToDowload.Add("SQLServer2005_BC_x64.msi")
                Else
                    filesToDowload.Add("SQLServer2005_BC_x86.msi")
                End If
                numFiles = numFiles + 1

            End If

            LogService.INSTANCE.Debug(GetCurrentMethod() + " --> INIZIO")

            ' The folder must exist before the fixed-path packages below are saved into it.
            If My.Computer.FileSystem.DirectoryExists("c:\Gb\Servizio\") = False Then
                CreaStrutturaDirectory("c:\Gb\Servizio\")
            End If
            LogService.INSTANCE.Debug(GetCurrentMethod() + " --> N. File downloads:" + CStr(filesToDowload.Count))
            'for each files
            For Each nomeFileToDownload In filesToDowload
                Try


                    ' cont counts every list entry, downloaded or skipped, so it matches the list
                    ' position used by the cont <= 3 test and the "(n/total)" text.
                    cont = cont + 1
                    ' Entries with a folder prefix drop it for the local name. Mid from position
                    ' 28 skips the 27 characters of "InstallazioneSQLServer2008/", so
                    ' "InstallazioneSQLServer2008/SQLEXPR_x86_ENU.exe" is saved as
                    ' "SQLEXPR_x86_ENU.exe".
                    If nomeFileToDownload.Contains("/") = True Then
                        nomeFileInDownload = Mid(nomeFileToDownload, 28)
                    Else
                        nomeFileInDownload = nomeFileToDownload
                    End If

                    ' Cleared before each download so a True left by the previous file cannot end
                    ' the wait loop at once.
                    G_DownloadsCompleted = False
                    evento.DatiEventArgs.Reset(EnumStepInstallazione.DOWNLOAD_FILES)
                    evento.DatiEventArgs.UpdateInfo = String.Format("Download file {0} in corso. ({1}/{2})", nomeFileInDownload, cont, numFiles)
                    SplashFormUpdate(evento)
                    ' Three packages go to fixed names under C:\Gb\Servizio, and both bitness
                    ' variants of a package share one name. Everything else goes to PathDownloads
                    ' under its local name. The existence check below uses this path, so a file
                    ' already there counts as downloaded.
                    If (nomeFileToDownload.ToUpper.Contains("ACCESSDATABASEENGINE.EXE")) Then
                        pathToSave = "C:\Gb\Servizio\AccessDatabaseEngine.exe"
                    ElseIf nomeFileToDownload.ToUpper.Contains("SQLNCLI_X") Then
                        pathToSave = "C:\Gb\Servizio\sqlncli.msi"
                    ElseIf nomeFileToDownload.ToUpper.Contains("SQLSERVER2005_BC_X") Then
                        pathToSave = "C:\Gb\Servizio\SQLServer2005_BC.msi"
                    Else
                        pathToSave = GlobalSingleton.Instance.PathDownloads + nomeFileInDownload 'Path dove salvare i files
                    End If

                    If My.Computer.FileSystem.FileExists(pathToSave) = False Then
                        'File non presente su disco metto in download

                        GlobalSingleton.Instance.FilesToDownloads.Add(nomeFileToDownload, New FileInfoProperties(pathToSave))
                        ' Set before DownloadFile so the callbacks update this file's entry. Any
                        ' exception in this iteration, including one from the Add above, is logged
                        ' and the loop moves to the next file.
                        G_NomeFileInDownloading = nomeFileToDownload

                        ' With GB missing, positions 1 to 3 are the GB archives and come from the
                        ' server's setup folder; every other file comes from its Servizio folder.
                        ' The URL is stored on the entry for the retry pass.
                        If GlobalSingleton.Instance.IsGBPresente = False And cont <= 3 Then
                            DownloadFile(String.Format("http://{0}{1}", "www.setup-server.example/setup/", nomeFileToDownload), pathToSave)
                            GlobalSingleton.Instance.FilesToDownloads.Item(nomeFileToDownload).UrlFile = String.Format("http://{0}{1}", "www.setup-server.example/setup/", nomeFileToDownload)
                        Else
                            DownloadFile(String.Format("http://{0}{1}", "www.setup-server.example/Servizio/", nomeFileToDownload), pathToSave)
                            GlobalSingleton.Instance.FilesToDownloads.Item(nomeFileToDownload).UrlFile = String.Format("http://{0}{1}", "www.setup-server.example/Servizio/", nomeFileToDownload)
                        End If


                        ' Pumps messages on the form's thread; the loop ends only when Completed
                        ' sets the flag.
                        Do
                            Application.DoEvents()
                        Loop Until G_DownloadsCompleted = True
                    Else
                        LogService.INSTANCE.Debug(GetCurrentMethod() + " --> File '" + pathToSave + "' già scaricato ")
                    End If

                Catch ex As Exception
                    LogService.INSTANCE.Debug(GetCurrentMethod() + " --> ERRORE durante download file '" + nomeFileInDownload + "' -> " + ex.Message + " " + ex.StackTrace)
                End Try
            Next nomeFileToDownload
            ' The retry text takes its total from NumFilesToReDownloads, while cont still holds
            ' the first pass's final count.
            numFiles = CShort(GlobalSingleton.Instance.NumFilesToReDownloads)
            For Each kvp In GlobalSingleton.Instance.FilesToDownloads
                ' Each flagged file is deleted first so the second attempt starts without the
                ' partial file. It is then fetched again from the URL stored in the first pass,
                ' and a success makes Completed clear DownloadInterrotto.
                If kvp.Value.DownloadInterrotto = True Or kvp.Value.FileNonCorretto = True Then
                    Try
                        LogService.INSTANCE.Debug(GetCurrentMethod() + " --> ERRORE file '" + kvp.Value.PathToSave + "' non completamente scaricato.Il file è stato eliminato ")
                        If My.Computer.FileSystem.FileExists(kvp.Value.PathToSave) = True Then
                            My.Computer.FileSystem.DeleteFile(kvp.Value.PathToSave)
                        End If
                        G_DownloadsCompleted = False
                        evento.DatiEventArgs.Reset(EnumStepInstallazione.DOWNLOAD_FILES)
                        evento.DatiEventArgs.UpdateInfo = String.Format("Download seconda volta del file {0} in corso. ({1}/{2})", kvp.Key.ToString, cont, numFiles)
                        SplashFormUpdate(evento)
                        G_NomeFileInDownloading = kvp.Key.ToString
                        DownloadFile(kvp.Value.UrlFile, kvp.Value.PathToSave)

                        Do
                            Application.DoEvents()
                        Loop Until G_DownloadsCompleted = True
                    Catch ex As Exception
                        LogService.INSTANCE.Debug(GetCurrentMethod() + " --> ERRORE durante secondo download file '" + kvp.Key.ToString + "' -> " + ex.Message + " " + ex.StackTrace)
                    End Try

                End If
            Next

            'Controllo se i files sono stati scaricati correttamente
            esito = EnumEsitoOperazione.OK
            ' Final check: any entry still flagged makes the whole step KO, and its file is
            ' deleted so the next run finds it missing and downloads it again.
            For Each kvp In GlobalSingleton.Instance.FilesToDownloads
                If kvp.Value.DownloadInterrotto = True Or kvp.Value.FileNonCorretto = True Then
                    esito = EnumEsitoOperazione.KO
                    LogService.INSTANCE.Debug(GetCurrentMethod() + " --> ERRORE file '" + kvp.Value.PathToSave + "' non completamente scaricato.Il file è stato eliminato ")
                    If My.Computer.FileSystem.FileExists(kvp.Value.PathToSave) = True Then
                        My.Computer.FileSystem.DeleteFile(kvp.Value.PathToSave)
                    End If
                End If
            Next
            LogService.INSTANCE.Debug(GetCurrentMethod() + " --> EXIT")

            Return esito

        Catch ex As Exception
            ' Any exception outside the per-file handlers yields KO.
            LogService.INSTANCE.Debug(GetCurrentMethod() + " --> ERRORE " + ex.Message + " " + ex.StackTrace)
            Return EnumEsitoOperazione.KO
        End Try
    End Function
    ''' <summary>
    ''' Opens the log viewer modally; SetupTerminato enables this button after a KO.
    ''' </summary>
    Private Sub btnVisLog_Click(sender As Object, e As EventArgs) Handles btnVisLog.Click
        Try
            LogService.INSTANCE.Info(GetCurrentMethod() + " --> INIZIO")

            frmViewLog.ShowDialog()
            LogService.INSTANCE.Info(GetCurrentMethod() + " --> EXIT")
        Catch ex As Exception
            LogService.INSTANCE.Errore(GetCurrentMethod() + " --> ERRORE " + ex.Message + " " + ex.StackTrace)
        End Try
    End Sub


    ''' <summary>
    ''' Re-runs after a failed SQL step. If GetPathExeSql points to an existing file, SQL Server
    ''' counts as installed and G_doInstall continues from its log. Otherwise both setup logs are
    ''' deleted and btnOk_Click starts a fresh install.
    ''' </summary>
    Private Sub btnReRun_Click(sender As Object, e As EventArgs) Handles btnReRun.Click
        'verifico se sql server installato altrimenti rieseguo setup
        Dim pathExe As String = ""
        Try
            LogService.INSTANCE.Info(GetCurrentMethod() + " --> INIZIO")

            pathExe = GetPathExeSql()
            LogService.INSTANCE.Info(GetCurrentMethod() + " --> Path exe sql:" + pathExe)

            If Len(pathExe) > 0 And My.Computer.FileSystem.FileExists(pathExe) = True Then
                LogService.INSTANCE.Info(GetCurrentMethod() + " --> EXE SQL TROVATO")
                G_doInstall.LogSetupAggiornato(True)
            Else
                'SqlServer non installato
                LogService.INSTANCE.Info(GetCurrentMethod() + " --> EXE SQL non trovato cancello il file SqlInstall.log ")
                ' SqlInstall.log must be gone before btnOk_Click runs; otherwise it would take its
                ' resume branch and return without downloading anything.
                If My.Computer.FileSystem.FileExists(GlobalSingleton.Instance.PathDownloads + "SqlInstall.log") Then
                    My.Computer.FileSystem.DeleteFile(GlobalSingleton.Instance.PathDownloads + "SqlInstall.log")
                End If
                If My.Computer.FileSystem.FileExists(GlobalSingleton.Instance.PathDownloads + "SSMSInstall.log") Then
                    My.Computer.FileSystem.DeleteFile(GlobalSingleton.Instance.PathDownloads + "SSMSInstall.log")
                End If
                btnOk_Click(sender, e)
            End If
            LogService.INSTANCE.Info(GetCurrentMethod() + " --> EXIT")
        Catch ex As Exception
            LogService.INSTANCE.Errore(GetCurrentMethod() + " --> ERRORE " + ex.Message + " " + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the splash status text; failures are ignored.
    ''' </summary>
    Public Sub UpdateInfo(ByVal strMsg As String)
        Try
            LblStep.Text = strMsg
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Hides and clears the splash label and bar when a setup phase ends; exceptions are ignored.
    ''' </summary>
    Public Sub UpdateClose()
        Try
            LblStep.Visible = False
            LblStep.Text = String.Empty
            PBSplash.Visible = False
            PBSplash.Step = 0
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Shows the splash label and bar at the start of btnOk_Click; exceptions are ignored.
    ''' </summary>
    Public Sub UpdateShow()
        Try
            LblStep.Visible = True
            PBSplash.Visible = True
            PBSplash.Step = 0
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' A percentage of 0 switches the splash bar to marquee. Any other value switches it to blocks
    ''' with G_MAX_PROGRESS_BAR as maximum and is capped there, so with a maximum of 100 a value of
    ''' 130 shows as full.
    ''' </summary>
    Public Sub UpdateProgress(ByVal progress As Integer)

        Try
            If progress = 0 Then
                Me.PBSplash.Style = ProgressBarStyle.Marquee
            Else
                Me.PBSplash.Style = ProgressBarStyle.Blocks
                Me.PBSplash.Maximum = G_MAX_PROGRESS_BAR
                If (progress > G_MAX_PROGRESS_BAR) Then
                    progress = G_MAX_PROGRESS_BAR
                End If
                Me.PBSplash.Value = progress

            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

End Class
End Namespace
