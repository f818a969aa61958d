Imports Microsoft.Win32

''' <summary>The start of the setup program, and the rules it rests on.</summary>
Public Class AvvioTests

    ''' <summary>
    ''' Program opens the same key with a trailing backslash, and both spellings name the same key.
    ''' </summary>
    Private Const CHIAVE_RUN As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Run"

    <Fact>
    Public Sub LaPrimaPartenzaScriveLaChiaveAutorunELaSecondaLaTogliEApreIlWizard()
        Using layout As New SetupLayout()
            layout.ChiaveMacchina(CHIAVE_RUN)

            layout.Avvia()
            Assert.True(layout.AttendiLog("Chiave scritta su registro"))
            ' The data of the Run value is checked to name the setup executable.
            Assert.Contains("GalmeTor.TorreZa.exe", layout.ValoriChiave(CHIAVE_RUN, "GalmeTor.TorreZa.exe"))
            Assert.Contains("Il GB risulta già essere installato nella Path:" & layout.PathGb, layout.LeggiLog())

            ' The startup log line is awaited only on this second start, because the first start
            ' ends before the form opens.
            Dim seconda As Process = layout.Avvia()
            Assert.True(layout.AttendiLog("APERTURA FORM SQLSETUP"))
            Assert.Contains("Chiave su registro eliminata", layout.LeggiLog())
            Assert.DoesNotContain("GalmeTor.TorreZa", layout.ValoriChiave(CHIAVE_RUN, "GalmeTor.TorreZa", presente:=False))
            ' The download folder is created on the path built from the located GB folder.
            Assert.True(Directory.Exists(Path.Combine(layout.PathProgramma, "FilesInstallazione")))
        End Using
    End Sub

    <Fact>
    Public Sub SenzaGbExeIlPercorsoDelGbVieneDalRegistroELaCartellaDownloadViEPreparata()
        Using layout As New SetupLayout(conGbExe:=False)
            Dim altroGb As String = Path.Combine(layout.Root, "AltroGB")
            layout.ScriviValore("SOFTWARE\GalmeTor S.p.A.\PathInstallazione", "Path", altroGb)
            ' The Run value is written in advance so that the start takes the delete branch and
            ' reaches the form instead of ending.
            layout.ScriviValore(CHIAVE_RUN, "GalmeTor.TorreZa", "x")

            layout.Avvia()

            Assert.True(layout.AttendiLog("APERTURA FORM SQLSETUP"))
            Assert.Contains("Il GB NON risulta essere installato", layout.LeggiLog())
            Assert.True(Directory.Exists(Path.Combine(altroGb, "Prog", "GB_SqlSetup", "FilesInstallazione")))
        End Using
    End Sub

    <Fact>
    Public Sub GetPathConBarraFinaleAggiungeLaBarraSoloDoveManca()
        ' A blank path trims to "" and gets no backslash. A trailing space is trimmed before the
        ' backslash is added, and an existing backslash is not doubled.
        Assert.Equal("", GetPathConBarraFinale("   "))
        Assert.Equal("C:\X\", GetPathConBarraFinale("C:\X "))
        Assert.Equal("C:\X\", GetPathConBarraFinale("C:\X\"))
    End Sub

    <Fact>
    Public Sub CreaStrutturaDirectoryCreaOgniLivelloMancante()
        Dim radice As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(radice)
        Try
            ' Every missing level is created, with or without a trailing backslash. The second
            ' call adds D beside the existing A\B.
            CreaStrutturaDirectory(radice & "\A\B\C\")
            Assert.True(Directory.Exists(Path.Combine(radice, "A", "B", "C")))

            CreaStrutturaDirectory(radice & "\A\B\D")
            Assert.True(Directory.Exists(Path.Combine(radice, "A", "B", "D")))
        Finally
            Directory.Delete(radice, True)
        End Try
    End Sub

    <Fact>
    Public Sub IsAutoRunImpostatoSuRegistroLeggeIlValoreDellaChiaveRun()
        ' The tests run with their own registry (MONO_REGISTRY_PATH of the test command).
        Dim chiave As RegistryKey = Registry.LocalMachine.CreateSubKey(CHIAVE_RUN)
        Try
            ' False makes the delete work whether or not the value exists. The Finally below
            ' clears it again so that the startup tests are not switched onto their delete branch.
            chiave.DeleteValue("GalmeTor.TorreZa", False)
            Assert.False(IsAutoRunImpostatoSuRegistro())

            chiave.SetValue("GalmeTor.TorreZa", "C:\GB\Prog\GB_SqlSetup\GalmeTor.TorreZa.exe")
            Assert.True(IsAutoRunImpostatoSuRegistro())
        Finally
            chiave.DeleteValue("GalmeTor.TorreZa", False)
        End Try
    End Sub

End Class
