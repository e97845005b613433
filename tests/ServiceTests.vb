Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32
Imports Xunit

' OnStart and OnStop as the service manager calls them, with registry values of the test's own.
Public Class ServiceTests

    ''' <summary>
    ''' Each test instance logs to its own file in the working folder.
    ''' </summary>
    Private ReadOnly m_Log As String = Path.Combine(Work, "ServiceLog-" & Guid.NewGuid().ToString("N") & ".txt")

    ' Starts the service with the test's registry values, as Change leaves them.
    Private Function Start(Optional ByVal Change As Action(Of RegistryKey) = Nothing) As FenmeRel.ClientService
        ' Every value is rewritten before each start, so one test's Change does not leak into the
        ' next test.
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Cypress")
            key.SetValue("FenmeRelLogFileName", m_Log)
            key.SetValue("FenmeRelPollingInterval", "100")
            key.SetValue("SMSServiceLogFileSize", "1000000")
            key.SetValue("SiteID", "34")
            key.SetValue("InternetEnabled", "True")
            key.SetValue("DCServiceRestart", "0")
            If Change IsNot Nothing Then Change(key)
        End Using
        Dim service As New FenmeRel.ClientService
        ' OnStart takes a string array, so Invoke gets it wrapped as the single argument.
        CallPrivate(service, "OnStart", New Object() {New String() {}})
        Return service
    End Function

    <Fact>
    Public Sub OnStartLogsTheValuesReadAndOnStopEndsThePollingThread()
        Dim service As FenmeRel.ClientService = Start()
        ' The private polling thread is taken before OnStop so the test can wait for it to end.
        Dim polling As Thread = CType(GetType(FenmeRel.ClientService).GetField("m_oPollingThread", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(service), Thread)
        CallPrivate(service, "OnStop", Nothing)

        ' Join returns False if the thread is still alive after ten seconds.
        Assert.True(polling.Join(10000))
        Dim log As String = File.ReadAllText(m_Log)
        ' Each value OnStart read from the registry, plus its own entry and exit lines, must
        ' appear in the log.
        For Each line As String In {"FenmeRel Version 1.0.0.0", "filePath=" & m_Log, "POLL_TIME=100", "FenmeRelLogFileSize = 1000000", "SiteID = 34", "OnStart()", "OnStop()"}
            Assert.Contains(line, log)
        Next
        Assert.Equal("34", FenmeRel.GlobalModule.SiteID)
    End Sub

    <Fact>
    Public Sub OnStartFailsWhenItCannotWriteItsLog()
        ' Reflection wraps what OnStart throws; the log folder named here is never created.
        Dim err As TargetInvocationException = Assert.Throws(Of TargetInvocationException)( _
            Function() Start(Sub(key) key.SetValue("FenmeRelLogFileName", Path.Combine(Work, "missing", "FenmeRelLog.txt"))))

        Assert.IsType(Of DirectoryNotFoundException)(err.InnerException)
    End Sub

    <Fact>
    Public Sub OnStartKeepsThePollingIntervalWhenTheRegistryHasNone()
        ' A known value set beforehand must survive a start whose registry lacks the interval.
        FenmeRel.GlobalModule.POLL_TIME = 5000

        CallPrivate(Start(Sub(key) key.DeleteValue("FenmeRelPollingInterval")), "OnStop", Nothing)

        Assert.Equal(5000L, FenmeRel.GlobalModule.POLL_TIME)
    End Sub

    <Fact>
    Public Sub CleanDiskAtStartDeletesOldLogFilesOnly()
        Dim web As String = Path.Combine(Work, "C:\Inetpub\wwwroot\log")
        Dim site As String = Path.Combine(Work, "C:\TALVITRALog")
        ' Ages in days: only the .txt files in the web log folder aged 8 days, and only the WGRDC
        ' and TALVITRAWeb files aged 31, are expected to go.
        Dim files As New Dictionary(Of String, Integer) From {
            {Path.Combine(web, "old.txt"), 8}, {Path.Combine(web, "recent.txt"), 6}, {Path.Combine(web, "old.log"), 8},
            {Path.Combine(site, "WGRDC1.txt"), 31}, {Path.Combine(site, "WGRDC2.txt"), 29},
            {Path.Combine(site, "TALVITRAWeb1.txt"), 31}, {Path.Combine(site, "TALVITRAWeb2.txt"), 29}, {Path.Combine(site, "Other.txt"), 31}}
        For Each f As KeyValuePair(Of String, Integer) In files
            File.WriteAllText(f.Key, "log")
            ' Backdates each file by its age so the cleanup sees it as that old.
            File.SetLastWriteTime(f.Key, Now.AddDays(-f.Value))
        Next

        CallPrivate(Start(), "OnStop", Nothing)

        ' Names of the files that survived the start.
        Dim kept As String() = files.Keys.Where(Function(f) File.Exists(f)).Select(Function(f) Path.GetFileName(f)).ToArray()
        Assert.Equal({"recent.txt", "old.log", "WGRDC2.txt", "TALVITRAWeb2.txt", "Other.txt"}, kept)
    End Sub

End Class
