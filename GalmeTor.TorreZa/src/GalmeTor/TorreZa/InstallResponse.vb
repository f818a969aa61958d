Namespace GalmeTor.TorreZa
''' <summary>
''' The reports of the steps that InstallWorker ran, in their order, each with its outcome.
''' </summary>
Public Class InstallResponse

    Private _segnalazioni As New List(Of KeyValuePair(Of String, EnumEsitoOperazione))

    Public ReadOnly Property Segnalazioni() As List(Of KeyValuePair(Of String, EnumEsitoOperazione))
        Get
            Return _segnalazioni
        End Get
    End Property

    Public Sub AddSegnalazione(ByVal testo As String, ByVal esito As EnumEsitoOperazione)
        _segnalazioni.Add(New KeyValuePair(Of String, EnumEsitoOperazione)(testo, esito))
    End Sub

End Class
End Namespace
