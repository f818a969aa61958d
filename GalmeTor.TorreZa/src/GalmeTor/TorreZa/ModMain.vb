Imports NetFwTypeLib
Imports Microsoft.Win32
Imports System.ServiceProcess
Imports System.IO

Namespace GalmeTor.TorreZa
Module ModMain

    Public G_doInstall As New DoInstall()

    ''' <summary>
    ''' Il metodo crea il percorso della cartella passata come parametro
    ''' (Indipendentemente dal fatto che questa esista o meno)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CreaStrutturaDirectory(ByVal FolderName As String)
        Dim NomeFolder As String = ""

        'verifica che se ha passato la barra di root............
        On Error Resume Next
        ' On Error Resume Next makes every failing statement below be skipped, including MkDir on
        ' a folder that already exists. Removing the trailing backslash keeps Split from adding an
        ' empty last part.
        If Right(FolderName, 1) = "\" Then
            FolderName = Left(FolderName, Len(FolderName) - 1)
        End If

        If Not (My.Computer.FileSystem.DirectoryExists(FolderName)) Then
            '*****************************************************
            '*Siccome non si deve presupporre che tutti i folder della struttura passata siano presenti, 
            '*devo controllare se il folder esiste prima di creare la struttura attuale
            '*****************************************************

            'carico i vari folder su un array
            Dim ja As Object
            Dim i, j As Int16
            Dim strcartel As String
            ' Example: "C:\A\B" splits into {"C:", "A", "B"}, then MkDir "C:\A" and "C:\A\B".
            ' Existing levels raise errors that are skipped, so the walk goes on to the deeper
            ' ones.
            ja = Split(FolderName, "\")
            For i = 0 To UBound(ja)
                strcartel = ja(0)

                For j = 1 To UBound(ja)
                    NomeFolder = NomeFolder & ("\" + ja(j))
                    MkDir(strcartel & NomeFolder)
                Next j
                ' The outer loop always runs once, because the inner loop already covers every
                ' level.
                Exit For
            Next i
        End If
    End Sub

    Public Function GetPathConBarraFinale(ByRef Path As String) As String
        On Error Resume Next
        Dim strpath As String
        strpath = Trim(Path)
        ' Blank input gives "". "C:\X " gives "C:\X\". Path itself is not changed despite being
        ' ByRef.
        If Len(Trim(Path)) > 0 Then
            'verifica che se ha passato la barra di root............
            If Not (Mid(Trim(Path), Len(Trim(Path)), 1) = "\") Then
                strpath = Trim(Path) + "\"
            End If
        End If
        Return (strpath)
    End Function

    Public Function GetCurrentMethod() As String
        Try
            ' get call stack
            Dim stackTrace As StackTrace = New StackTrace()

            ' get calling method name
            ' Frame 1 is the caller, so the result names the calling method, for example
            ' "ModMain.SSMSInstallato".
            Dim methodBase As System.Reflection.MethodBase = stackTrace.GetFrame(1).GetMethod()
            Dim methodName As String = methodBase.Name
            Dim className As String = methodBase.ReflectedType.Name

            Return String.Format("{0}.{1}", className, methodName)
        Catch ex As Exception
        End Try
        ' Returned only when reading the stack fails.
        Return String.Empty
    End Function

    Public Function SSMSInstallato() As Boolean
        Try
            LogService.INSTANCE.Debug(GetCurrentMethod() + " --> INIZIO")

            ' GetValue gives Nothing for a missing key and "" for a missing value. Len of either
            ' is 0, so both count as not installed.
            If Len(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Microsoft SQL Server\100\Tools\Setup\SQL_SSMS_Adv", "FeatureList", "")) = 0 Then
                'chiave di registro non trovata --> SSMS NON INSTALLATO
                LogService.INSTANCE.Debug(GetCurrentMethod() + " --> SSMS non presente EXIT")
                Return False
            Else
                ' Installed only when FeatureList contains "SQL_SSMS_Adv=3".
                If Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Microsoft SQL Server\100\Tools\Setup\SQL_SSMS_Adv", "FeatureList", "").ToString.Contains("SQL_SSMS_Adv=3") Then
                    LogService.INSTANCE.Debug(GetCurrentMethod() + " --> SSMS già installato EXIT")
                    Return True
                Else
                    LogService.INSTANCE.Debug(GetCurrentMethod() + " --> SSMS non presente EXIT")
                    Return False
                End If
            End If

        Catch ex As Exception
        End Try
        Return False
    End Function


    ' ************************************************************************
    ' Metodo che verifica che il servizio SERVER MANAGEMENT STRUMENTAZIONE WMI 
    ' (winmgmt) sia presente e funzionante.
    ' ************************************************************************

    Public Function ChkPresenzaWMIC() As Boolean
        ' Each check runs only if the previous one passed. An exception returns whatever value has
        ' been reached so far.
        Dim funzionante As Boolean = True
        Try

            LogService.INSTANCE.Debug(GetCurrentMethod() + " --> INIZIO")

            'verifico la presenza della chiave di registro del servizio (winmgmt)
            If Len(Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\winmgmt", "ImagePath", "")) = 0 Then
                funzionante = False
                LogService.INSTANCE.Debug(GetCurrentMethod() + " --> Servizio winmgmt non presente")
            End If

            'verifico se il servizio Server Management Strumentazione WMI (winmgmt) sia presente e in stato RUNNING
            If funzionante Then
                If My.Computer.FileSystem.FileExists(String.Format("{0}\system32\svchost.exe", System.Environment.GetEnvironmentVariable("WINDIR"))) Then
                    funzionante = True
                    'dobbiamo verificare che il servizio Server Management Strumentazione WMI (winmgmt) sia avviato
                Else
                    funzionante = False
                End If
            End If

            'verificare lo stato del servizio Server Management Strumentazione WMI (winmgmt)
            If funzionante Then
                ' Reset to False so that only a running service matching WINMGMT sets it back to
                ' True.
                funzionante = False
                Dim svc As ServiceController
                For Each svc In ServiceController.GetServices
                    ' Matching is a substring test on the upper-cased name. And evaluates both
                    ' sides.
                    If svc.ServiceName.ToUpper.Contains("WINMGMT") And svc.Status = ServiceProcess.ServiceControllerStatus.Running Then
                        funzionante = True
                        Exit For
                    End If
                Next

                If funzionante = False Then
                    LogService.INSTANCE.Debug(GetCurrentMethod() + " --> Servizio winmgmt presente ma non avviato")
                End If

            End If

            LogService.INSTANCE.Debug(GetCurrentMethod() + " --> EXIT")

        Catch ex As Exception
        End Try
        Return funzionante
    End Function

    Public Function IsFileReady(ByVal pathFileName As String) As Boolean
        'If the file can be opened for exclusive access it means that the file
        'is no longer locked by another process.
        Try
            ' FileShare.None fails while another process has the file open. An empty file also
            ' counts as not ready, and a missing file gives False through the Catch.
            Using inputStream As FileStream = File.Open(pathFileName, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                If inputStream.Length > 0 Then
                    Return True
                Else
                    Return False
                End If
            End Using

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function ElaborazioneCompletata(ByVal pathFileName As String) As Boolean
        Dim funzionante As Boolean = True

        Dim dataInzio As Date = Date.Now

        ' Polls with no pause. A missing, locked or empty file keeps it waiting. It returns False
        ' once the minutes part of the elapsed time reaches 5.
        Do While Not (IsFileReady(pathFileName))
            If Date.Now.Subtract(dataInzio).Minutes >= 5 Then
                funzionante = False
                Exit Do
            End If
        Loop

        Return funzionante
    End Function

    Public Function Ace12SuRegistro() As Boolean
        Dim risultato As Boolean = False
        Dim stringa As String = ""

        Try

            ' Reads the default value of the ACE OLEDB 12.0 class key. A missing key returns
            ' Nothing, which IsNullOrEmpty treats as empty.
            If Not (String.IsNullOrEmpty(Registry.GetValue("HKEY_CLASSES_ROOT\Microsoft.ACE.OLEDB.12.0", "", ""))) Then
                stringa = Registry.GetValue("HKEY_CLASSES_ROOT\Microsoft.ACE.OLEDB.12.0", "", "").ToString()
            End If

            If Not (IsNothing(stringa)) And Len(stringa) > 0 Then
                risultato = True
            End If

        Catch ex As Exception
            LogService.INSTANCE.Errore(ex.Message)
            LogService.INSTANCE.Errore(ex.StackTrace)
            Return False
        End Try

        Return risultato
    End Function

    ''' <summary>
    ''' Funzione che verifica la presenza nel registro di GB.SQLversion
    ''' </summary>
    Public Function IsGbSqlVersionPresenteSuRegistro() As Boolean
        Dim risultato As Boolean = False
        Dim stringa As String = ""

        Try
            ' Reads the per-user environment variable GalmeTor.GBSqlVersion. A missing key makes
            ' the call on Nothing throw, which is logged and returns False.
            stringa = Registry.CurrentUser.OpenSubKey("Environment", True).GetValue("GalmeTor.GBSqlVersion", "").ToString

            If Len(stringa) > 0 Then
                risultato = True
            End If

        Catch ex As Exception
            LogService.INSTANCE.Errore(ex.Message)
            LogService.INSTANCE.Errore(ex.StackTrace)
            Return False
        End Try

        Return risultato
    End Function

    ''' <summary>
    ''' Funzione che legge dal registro il valore del path di installazione di GB
    ''' </summary>
    ''' <returns></returns>
    Public Function GetPathInstallazioneGBFromRegistry() As String
        Dim risultato As String = ""

        Try
            ' Opened for reading only. A missing key throws, and the function returns "".
            risultato = Registry.LocalMachine.OpenSubKey("SOFTWARE\GalmeTor S.p.A.\PathInstallazione", False).GetValue("Path", "").ToString()
        Catch ex As Exception
            LogService.INSTANCE.Errore(ex.Message)
            LogService.INSTANCE.Errore(ex.StackTrace)
        End Try

        Return risultato
    End Function

    Public Function IsAutoRunImpostatoSuRegistro() As Boolean
        Dim risultato As Boolean = False
        Dim stringa As String = ""

        Try
            ' Looks for the GalmeTor.TorreZa entry in the machine-wide Run key, opened for reading
            ' only.
            stringa = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", False).GetValue("GalmeTor.TorreZa", "").ToString

            If Len(stringa) > 0 Then
                risultato = True
            End If

        Catch ex As Exception
            LogService.INSTANCE.Errore(ex.Message)
            LogService.INSTANCE.Errore(ex.StackTrace)
            Return False
        End Try

        Return risultato
    End Function

#Region "PerInstallazioneDB"

    ''' <summary>
    ''' Funzione che verifica la presenza nel registro della key di ODBC per SqlCLi
    ''' </summary>
    ''' <returns></returns>
    Public Function SqlncliSuRegistro() As Boolean
        Dim risultato As Boolean = False
        Dim stringa As String = ""

        Try
            ' GetValue returns Nothing when the key is missing, so ToString throws and the result
            ' is False.
            stringa = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBCINST.INI\ODBC Drivers\", "SQL Server Native Client 10.0", "").ToString()

            If Len(stringa) > 0 Then
                risultato = True
            End If

        Catch ex As Exception
            LogService.INSTANCE.Errore(ex.Message)
            LogService.INSTANCE.Errore(ex.StackTrace)
            Return False
        End Try

        Return risultato
    End Function

#End Region


    ''' <summary>
    ''' Crea un file se non esiste oppure lo resetta se esiste
    ''' passato il nome completo del file (compreso path)
    ''' </summary>
    ''' <param name="fileName">Nome completo del file comprensivo di percorso</param>
    ''' <returns></returns>
    Public Function CreaFile(ByVal fileName As String) As Boolean
        Dim errore As String = ""
        Try
            ' Only a missing file is written. An existing file is left unchanged.
            If Not My.Computer.FileSystem.FileExists(fileName) Then
                ' Creates every missing folder level, and does nothing when the folder already
                ' exists.
                My.Computer.FileSystem.CreateDirectory(System.IO.Path.GetDirectoryName(fileName))

                Using objCfgFile As StreamWriter = New StreamWriter(fileName, False)
                    objCfgFile.WriteLine("")
                End Using
            End If

        Catch ex As Exception
            LogService.INSTANCE.Errore(ex.Message)
            LogService.INSTANCE.Errore(ex.StackTrace)
            Return False
        End Try

        Return True
    End Function

    Public Function GetPathExeSql() As String
        Dim risultato As String = ""
        Dim percorsobin As String = ""

        Try

            ' SQLBinRoot is read for the GB_MSSQL_EXPRESS instance. "X:\Binn" gives
            ' "X:\Binn\sqlservr.exe". A missing key or value gives "\sqlservr.exe".
            percorsobin = Registry.GetValue(Replace("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL10_50.ISTANZA\Setup\", "ISTANZA", "GB_MSSQL_EXPRESS"), "SQLBinRoot", String.Empty)
            risultato = percorsobin & "\sqlservr.exe"

        Catch ex As Exception

        End Try

        Return risultato
    End Function

    Public Function GetPathDataBaseSistemaSql() As String
        Dim risultato As String = ""
        Dim percorsodati As String = ""

        Try
            percorsodati = Registry.GetValue(Replace("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL10_50.ISTANZA\Setup\", "ISTANZA", "GB_MSSQL_EXPRESS"), "SQLDataRoot", String.Empty)
            ' Same key as GetPathExeSql. "X:\MSSQL" gives "X:\MSSQL\DATA", and a missing value
            ' gives "\DATA".
            risultato = percorsodati & "\DATA"

        Catch ex As Exception

        End Try

        Return risultato
    End Function

    Public Function WindowsFirewallAttivo() As Boolean
        Try
            Dim fwMgr As INetFwMgr = FirewallWrapper.GetFirewallManager()

            ' Any failure reaching the COM objects reports the firewall as off.
            Return fwMgr.LocalPolicy.CurrentProfile.FirewallEnabled
        Catch
        End Try

        Return False
    End Function

    Public Function IsPathInstallazioneCorretta(ByVal pathInstallazione As String) As Boolean
        Dim risultato As Boolean = True
        'Siamo in presenza di un path senza connessioni di rete

        Dim stringa As String = ""

        ' Substring needs at least two characters and sits outside the Try, so a shorter path
        ' throws to the caller.
        If (pathInstallazione.Substring(0, 2) = "\\") Then
            'In questo caso siamo in presenza di un path UNC (\\server\path) 
            Return False
        Else
            Try
                ' A mapped network drive has a key under HKCU\Network with a non-empty RemotePath.
                ' A local drive has no key, so the call on Nothing throws and the Catch returns
                ' True.
                Using chiave As RegistryKey = Registry.CurrentUser.OpenSubKey("Network\" & pathInstallazione.Substring(0, 1), False)
                    stringa = chiave.GetValue("RemotePath", "").ToString
                End Using

                If Len(stringa) = 0 Then
                    risultato = True
                Else
                    risultato = False
                End If

            Catch ex As Exception
                Return True
            End Try
        End If


        Return risultato
    End Function

    Public Sub ExecuteGB(ByVal pathGB As String)
        Dim processToRun As New System.Diagnostics.Process()
        Try
            Dim processInfo As New System.Diagnostics.ProcessStartInfo()

            ' pathGB is a file path, and its parent folder becomes the working directory for
            ' GB.exe.
            processInfo.WorkingDirectory = My.Computer.FileSystem.GetParentPath(pathGB)
            processInfo.FileName = "GB.exe"

            processToRun.StartInfo = processInfo

            ' Start failures are swallowed, so the caller gets no signal.
            processToRun.Start()
        Catch ex As Exception

        End Try
    End Sub

End Module
End Namespace
