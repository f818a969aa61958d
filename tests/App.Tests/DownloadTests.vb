Imports System.Net
Imports System.Reflection

''' <summary>The downloads of the Installa button, from the setup server's stand-in.</summary>
Public Class DownloadTests

    ''' <summary>
    ''' Every file the server can serve, relative to its root; the request paths are checked against
    ''' these.
    ''' </summary>
    Private Shared ReadOnly FileServer As String() = {"setup/GB.exe.zip", "setup/app.zip", "setup/lib.zip", "Servizio/DatabaseBrowserPortable.paf.exe",
        "Servizio/InstallazioneSQLServer2008/SQLEXPR_x86_ENU.exe", "Servizio/InstallazioneSQLServer2008/SQLManagementStudio_x86_ENU.exe",
        "Servizio/InstallazioneSQLServer2008/InstallazioneSSMS.bat", "Servizio/AccessDatabaseEngine.exe", "Servizio/sqlncli_x64.msi", "Servizio/SQLServer2005_BC_x64.msi"}

    ''' <summary>Runs the wizard's downloads against a setup server that lacks the file mancante.</summary>
    Private Shared Function Scarica(ByVal ambiente As AmbienteInstallazione, ByRef richieste As String, Optional ByVal mancante As String = "") As EnumEsitoOperazione
        ' Each file except the one whose name equals mancante is written with its own relative
        ' path as content, so a test can tell which request filled which saved file.
        Dim servite As String = Path.Combine(ambiente.Root, "server")
        For Each file As String In FileServer.Where(Function(f) Path.GetFileName(f) <> mancante)
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(servite, file)))
            System.IO.File.WriteAllText(Path.Combine(servite, file), "stand-in of " & file)
        Next
        Using server As New StandIn("web-server/server.py", "--root", servite, "--db", Path.Combine(ambiente.Root, "ws.db")), form As New frmSqlSetup
            ' Pointing the default proxy at the local server sends every HTTP request of the form
            ' there, whatever host its URL names.
            WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & server.Port)
            form.Show()
            ' DownloadFiles is not public, so it is called through reflection on the form that was
            ' just shown.
            Dim esito = CType(GetType(frmSqlSetup).GetMethod("DownloadFiles", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, Nothing), EnumEsitoOperazione)
            ' The server's text is read before Using disposes it. The tests split it on line feeds
            ' and pick the GET request lines.
            richieste = server.Testo()
            Return esito
        End Using
    End Function

    <Fact>
    Public Sub OgniFileServitoVieneScaricato()
        Using ambiente As New AmbienteInstallazione()
            Dim richieste As String = ""

            Assert.Equal(EnumEsitoOperazione.OK, Scarica(ambiente, richieste))

            ' Files are saved in PathDownloads under their bare name.
            Assert.Equal("stand-in of Servizio/InstallazioneSQLServer2008/SQLEXPR_x86_ENU.exe", File.ReadAllText(ambiente.PathDownloads & "SQLEXPR_x86_ENU.exe"))
            ' sqlncli_x64.msi is saved as sqlncli.msi in C:\Gb\Servizio, which resolves inside
            ' Root because Root is the current folder.
            Assert.True(File.Exists(Path.Combine(ambiente.Root, "C:", "Gb", "Servizio", "sqlncli.msi")))
            Assert.Equal(0, GlobalSingleton.Instance.NumFilesToReDownloads)
        End Using
    End Sub

    <Fact>
    Public Sub UnFileMancanteVieneRichiestoDueVolteEIlDownloadFinisceKo()
        Using ambiente As New AmbienteInstallazione()
            Dim richieste As String = ""

            Assert.Equal(EnumEsitoOperazione.KO, Scarica(ambiente, richieste, "DatabaseBrowserPortable.paf.exe"))

            ' Exactly two requests for the missing file mean one retry after the first failure.
            Assert.Equal(2, richieste.Split({vbLf}, StringSplitOptions.None).Count(Function(r) r.EndsWith("/Servizio/DatabaseBrowserPortable.paf.exe")))
            Assert.True(GlobalSingleton.Instance.FilesToDownloads("DatabaseBrowserPortable.paf.exe").DownloadInterrotto)
            Assert.False(File.Exists(ambiente.PathDownloads & "DatabaseBrowserPortable.paf.exe"))
        End Using
    End Sub

    ''' <summary>
    ''' With GB absent and SSMS wanted, every served file is requested. With GB present, no SSMS and
    ''' the packages on the registry, only three files are requested, in this order.
    ''' </summary>
    <Fact>
    Public Sub LaListaDipendeDaGbSsmsEPacchettiGiaPresenti()
        Using ambiente As New AmbienteInstallazione()
            GlobalSingleton.Instance.IsGBPresente = False
            GlobalSingleton.Instance.InstallaSSMS = True
            Dim richieste As String = ""

            Scarica(ambiente, richieste)

            For Each file As String In FileServer
                Assert.Contains("/" & file, richieste)
            Next
        End Using

        Using ambiente As New AmbienteInstallazione()
            ambiente.PacchettiSuRegistro()
            Dim richieste As String = ""

            Scarica(ambiente, richieste)

            ' Cutting each GET line at "/Servizio/" keeps the comparison independent of host and
            ' prefix.
            Assert.Equal({"/Servizio/DatabaseBrowserPortable.paf.exe", "/Servizio/InstallazioneSQLServer2008/SQLEXPR_x86_ENU.exe", "/Servizio/SQLServer2005_BC_x64.msi"},
                         richieste.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(r) r.StartsWith("GET")).Select(Function(r) r.Substring(r.IndexOf("/Servizio/"))))
        End Using
    End Sub

    <Fact>
    Public Sub UnFileECorrettoSoloSeArrivanoTuttiIByteAnnunciati()
        ' This test sets FilesToDownloads directly, without AmbienteInstallazione, whose
        ' constructor resets it for the other tests.
        GlobalSingleton.Instance.FilesToDownloads = New Dictionary(Of String, FileInfoProperties) From {
            {"a", New FileInfoProperties("a") With {.TotalBytesToReceive = 10, .BytesReceived = 10}},
            {"b", New FileInfoProperties("b") With {.TotalBytesToReceive = 10, .BytesReceived = 4}},
            {"c", New FileInfoProperties("c") With {.TotalBytesToReceive = 10, .BytesReceived = 10, .DownloadInterrotto = True}}}

        Assert.False(GlobalSingleton.Instance.FilesToDownloads("a").FileNonCorretto)
        Assert.True(GlobalSingleton.Instance.FilesToDownloads("b").FileNonCorretto)
        ' The count is 2. "b" has 4 of 10 bytes, and "c" has all 10 of 10 but is marked
        ' DownloadInterrotto, so the count includes interrupted files as well as short ones.
        Assert.Equal(2, GlobalSingleton.Instance.NumFilesToReDownloads)
    End Sub

End Class
