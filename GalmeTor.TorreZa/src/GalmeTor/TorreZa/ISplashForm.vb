' Contract for a splash window that shows status, progress and info, and lets other threads
' marshal updates onto its thread.
Option Strict On

Namespace GalmeTor.TorreZa
Public Interface ISplashForm
    Inherits System.ComponentModel.ISynchronizeInvoke
    Sub UpdateStatus(ByVal status As String)
    Sub UpdateProgress(ByVal progress As Integer)
    Sub UpdateInfo(ByVal info As String)
End Interface


End Namespace
