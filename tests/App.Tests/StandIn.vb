Imports System.Net
Imports System.Net.Sockets
Imports Xunit

' The tests of this assembly share the setup program's singletons: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A stand-in server of stubs/, started for a test and stopped after it.</summary>
Public Class StandIn
    Implements IDisposable

    ''' <summary>
    ''' Shared, so the search runs once per test run. It finds the first folder above the output
    ''' directory that contains stubs.
    ''' </summary>
    Public Shared ReadOnly Repo As String = TrovaRepo()
    Public ReadOnly Port As Integer = PortaLibera()
    Public ReadOnly Output As New Text.StringBuilder
    Private ReadOnly processo As Process

    Private Shared Function TrovaRepo() As String
        Dim cartella As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(cartella, "stubs"))
            ' Trimming the slash matters because GetDirectoryName("a/b/") returns "a/b" and the
            ' loop would not climb. "a/b" gives "a".
            cartella = Path.GetDirectoryName(cartella.TrimEnd("/"c))
        Loop
        Return cartella
    End Function

    Private Shared Function PortaLibera() As Integer
        ' Port 0 lets the system pick a free port. The listener is stopped at once so the script
        ' can bind that port.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    ''' <summary>Starts stubs/SCRIPT with its arguments (after --port) and waits until it listens.</summary>
    Public Sub New(ByVal script As String, ByVal ParamArray argomenti As String())
        ' Builds the command python3 stubs/SCRIPT --port N, then each argument in double quotes.
        ' For example, script x.py with the argument "a b" gives .../stubs/x.py --port 5000 "a b".
        Dim info As New ProcessStartInfo("python3", String.Join(" ", {Path.Combine(Repo, "stubs", script), "--port", Port.ToString()}.Concat(argomenti.Select(Function(a) """" & a & """"))))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        processo = Process.Start(info)
        ' Lines arrive on another thread, so appends and Testo both lock Output.
        AddHandler processo.OutputDataReceived, Sub(s, e)
                                                    SyncLock Output
                                                        Output.AppendLine(e.Data)
                                                    End SyncLock
                                                End Sub
        ' Reading starts only after the handler is attached, so no line is lost.
        processo.BeginOutputReadLine()
        ' Blocks until the script prints a line containing "listening", with no time limit.
        Do Until Testo().Contains("listening")
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    Public Function Testo() As String
        SyncLock Output
            Return Output.ToString()
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        processo.Kill()
        processo.WaitForExit()
    End Sub

End Class
