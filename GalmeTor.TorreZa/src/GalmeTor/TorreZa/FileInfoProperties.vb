Namespace GalmeTor.TorreZa
''' <summary>
''' One file of the download list: where it is saved, where it comes from and how its download went.
''' </summary>
Public Class FileInfoProperties

    Public Sub New(ByVal pathToSave As String)
        Me.PathToSave = pathToSave
    End Sub

    Public Property PathToSave As String
    Public Property UrlFile As String
    Public Property DownloadInterrotto As Boolean
    Public Property TotalBytesToReceive As Long
    Public Property BytesReceived As Long

    ''' <summary>
    ''' True when the bytes received are not the size that the server announced.
    ''' </summary>
    Public ReadOnly Property FileNonCorretto() As Boolean
        Get
            Return BytesReceived <> TotalBytesToReceive
        End Get
    End Property

End Class
End Namespace
