Namespace GalmeTor.TorreZa
''' <summary>
''' Holds setup state in one object shared by every step. Most properties are plain get/set;
''' PathGbExe normalizes its input and NumFilesToReDownloads computes its value.
''' </summary>
Public Class GlobalSingleton
    ''' <summary>
    ''' This field is created lazily on the first Instance call and is then reused for the life of
    ''' the process.
    ''' </summary>
    Private Shared _instance As GlobalSingleton

    Private _pathDownloads As String = String.Empty
    ''' <summary>
    ''' Until it is assigned, this field holds 0, which matches no EnumStepInstallazione member.
    ''' </summary>
    Private _stepInstallazione As Costanti.EnumStepInstallazione
    Private _installaSSMS As Boolean = False
    ''' <summary>
    ''' There is one outcome per step because the step is the key. Assigning through the indexer
    ''' replaces an existing entry, while Add throws on a duplicate step.
    ''' </summary>
    Private _esitiStep As New Dictionary(Of Costanti.EnumStepInstallazione, Costanti.EnumEsitoOperazione)
    Private _filesToDownloads As New Dictionary(Of String, FileInfoProperties)
    Private _controlloInCorso As Boolean = False
    Private _nomeUtente As String = String.Empty
    Private _passwordUtente As String = String.Empty

    ''' <summary>
    ''' This is a public field, not a property. Its trailing backslash lets file names be
    ''' concatenated onto it directly.
    ''' </summary>
    Public PathFissaServizio As String = "C:\Gb\Servizio\"
    Private _isGBPresente As Boolean = False
    Private _pathGb As String = String.Empty
    Private _userConfermaSetupGb As Boolean = False
    ''' <summary>
    ''' Every call after the first returns the same object.
    ''' </summary>
    Public Shared Function Instance() As GlobalSingleton
        If (_instance Is Nothing) Then
            _instance = New GlobalSingleton()
        End If

        Return _instance
    End Function


    Public Property StepInstallazione() As Costanti.EnumStepInstallazione
        Get
            Return _stepInstallazione
        End Get
        Set(ByVal value As Costanti.EnumStepInstallazione)
            _stepInstallazione = value
        End Set
    End Property

    Public Property InstallaSSMS() As Boolean
        Get
            Return _installaSSMS
        End Get
        Set(ByVal value As Boolean)
            _installaSSMS = value
        End Set
    End Property

    Public Property PathDownloads() As String
        Get
            Return _pathDownloads
        End Get
        Set(ByVal value As String)
            _pathDownloads = value
        End Set
    End Property

    ''' <summary>
    ''' The setter swaps in a different dictionary. Any code still holding the previous reference
    ''' goes on reading and writing the old one.
    ''' </summary>
    Public Property EsitiStep() As Dictionary(Of Costanti.EnumStepInstallazione, Costanti.EnumEsitoOperazione)
        Get
            Return _esitiStep
        End Get
        Set(ByVal value As Dictionary(Of Costanti.EnumStepInstallazione, Costanti.EnumEsitoOperazione))
            _esitiStep = value
        End Set
    End Property

    Public Property ControlloInCorso() As Boolean
        Get
            Return _controlloInCorso
        End Get
        Set(ByVal value As Boolean)
            _controlloInCorso = value
        End Set
    End Property

    Public Property UserConfermaSetupGb() As Boolean
        Get
            Return _userConfermaSetupGb
        End Get
        Set(ByVal value As Boolean)
            _userConfermaSetupGb = value
        End Set
    End Property

    Public Property NomeUtente() As String
        Get
            Return _nomeUtente
        End Get
        Set(ByVal value As String)
            _nomeUtente = value
        End Set
    End Property

    Public Property PasswordUtente() As String
        Get
            Return _passwordUtente
        End Get
        Set(ByVal value As String)
            _passwordUtente = value
        End Set
    End Property

    Public Property IsGBPresente() As Boolean
        Get
            Return _isGBPresente
        End Get
        Set(ByVal value As Boolean)
            _isGBPresente = value
        End Set
    End Property

    Public Property PathGbExe() As String
        Get
            Return _pathGb
        End Get
        Set(ByVal value As String)
            ' The value is stored only after passing through GetPathConBarraFinale, so the getter
            ' can return something other than exactly what was assigned.
            _pathGb = GetPathConBarraFinale(value)
        End Set
    End Property


    ''' <summary>
    ''' As with EsitiStep, assigning here replaces the dictionary instead of merging into it.
    ''' </summary>
    Public Property FilesToDownloads() As Dictionary(Of String, FileInfoProperties)
        Get
            Return _filesToDownloads
        End Get
        Set(ByVal value As Dictionary(Of String, FileInfoProperties))
            _filesToDownloads = value
        End Set
    End Property

    ''' <summary>
    ''' Counts the entries that need downloading again. For example, with three entries (one
    ''' interrupted, one both interrupted and incorrect, one neither), the result is 2. An empty
    ''' dictionary gives 0.
    ''' </summary>
    Public ReadOnly Property NumFilesToReDownloads() As Integer
        Get
            Dim lRet As Integer = 0
            Dim kvp As KeyValuePair(Of String, FileInfoProperties)
            For Each kvp In _filesToDownloads
                ' Or evaluates both flags, but the If still adds at most one per entry.
                If kvp.Value.DownloadInterrotto = True Or kvp.Value.FileNonCorretto = True Then
                    lRet += 1
                End If
            Next
            Return lRet
        End Get
    End Property


End Class
End Namespace
