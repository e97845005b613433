Imports System.IO

Namespace TextLogger

    ' The service's text log: one time-stamped line a message, kept under the size given to Init.
    Public Class clsLog

        Public Enum _logLevelType
            dbug
            Err
            InfoLevel
            ExceptionLevel
        End Enum

        Private m_ModuleName As String = ""
        Private m_FilePath As String = ""
        Private m_MaxFileSize As Long = 0
        Private ReadOnly m_Lock As New Object

        Public Sub Init(ByVal ModuleName As String, ByVal FilePath As String, ByVal MaxFileSize As Long)
            m_ModuleName = ModuleName
            m_FilePath = FilePath
            m_MaxFileSize = MaxFileSize
        End Sub

        Public Sub Log(ByVal Message As String, ByVal ModuleName As String)
            Log(Message, ModuleName, _logLevelType.dbug)
        End Sub

        Public Sub Log(ByVal Message As String, ByVal ModuleName As String, ByVal Level As _logLevelType)
            If m_FilePath = "" Then Exit Sub

            Dim line As String = Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & Level.ToString() & " " & ModuleName & ": " & Message & Environment.NewLine

            SyncLock m_Lock
                ' A file that would pass the size limit starts again, empty.
                If m_MaxFileSize > 0 AndAlso File.Exists(m_FilePath) AndAlso _
                   New FileInfo(m_FilePath).Length + line.Length > m_MaxFileSize Then
                    File.Delete(m_FilePath)
                End If
                File.AppendAllText(m_FilePath, line)
            End SyncLock
        End Sub

        Public Sub LogException(ByVal ex As Exception, ByVal Number As Integer)
            Log(Number & ": " & ex.Message & Environment.NewLine & ex.StackTrace, m_ModuleName, _logLevelType.ExceptionLevel)
        End Sub

        Public Sub WriteToEventLog(ByVal Message As String, ByVal EntryType As EventLogEntryType)
            EventLog.WriteEntry(m_ModuleName, Message, EntryType)
        End Sub

    End Class

End Namespace
