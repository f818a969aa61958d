''' <summary>The wizard window and its close.</summary>
Public Class WizardTests

    ''' <summary>
    ''' The singleton is set before the form is created, because the tests expect the form, once
    ''' shown, to display that path and step.
    ''' </summary>
    Private Function ApriWizard(ByVal pathDownloads As String) As frmSqlSetup
        GlobalSingleton.Instance().PathDownloads = pathDownloads
        GlobalSingleton.Instance().StepInstallazione = EnumStepInstallazione.TIPO_INSTALLAZIONE
        Dim form As New frmSqlSetup
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub IlWizardMostraIlPrimoStepLaPathEIlPulsanteInstalla()
        ' The folder path ends with "/" because both "Path=" & cartella and cartella &
        ' "SqlInstall.log" are built by concatenation.
        Dim cartella As String = Path.GetTempPath() & Guid.NewGuid().ToString("N") & "/"
        Directory.CreateDirectory(cartella)
        Dim form As frmSqlSetup = ApriWizard(cartella)
        Try
            Assert.Equal("GalmeTor - SQL Setup", form.Text)
            Assert.Equal(form.lblStep1.Text, form.lblTitolo.Text)
            Assert.Equal(Global.My.MySettings.Default.TIPO_INSTALLAZIONE, form.lblDescrizioneStep.Text)
            Assert.True(form.lblStep1.Font.Bold)
            Assert.False(form.lblStep2.Font.Bold)
            Assert.Equal("Path=" & cartella, form.lblPath.Text)
            Assert.Equal("Installa", form.btnOk.Text)
        Finally
            form.Dispose()
        End Try

        ' An empty SqlInstall.log is enough to turn the button from Installa into Riprendi.
        File.WriteAllText(cartella & "SqlInstall.log", "")
        form = ApriWizard(cartella)
        Try
            Assert.Equal("Riprendi", form.btnOk.Text)
        Finally
            form.Dispose()
            Directory.Delete(cartella, True)
        End Try
    End Sub

    <Fact>
    Public Sub ChiudiChiudeIlWizard()
        Dim form As frmSqlSetup = ApriWizard(Path.GetTempPath())

        ' PerformClick runs the button's click handling as a user click would. The test then
        ' checks only that the form is no longer visible.
        form.cmdChiudi.PerformClick()

        Assert.False(form.Visible)
    End Sub

End Class
