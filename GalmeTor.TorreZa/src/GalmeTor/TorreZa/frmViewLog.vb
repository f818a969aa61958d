Imports System.IO
Imports log4net.Appender

Namespace GalmeTor.TorreZa
''' <summary>
''' Shows the program's log: the file written by LogService's log4net appender.
''' </summary>
Public Class frmViewLog
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtLog As New TextBox

    ''' <summary>
    ''' The form is built in code: a read-only, unwrapped, fixed-width text box that fills the
    ''' window.
    ''' </summary>
    Public Sub New()
        txtLog.Multiline = True
        txtLog.ReadOnly = True
        txtLog.ScrollBars = ScrollBars.Both
        txtLog.WordWrap = False
        txtLog.Dock = DockStyle.Fill
        txtLog.Font = New Font("Courier New", 8.25!)
        Controls.Add(txtLog)
        ClientSize = New Size(800, 500)
        StartPosition = FormStartPosition.CenterParent
        Text = "GalmeTor - SQL Setup - Log"
    End Sub

    ''' <summary>
    ''' Returns the File of the first FileAppender found in the log4net repository of LogService's
    ''' assembly. It returns an empty string when there is none, and then Load shows nothing because
    ''' File.Exists is False.
    ''' </summary>
    Public Shared Function PathFileLog() As String
        For Each appender As IAppender In log4net.LogManager.GetRepository(GetType(LogService).Assembly).GetAppenders()
            If TypeOf appender Is FileAppender Then
                Return CType(appender, FileAppender).File
            End If
        Next
        Return String.Empty
    End Function

    Private Sub frmViewLog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim pathLog As String = PathFileLog()
        If File.Exists(pathLog) Then
            ' FileShare.ReadWrite allows the read while log4net still holds the file open for
            ' writing.
            Using reader As New StreamReader(New FileStream(pathLog, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                txtLog.Text = reader.ReadToEnd()
            End Using
            ' Moving the caret to the end scrolls to the newest entries.
            txtLog.SelectionStart = txtLog.TextLength
            txtLog.ScrollToCaret()
        End If
    End Sub

End Class
End Namespace
