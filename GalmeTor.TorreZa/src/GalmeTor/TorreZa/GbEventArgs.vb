Namespace GalmeTor.TorreZa
''' <summary>
''' Argument of every DoInstall event: DatiEventArgs carries the step, its outcome and what the form
''' shows of it.
''' </summary>
Public Class GbEventArgs
    Inherits EventArgs

    Private _datiEventArgs As New DatiEventArgs

    Public ReadOnly Property DatiEventArgs() As DatiEventArgs
        Get
            Return _datiEventArgs
        End Get
    End Property

End Class

Public Class DatiEventArgs

    Public Property StepEseguito As EnumStepInstallazione
    Public Property EsitoStep As EnumEsitoOperazione
    Public Property UpdateInfo As String = String.Empty
    Public Property UpdateProgress As Integer

    ''' <summary>
    ''' Starts a new step: sets StepEseguito and clears the outcome, the text and the progress.
    ''' </summary>
    Public Sub Reset(ByVal stepEseguito As EnumStepInstallazione)
        Me.StepEseguito = stepEseguito
        EsitoStep = Nothing
        UpdateInfo = String.Empty
        UpdateProgress = 0
    End Sub

End Class
End Namespace
