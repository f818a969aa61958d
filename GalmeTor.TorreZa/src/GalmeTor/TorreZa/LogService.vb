Imports log4net
Namespace GalmeTor.TorreZa
Public Class LogService
    ''' <summary>
    ''' Built once, eagerly, when LogService is first accessed; the private constructor stops any
    ''' other instances.
    ''' </summary>
    Public Shared INSTANCE As New LogService
    Private logger As ILog

    Private Sub New()
        Try
            logger = LogManager.GetLogger("LogFileAppender")
        Catch ex As Exception
            logger.Error("LogService New() - " & ex.Message)
        End Try
    End Sub

    Public Sub Debug(ByVal msg As String)
        ' The arguments are swapped relative to the placeholders, so each line reads
        ' "ProcessID:<id> - Utente:<msg>". All five methods use this same shape.
        logger.Debug(String.Format("ProcessID:{1} - Utente:{0} ", msg, System.Diagnostics.Process.GetCurrentProcess.Id))
    End Sub



    Public Sub Info(ByVal msg As String)
        logger.Info(String.Format("ProcessID:{1} - Utente:{0} ", msg, System.Diagnostics.Process.GetCurrentProcess.Id))
    End Sub


    Public Sub Warn(ByVal msg As String)
        logger.Warn(String.Format("ProcessID:{1} - Utente:{0} ", msg, System.Diagnostics.Process.GetCurrentProcess.Id))
    End Sub

    Public Sub Fatal(ByVal msg As String)
        logger.Fatal(String.Format("ProcessID:{1} - Utente:{0} ", msg, System.Diagnostics.Process.GetCurrentProcess.Id))
    End Sub

    ''' <summary>
    ''' Writes at the log4net Error level.
    ''' </summary>
    Public Sub Errore(ByVal msg As String)
        logger.Error(String.Format("ProcessID:{1} - Utente:{0} ", msg, System.Diagnostics.Process.GetCurrentProcess.Id))
    End Sub


End Class
End Namespace
