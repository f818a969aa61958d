Imports Microsoft.Win32

''' <summary>The GB install after SQL Server, and the SSMS install's log.</summary>
Public Class GbESsmsTests

    <Fact>
    Public Sub LogSsmsSegnalaLaFineOLErroreDelLogESoloQuelli()
        Using ambiente As New AmbienteInstallazione()
            Dim doInstall As DoInstall = ambiente.NuovoDoInstall()
            Dim logSsms As String = ambiente.PathDownloads & "SSMSInstall.log"

            doInstall.LogSSMS()
            File.WriteAllText(logSsms, "INF-Avvio installazione")
            doInstall.LogSSMS()
            Assert.Empty(ambiente.Eventi)

            File.WriteAllText(logSsms, "INF-Avvio installazione" & vbCrLf & "INF-Installazione terminata correttamente")
            doInstall.LogSSMS()
            File.WriteAllText(logSsms, "ERR-Errore nell'Installazione")
            doInstall.LogSSMS()

            Assert.Equal({"SSMS SETUP_SSMS_COMPLETATO OK", "SSMS SETUP_SSMS_COMPLETATO KO"}, ambiente.Eventi)
        End Using
    End Sub

    Private Shared Function ScritturePerVersione() As Integer
        ' Splitting on the message gives one piece more than its occurrences. For example, two
        ' writes give three pieces, so the result is 2.
        Return File.ReadAllText(frmViewLog.PathFileLog()).Split({"Chiave installazione SQL scritta su registro"}, StringSplitOptions.None).Length - 1
    End Function

    <Fact>
    Public Sub LInstallazioneDelGbScriveLaVersioneSoloSeMancaEFinisceKoSenzaUnzip()
        ' The key as IsGbSqlVersionPresenteSuRegistro reads it (Mono keeps one copy of a key for
        ' each spelling of its name in a process).
        Dim environmentUtente As RegistryKey = Registry.CurrentUser.CreateSubKey("Environment")
        Try
            ' Two passes are made. With the version value already present, the install must not
            ' write it (0 writes); with the value deleted, it must write it once (1 write).
            For Each scritture As Integer In {0, 1}
                If scritture = 0 Then
                    environmentUtente.SetValue("GalmeTor.GBSqlVersion", "VALORE_GIA_PRESENTE")
                Else
                    environmentUtente.DeleteValue("GalmeTor.GBSqlVersion", False)
                End If
                ' Counting from the current total ignores lines that earlier runs left in the same
                ' log file.
                Dim prima As Integer = ScritturePerVersione()
                Using ambiente As New AmbienteInstallazione(), sqlServer As New StandIn("sql-server/server.py", "--sa-password", "<SA_PASSWORD>", "--data", Path.Combine(ambiente.Root, "sql"))
                    GlobalSingleton.Instance.IsGBPresente = False
                    GlobalSingleton.Instance.UserConfermaSetupGb = True
                    GlobalSingleton.Instance.PathGbExe = Path.Combine(ambiente.Root, "GB")

                    ambiente.NuovoDoInstall().InstallWorker()

                    ' unzip's arguments end in \, and Mono cannot start it with them.
                    Assert.Equal("GB AVVIO_INSTALLAZIONE_GB KO", ambiente.Eventi.Last())
                    Assert.Equal(scritture, ScritturePerVersione() - prima)
                End Using
            Next
            ' After the second pass the value holds what the install wrote.
            Assert.Equal("INSTALLA_COM_COMUNE", Registry.CurrentUser.OpenSubKey("Environment\").GetValue("GalmeTor.GBSqlVersion"))
        Finally
            ' The value is deleted through both spellings of the key, since each spelling holds
            ' its own copy.
            environmentUtente.DeleteValue("GalmeTor.GBSqlVersion", False)
            Registry.CurrentUser.OpenSubKey("Environment\", True).DeleteValue("GalmeTor.GBSqlVersion", False)
        End Try
    End Sub

End Class
