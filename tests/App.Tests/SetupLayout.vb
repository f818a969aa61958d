Imports System.Threading

''' <summary>
''' A GB folder laid out as on a customer's disk, with the setup program in GB\Prog\GB_SqlSetup\,
''' its own registry (MONO_REGISTRY_PATH) and home; the program is started there under Mono.
''' </summary>
Public Class SetupLayout
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own GUID-named folder under the temp directory, and every other path
    ''' is built from it, so runs never share files.
    ''' </summary>
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "gbsetup-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly PathGb As String = Path.Combine(Root, "GB")
    Public ReadOnly PathProgramma As String = Path.Combine(Root, "GB", "Prog", "GB_SqlSetup")
    Public ReadOnly PathRegistro As String = Path.Combine(Root, "registry")
    ''' <summary>
    ''' Holds every process started by Avvia, so Dispose can stop them before deleting Root.
    ''' </summary>
    Private ReadOnly processi As New List(Of Process)

    Public Sub New(Optional ByVal conGbExe As Boolean = True)
        Directory.CreateDirectory(PathProgramma)
        ' Copies only the top-level files of the test output folder into PathProgramma; subfolders
        ' are not copied.
        For Each file As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            System.IO.File.Copy(file, Path.Combine(PathProgramma, Path.GetFileName(file)))
        Next
        ' An empty Gb.exe is enough for the program to find. Passing False leaves it out.
        If conGbExe Then System.IO.File.WriteAllText(Path.Combine(PathGb, "Gb.exe"), "")
    End Sub

    ''' <summary>Folder of a registry key of HKEY_LOCAL_MACHINE, as Mono keeps it.</summary>
    Public Function ChiaveMacchina(ByVal chiave As String) As String
        ' For example, "Software\GB" becomes registry/LocalMachine/software/gb. The folder is
        ' created on every call, so reading a key that was never written finds an empty folder
        ' instead of failing.
        Dim cartella As String = Path.Combine(PathRegistro, "LocalMachine", chiave.ToLowerInvariant().Replace("\", "/"))
        Directory.CreateDirectory(cartella)
        Return cartella
    End Function

    Public Sub ScriviValore(ByVal chiave As String, ByVal nome As String, ByVal valore As String)
        ' Rewrites the whole values.xml, so a key keeps only the last value written. The name and
        ' value go into the XML as given.
        System.IO.File.WriteAllText(Path.Combine(ChiaveMacchina(chiave), "values.xml"),
            String.Format("<values><value name=""{0}"" type=""string"">{1}</value></values>", nome, valore))
    End Sub

    ''' <summary>The values of a key, once the program has written out (or removed) the one awaited.</summary>
    Public Function ValoriChiave(ByVal chiave As String, Optional ByVal atteso As String = Nothing, Optional ByVal presente As Boolean = True) As String
        Dim file As String = Path.Combine(ChiaveMacchina(chiave), "values.xml")
        ' Polls every 200 ms for up to 10 seconds. A missing values.xml reads as an empty string.
        Dim limite As Date = Date.Now.AddSeconds(10)
        Do
            Dim valori As String = If(System.IO.File.Exists(file), System.IO.File.ReadAllText(file), "")
            ' Returns at once when nothing is awaited. Otherwise it returns when the presence of
            ' atteso equals presente (True waits for the text to appear, False for it to vanish),
            ' or at the deadline with whatever is there. Callers must therefore assert on the
            ' returned text.
            If atteso Is Nothing OrElse valori.Contains(atteso) = presente OrElse Date.Now > limite Then Return valori
            Thread.Sleep(200)
        Loop
    End Function

    Public ReadOnly Property PathLog As String
        Get
            Return Path.Combine(PathProgramma, "GalmeTor.TorreZa.log")
        End Get
    End Property

    Public Function Avvia() As Process
        ' The exe path is quoted because it is passed as a single argument string to mono.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(PathProgramma, "GalmeTor.TorreZa.exe") & """")
        info.UseShellExecute = False
        info.WorkingDirectory = Root
        ' MONO_IOMAP=all makes Mono ignore case and backslashes in paths. The registry and home
        ' variables keep the program's registry and per-user files inside Root.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = PathRegistro
        info.EnvironmentVariables("HOME") = Path.Combine(Root, "home")
        Dim processo As Process = Process.Start(info)
        processi.Add(processo)
        Return processo
    End Function

    ''' <summary>Waits until the program's log holds the text.</summary>
    Public Function AttendiLog(ByVal testo As String) As Boolean
        ' Waits up to 60 seconds, checking every 200 ms, and returns False on timeout instead of
        ' throwing.
        Dim limite As Date = Date.Now.AddSeconds(60)
        Do While Date.Now < limite
            If System.IO.File.Exists(PathLog) AndAlso LeggiLog().Contains(testo) Then Return True
            Thread.Sleep(200)
        Loop
        Return False
    End Function

    Public Function LeggiLog() As String
        ' FileShare.ReadWrite lets the log be read while the running program still holds it open
        ' for writing.
        Using reader As New StreamReader(New FileStream(PathLog, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each processo As Process In processi
            ' WaitForExit runs even when the process has already ended, so no process still holds
            ' files when Root is deleted recursively.
            If Not processo.HasExited Then processo.Kill()
            processo.WaitForExit()
        Next
        Directory.Delete(Root, True)
    End Sub

End Class
