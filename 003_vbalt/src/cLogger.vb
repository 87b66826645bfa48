Imports System.IO

''' <summary>
''' Writes a program's log file: Start opens (creates) it with a start entry, and every LogIt
''' appends one line of time, event type, user, program, system name and message, tab-separated.
''' </summary>
Public Class cLogger

    ''' <summary>
    ''' ERROR and etError are the same kind of entry under the names the callers use.
    ''' </summary>
    Public Enum EventTypes
        etError = TraceEventType.Error
        [ERROR] = etError
        Warning = TraceEventType.Warning
        Information = TraceEventType.Information
    End Enum

    Private ReadOnly m_lock As New Object

    Public Property User As String = ""
    Public Property Program As String = ""
    Public Property System_Renamed As String = ""
    Public Property LogFile As String = ""
    Public Property DateFormat As String = "yyyy.MM.dd HH:mm:ss"

    Public Sub Start()
        SyncLock m_lock
            Using sw As New StreamWriter(LogFile, True)
            End Using
        End SyncLock
        LogIt(0, EventTypes.Information, "Start")
    End Sub

    Public Sub LogIt(ByVal level As Integer, ByVal eventType As EventTypes, ByVal message As String)
        Dim sType As String
        Select Case eventType
            Case EventTypes.etError
                sType = "ERROR"
            Case EventTypes.Warning
                sType = "WARNING"
            Case Else
                sType = "INFORMATION"
        End Select
        Dim sLine As String = Now.ToString(DateFormat) & vbTab & sType & vbTab & User & vbTab & Program & vbTab & System_Renamed & vbTab & message & vbCrLf
        SyncLock m_lock
            File.AppendAllText(LogFile, sLine)
        End SyncLock
    End Sub

End Class
