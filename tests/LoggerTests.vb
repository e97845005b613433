Imports System.IO
Imports Xunit
Imports FenmeRel.TextLogger

Public Class LoggerTests

    ''' <summary>
    ''' A fresh temp file name per test instance, so neither fact reads lines the other wrote.
    ''' </summary>
    Private ReadOnly m_Path As String = Path.Combine(Path.GetTempPath(), "FenmeRelLoggerTest-" & Guid.NewGuid().ToString("N") & ".txt")

    <Fact>
    Public Sub LogWritesALineWithLevelAndModuleToTheFileNamedInInit()
        Dim log As New clsLog
        log.Init("FenmeRel", m_Path, 0)
        log.Log("hello", "GlobalModule", clsLog._logLevelType.Err)
        log.Log("world", "ClientService")

        Dim lines As String() = File.ReadAllLines(m_Path)
        Assert.Equal(2, lines.Length)
        ' Expected line shape: timestamp to the millisecond, level, module with a colon, then the
        ' message.
        Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\.\d{3} Err GlobalModule: hello$", lines(0))
        ' A call without a level is expected to log as dbug.
        Assert.EndsWith("dbug ClientService: world", lines(1))
    End Sub

    <Fact>
    Public Sub TheFileStaysUnderTheSizeGivenToInit()
        Dim log As New clsLog
        log.Init("FenmeRel", m_Path, 500)
        For i As Integer = 1 To 50
            log.Log("message number " & i, "GlobalModule")
            ' Checked after every write: the file must never pass 500 bytes, yet the newest
            ' message must survive.
            Assert.True(New FileInfo(m_Path).Length <= 500)
        Next
        Assert.Contains("message number 50", File.ReadAllText(m_Path))
    End Sub

End Class
