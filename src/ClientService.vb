Imports System
Imports System.Configuration.Install
Imports System.Data.SqlClient
Imports System.IO
Imports System.ServiceProcess
Imports System.Threading
Imports System.Net
Imports System.Text
Imports Microsoft.VisualBasic.FileIO
''' <summary>
''' Windows service whose OnStart reads its settings from the registry, prunes log folders once, and
''' starts a background thread. That thread first pushes site, node and service status to the remote
''' web service until one upload succeeds. It then loops forever, pulling a command string on each
''' pass and dispatching it. A watchdog runs on every pass of both phases.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class ClientService
    Inherits System.ServiceProcess.ServiceBase

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New ClientService}

        ' ServiceBase.Run blocks until every service in the array has stopped, while the service
        ' control manager calls OnStart and OnStop on its own threads.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ServiceName = "CYMasterClientSVC"
    End Sub

    'Clean up any resources being used.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base Dispose runs even if disposing the designer
        ' components throws.
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#Region "Service operation functions"
    ' Set things in motion so your service can do its work.
    Private m_oPollingThread As New Thread(New ThreadStart(AddressOf PollProcess))
    ''' <summary>
    ''' Tag passed to every log call in this class except GetServiceStatus, which logs under
    ''' "GlobalModule" instead.
    ''' </summary>
    Private Const MODULE_NAME As String = "FenmeRel"
    ''' <summary>
    ''' When True, each web service client created in PollProcess and OnTimedEvent gets a new
    ''' WebProxy built from ProxyString.
    ''' </summary>
    Private Proxy As Boolean = False
    ''' <summary>
    ''' Used only when Proxy is True; it is passed to WebProxy with bypassOnLocal set to True, so
    ''' local addresses skip the proxy.
    ''' </summary>
    Private ProxyString As String = "http://203.0.113.17:8080"
    Private ProxyObject As IWebProxy
    ''' <summary>
    ''' Both counters are created at the start of PollProcess on the polling thread.
    ''' GetServiceStatus and BBWatchDog read them only after that point.
    ''' </summary>
    Private m_ProcessorCounter As PerformanceCounter
    Private m_ramCounter As PerformanceCounter
    ''' <summary>
    ''' Counts OnTimedEvent passes that got past the network check. Starting from 0, the first
    ''' status push happens on pass 21, because the counter reaches 20 only after twenty increments.
    ''' After a push it is reset to 0 and then incremented to 1, so later pushes come every 20
    ''' passes.
    ''' </summary>
    Private m_StatusCounter As Integer = 0
    ''' <summary>
    ''' Defaults to True and can be overridden from the registry. When False, PollProcess never
    ''' leaves its first loop, so commands are never fetched.
    ''' </summary>
    Private InternetEnabled As Boolean = True
    Protected Overrides Sub OnStart(ByVal args() As String)
        Try
            Dim filePath As String

            ' You need to create a FenmeRelLogFileName in HKEY_LOCAL_MACHINE\Software\Cypress for this service
            Dim logKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Cypress", False)
            ' GetValue returns Nothing for a missing value, and VB treats Nothing = "" as True, so
            ' both a missing and an empty value select the default path.
            filePath = logKey.GetValue("FenmeRelLogFileName")
            If filePath = "" Then
                filePath = "C:\Inetpub\wwwroot\log\FenmeRelLog.txt"
            End If

            ' The current POLL_TIME is passed as the default, so it stays unchanged when the value
            ' is absent. A registry value is converted implicitly to POLL_TIME's type.
            POLL_TIME = logKey.GetValue("FenmeRelPollingInterval", POLL_TIME)

            ' Falls back to the SMSServiceLogFileSize value when the service's own size value is
            ' absent. If both are missing, Nothing converts to 0.
            Dim logfileSize As Long = logKey.GetValue("FenmeRelLogFileSize", logKey.GetValue("SMSServiceLogFileSize"))
            SiteID = logKey.GetValue("SiteID")

            ' A missing value compares equal to "", so the default of True stays. CBool accepts
            ' "True"/"False" or numeric text, so for example "0" gives False.
            If logKey.GetValue("InternetEnabled") <> "" Then
                InternetEnabled = CBool(logKey.GetValue("InternetEnabled"))
            End If

            logKey.Close()

            ' The logger is initialised here, after all registry reads, so the Log calls that
            ' follow can use the path and size read above.
            _logData.Init(MODULE_NAME, filePath, logfileSize)
            _logData.Log("FenmeRel Version 1.0.0.0, 11/09/2007" & filePath, MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)


            _logData.Log("filePath=" & filePath, MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
            _logData.Log("POLL_TIME=" & POLL_TIME, MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
            _logData.Log("FenmeRelLogFileSize = " & logfileSize, MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
            _logData.Log("SiteID = " & SiteID, MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
            _logData.Log("OnStart()", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)

            ' Runs synchronously before the thread starts, so OnStart does not return until the
            ' log folders are pruned.
            CleanDisk()
            ' PollProcess then runs on its own thread, which lets OnStart return promptly to the
            ' service control manager.
            m_oPollingThread.Start()

        Catch ex As Exception
            ' Rethrowing after writing to the event log makes the service control manager record a
            ' failed start.
            _logData.WriteToEventLog(ex.Message, EventLogEntryType.Error)
            Throw
        End Try
    End Sub


    ' Stop this service.
    Protected Overrides Sub OnStop()


        _logData.Log("OnStop()", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)

        Try
            ' Abort raises ThreadAbortException inside PollProcess. The runtime re-raises that
            ' exception at the end of each catch block there, so the While loops cannot swallow
            ' it.
            m_oPollingThread.Abort()

        Catch ex As System.Threading.ThreadAbortException
            ' The logged text has the form "message;inner exception;stack trace", with each part
            ' included only when present.
            Dim ExceptionString As New System.Text.StringBuilder


            If ex.Message <> "" Then
                ExceptionString.Append(ex.Message & ";")
            End If

            If Not ex.InnerException Is Nothing Then
                ExceptionString.Append(ex.InnerException.ToString & ";")

            End If

            If Not ex.StackTrace Is Nothing Then
                ExceptionString.Append(ex.StackTrace.ToString)

            End If

            _logData.Log(ExceptionString.ToString, MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)

            _logData.WriteToEventLog(ex.Message, EventLogEntryType.Error)
            ' Clearing the field drops the reference to the aborted thread.
            m_oPollingThread = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Runs once per pass of both PollProcess loops. It restarts the data collector service on
    ''' request through a registry flag, then checks free memory, resetting IIS and finally
    ''' rebooting if memory stays low.
    ''' </summary>
    Private Sub BBWatchDog()
        ' Opened writable because the DCServiceRestart flag is written back as "0" after a
        ' restart.
        Dim settingsKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Cypress", True)
        ' Restart Data Collector service if DCServiceRestart is set
        Try

            Dim restartDCService As Boolean = False
            ' A missing value compares equal to "", so no restart happens unless the flag is
            ' present and CBool gives True.
            If settingsKey.GetValue("DCServiceRestart") <> "" Then
                restartDCService = CBool(settingsKey.GetValue("DCServiceRestart"))
            End If

            If restartDCService Then

                _logData.Log("Restart DataCollectorService", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)

                Dim dcService As System.ServiceProcess.ServiceController = _
                 New System.ServiceProcess.ServiceController()

                dcService.ServiceName = "DataCollectorService"

                ' A running or pending service is stopped, unless it is already stopping, then
                ' awaited for up to 60 seconds before being started. If it has not stopped by
                ' then, WaitForStatus throws a TimeoutException. That skips the Start call and the
                ' flag reset, and the exception reaches PollProcess's catch.
                If dcService.Status <> ServiceControllerStatus.Stopped Then
                    If dcService.Status <> ServiceControllerStatus.StopPending Then dcService.Stop()
                    dcService.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(60))
                    dcService.Start()
                ElseIf dcService.Status = ServiceControllerStatus.Stopped Then
                    dcService.Start()
                End If
                ' The flag is reset only after the restart calls return. A restart that throws
                ' leaves it set, so the restart is retried on the next pass.
                settingsKey.SetValue("DCServiceRestart", "0", Microsoft.Win32.RegistryValueKind.String)
                _logData.Log("Set DCServiceRestart=0", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
            End If

        Finally
            ' The key is closed even when the restart throws.
            settingsKey.Close()
        End Try

        If Not m_ramCounter Is Nothing Then
            ' The counter reports available memory in megabytes, so 200 here means 200 MB.
            Dim MemAvailable As Integer = CInt(m_ramCounter.NextValue)
            If MemAvailable < 200 Then
                _logData.Log("Memory available is too low. MemAvailable= " & MemAvailable & "MB. Call IISReset.", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
                ' Shell is called with Wait set to False, so it returns at once. The sleep of
                ' 100000 ms, which is 100 seconds and matches /TIMEOUT:100, gives the reset time
                ' to finish before memory is read again.
                Dim comstring As String = "cmd /c " & Chr(34) & "IISRESET /RESTART /REBOOTONERROR /TIMEOUT:100"

                ' Use Shell to run commands then continue.
                Shell(comstring, AppWinStyle.MinimizedFocus, False)
                Threading.Thread.Sleep(100000)
            End If
            ' Memory is re-read after the IIS reset. For example, 150 MB before the reset and 180
            ' MB after is still below 200, so the server is restarted.
            MemAvailable = CInt(m_ramCounter.NextValue)
            If MemAvailable < 200 Then
                _logData.Log("Memory available is too low. MemAvailable= " & MemAvailable & "MB. Reboot windows.", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
                RestartServer()
            End If

        End If


    End Sub
    ''' <summary>
    ''' Runs two phases on the polling thread. The first loop repeats until one complete upload of
    ''' site settings, node settings and service status succeeds. The second loop then runs the
    ''' watchdog and OnTimedEvent forever.
    ''' </summary>
    Private Sub PollProcess()
        _logData.Log("PollProcess()", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
        ' The counters are created on this thread before either loop starts, so BBWatchDog and
        ' GetServiceStatus always find them set.
        m_ProcessorCounter = New PerformanceCounter("Processor", "% Processor Time", "_Total")
        m_ramCounter = New System.Diagnostics.PerformanceCounter("Memory", "Available MBytes")
        While True
            Try
                ' Order within a pass is watchdog, disk cleanup, sleep, and only then gathering
                ' local settings.
                BBWatchDog()

                ' Clean Disk if necessary
                CleanDisk()

                ' POLL_TIME is passed to Thread.Sleep, so it is read as milliseconds.
                Thread.Sleep(POLL_TIME)

                'get local service settings from DB
                Dim oSiteResponse As String = GetSiteSetting()
                ' Called with empty strings for its last two arguments, while the CF command
                ' passes the command text and its parameter instead.
                Dim oNodeResponse As String = GetNodeSetting(SiteID, "", "")

                ' When InternetEnabled is False, the settings are still read on every pass but
                ' never sent, and the loop never exits.
                If InternetEnabled Then

                    Dim oTALVITRAService As FenmeRel.TALVITRAWebService.Service = New FenmeRel.TALVITRAWebService.Service

                    If Proxy = True Then

                        ' A new WebProxy is created on every pass when Proxy is True.
                        ProxyObject = New WebProxy(ProxyString, True)
                        oTALVITRAService.Proxy = ProxyObject
                    End If

                    _logData.Log("TALVITRAWebService.Service() created", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
                    _logData.Log("Connecting to TALVITRAWebService at " & oTALVITRAService.Url, MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)

                    'Send the local service settings to the global server
                    oTALVITRAService.SetSiteSettings(SiteID, oSiteResponse)
                    _logData.Log("SetSiteSettings() successful.", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)

                    oTALVITRAService.SetNodeSettings5(SiteID, "", oNodeResponse)
                    _logData.Log("SetNodeSettings5() successful.", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)


                    Dim oServiceStatusResponse As String = GetServiceStatus()
                    ' Service status is sent only when GetServiceStatus returned non-empty text.
                    ' An empty result still lets the loop exit.
                    If oServiceStatusResponse <> "" Then
                        oTALVITRAService.SetServiceStatus(SiteID, oServiceStatusResponse)
                    End If

                    ' Reached only after both settings uploads returned without throwing. Any
                    ' exception instead goes to the catch block, which sleeps another POLL_TIME. A
                    ' server that fails after the first sleep therefore gives, for example, 120
                    ' seconds between attempts when POLL_TIME is 60000.
                    Exit While
                End If

            Catch ex As Exception
                ' Same "message;inner;stack" log format as in OnStop.
                Dim ExceptionString As New System.Text.StringBuilder

                If ex.Message <> "" Then
                    ExceptionString.Append(ex.Message & ";")
                End If

                If Not ex.InnerException Is Nothing Then
                    ExceptionString.Append(ex.InnerException.ToString & ";")
                End If

                If Not ex.StackTrace Is Nothing Then
                    ExceptionString.Append(ex.StackTrace.ToString)
                End If

                _logData.Log(ExceptionString.ToString, MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)

                _logData.WriteToEventLog(ex.Message, EventLogEntryType.Error)

                Thread.Sleep(POLL_TIME)
            End Try
        End While

        ' Second phase. Disk cleanup is no longer run here, only the watchdog, the sleep and the
        ' command pass.
        While True
            Try
                BBWatchDog()

                Thread.Sleep(POLL_TIME)

                _logData.Log("Call OnTimedEvent()", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)

                OnTimedEvent()
            Catch ex As Exception
                Dim ExceptionString As New System.Text.StringBuilder

                If ex.Message <> "" Then
                    ExceptionString.Append(ex.Message & ";")
                End If

                If Not ex.InnerException Is Nothing Then
                    ExceptionString.Append(ex.InnerException.ToString & ";")
                End If

                If Not ex.StackTrace Is Nothing Then
                    ExceptionString.Append(ex.StackTrace.ToString)
                End If

                _logData.Log(ExceptionString.ToString, MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)

                _logData.WriteToEventLog(ex.Message, EventLogEntryType.Error)

                ' The extra sleep after a failure doubles the wait before the next pass.
                Thread.Sleep(POLL_TIME)
            End Try
        End While
    End Sub

    ''' <summary>
    ''' One command pass. It fetches the command string from the web service, runs each entry in
    ''' order, and every 20 passes pushes service status.
    ''' </summary>
    Private Sub OnTimedEvent()
        _logData.Log("Start OnTimedEvent()", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
        Dim oTALVITRAService As FenmeRel.TALVITRAWebService.Service = New FenmeRel.TALVITRAWebService.Service

        If Proxy = True Then

            ProxyObject = New WebProxy(ProxyString, True)
            oTALVITRAService.Proxy = ProxyObject
        End If

        ' When the network is unavailable, the method returns before m_StatusCounter is
        ' incremented, so only passes with a network count toward the status interval.
        If My.Computer.Network.IsAvailable Then

            _logData.Log("Network connection is OK", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)


        Else

            _logData.Log("Network connection is BAD. Try to Reconnect.", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)

            Exit Sub

        End If

        Try
            ' Entries are separated by ';' and each entry is split on '?'. Element 1 is the
            ' command code and element 2 is its parameter. For example "a?UR?30000" gives code
            ' "UR" and parameter "30000".
            Dim cmds As String = oTALVITRAService.GetCommand(SiteID, "")
            _logData.Log("GetCommand() = " & cmds, MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)

            If cmds <> "" Then
                Dim cmd As String() = cmds.Split(";"c)

                Dim i As Integer = 0
                For i = 0 To cmd.Length - 1

                    Dim CMDandParam As String() = cmd(i).Split("?"c)

                    ' An entry with no '?' ends the whole loop, not just that entry. A trailing
                    ' ';' therefore ends processing harmlessly, because its empty last entry has
                    ' one element.
                    If CMDandParam.Length > 1 Then
                        'Break if the parameters are not availaable
                        If CMDandParam(1) = "" Then
                            Exit For
                        Else
                            ' Codes are matched exactly and case-sensitively. NS, CF, TT, SD and
                            ' their numbered variants send no UpdateCommand here, unlike every
                            ' other code.
                            Select Case CMDandParam(1)
                                Case "NS"
                                    'NS command to set node status
                                    '<NodeID:integer>:compress:<Status:integer>
                                    _logData.Log("NS CMDandParam(2)=" & CMDandParam(2), MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
                                    If CMDandParam(2) = "" Then
                                        _logData.Log("OnTimeEvent()-Bad parameter" & cmd(i), MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
                                        Exit For
                                    Else
                                        'Set node Status
                                        Dim nodeparams As String() = CMDandParam(2).Split(","c)
                                        GetNodeStatus(SiteID, cmd(i), nodeparams(0), nodeparams(1), nodeparams(2))
                                    End If
                                Case "NS1"
                                    '<NodeID:integer>:compress:<Status:integer>
                                    _logData.Log("NS CMDandParam(2)=" & CMDandParam(2), MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
                                    If CMDandParam(2) = "" Then
                                        _logData.Log("OnTimeEvent()-Bad parameter" & cmd(i), MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
                                        Exit For
                                    Else
                                        'Set node Status
                                        Dim nodeparams As String() = CMDandParam(2).Split(","c)
                                        GetNodeStatus(SiteID, cmd(i), nodeparams(0), nodeparams(1), nodeparams(2))
                                    End If
                                Case "UR"
                                    'UR command to set update rate
                                    _logData.Log("UR CMDandParam(2)=" & CMDandParam(2), MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
                                    ' The parameter text is converted implicitly to POLL_TIME's
                                    ' type. "30000" changes every later sleep in PollProcess to 30
                                    ' seconds, while non-numeric text throws and ends the pass.
                                    POLL_TIME = CMDandParam(2)

                                    ' The full entry text is sent back to acknowledge that the
                                    ' command was handled.
                                    oTALVITRAService.UpdateCommand(SiteID, cmd(i))
                                Case "CF"
                                    'CF command to request current configuration
                                    _logData.Log("CF CMDandParam(2)=" & CMDandParam(2), MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
                                    GetNodeSetting(SiteID, cmd(i), CMDandParam(2))
                                Case "SR"
                                    'SR command to request current service status
                                    _logData.Log("SR CMDandParam(2)=" & CMDandParam(2), MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)

                                    ' Get General Setting
                                    Dim response As String = GetSiteSetting()

                                    oTALVITRAService.SetSiteSettings(SiteID, response)
                                    oTALVITRAService.UpdateCommand(SiteID, cmd(i))
                                Case "RB"
                                    'RB command to Restart the client PC
                                    _logData.Log("RB", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
                                    ' The acknowledgement is sent before RestartServer is called,
                                    ' while the service is still running.
                                    oTALVITRAService.UpdateCommand(SiteID, cmd(i))
                                    RestartServer()
                                Case "DL"
                                    'DL command - Delete Log Files
                                    _logData.Log("DL CMDandParam(2)=" & CMDandParam(2), MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)

                                    ' The parameter needs at least two comma-separated parts.
                                    Dim dlVal As String() = CMDandParam(2).Split(","c)

                                    DeleteLogFiles(dlVal(0), dlVal(1))
                                    oTALVITRAService.UpdateCommand(SiteID, cmd(i))
                                Case "RP"
                                    _logData.Log("RP CMDandParam(2)=" & CMDandParam(2), MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
                                    RestartProcess(CMDandParam(2))
                                    oTALVITRAService.UpdateCommand(SiteID, cmd(i))
                                Case "TT"
                                    '<NodeID:integer>:compress:<Status:integer>
                                    _logData.Log("TT CMDandParam(2)=" & CMDandParam(2), MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
                                    If CMDandParam(2) = "" Then
                                        _logData.Log("OnTimeEvent()-Bad parameter" & cmd(i), MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
                                        Exit For
                                    Else
                                        'Set Transaction Time
                                        Dim params As String() = CMDandParam(2).Split(","c)
                                        GetNodeData(SiteID, cmd(i), params(0), params(1), params(2))
                                    End If
                                Case "TT1"
                                    '<NodeID:integer>:compress:<Status:integer>
                                    _logData.Log("TT CMDandParam(2)=" & CMDandParam(2), MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
                                    If CMDandParam(2) = "" Then
                                        _logData.Log("OnTimeEvent()-Bad parameter" & cmd(i), MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
                                        Exit For
                                    Else
                                        'Set Transaction Time
                                        Dim params As String() = CMDandParam(2).Split(","c)
                                        GetNodeData(SiteID, cmd(i), params(0), params(1), params(2))
                                    End If
                                Case "TS"
                                    'TS command to transfer DB information
                                    _logData.Log("TS", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
                                    Dim sms As String = GetSMSRecipients()

                                    oTALVITRAService.SetSMSRecipients1(SiteID, sms)
                                    oTALVITRAService.UpdateCommand(SiteID, cmd(i))
                                Case "US"
                                    'US command to request TALVITRAWebservice
                                    _logData.Log("US", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
                                    UpgradeServer(SiteID, cmd(i))
                                    oTALVITRAService.UpdateCommand(SiteID, cmd(i))
                                Case "DF"
                                    'DF command
                                    _logData.Log("DF", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
                                    Browse(CMDandParam(2), FileExtensions.all, SiteID)
                                    oTALVITRAService.UpdateCommand(SiteID, cmd(i))
                                Case "SD"
                                    _logData.Log("TT CMDandParam(2)=" & CMDandParam(2), MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)

                                    ' The parameter needs at least three comma-separated parts.
                                    Dim params As String() = CMDandParam(2).Split(","c)
                                    GetServerDiagnosticData(SiteID, cmd(i), params(0), params(1), params(2))
                                Case "SD1"
                                    _logData.Log("TT CMDandParam(2)=" & CMDandParam(2), MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)

                                    Dim params As String() = CMDandParam(2).Split(","c)
                                    GetServerDiagnosticData(SiteID, cmd(i), params(0), params(1), params(2))
                                Case Else
                                    _logData.Log("cmd can't be processed by this site just close it", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
                                    ' Unknown codes are still acknowledged, so they are closed
                                    ' rather than left open.
                                    oTALVITRAService.UpdateCommand(SiteID, cmd(i))
                            End Select

                        End If
                    Else
                        Exit For
                    End If

                Next
            End If
            ' The status push is checked after all commands, so a pass that throws earlier skips
            ' it.
            If (m_StatusCounter >= 20) Then

                Dim oServiceStatusResponse As String = GetServiceStatus()

                If oServiceStatusResponse <> "" Then
                    oTALVITRAService.SetServiceStatus(SiteID, oServiceStatusResponse)
                End If
                m_StatusCounter = 0
            End If

            m_StatusCounter = m_StatusCounter + 1

        Catch ex As Exception
            ' Any exception ends the pass here. The remaining entries, the status push and the
            ' counter increment are all skipped, and PollProcess's own catch never sees it.
            _logData.LogException(ex, 0)
            Exit Sub

        End Try


        _logData.Log("End OnTimedEvent()", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)


    End Sub

    ''' <summary>
    ''' Prunes text logs in the web log folder and the TALVITRALog folder. Each failure is logged
    ''' and swallowed, and the return value is always -1.
    ''' </summary>
    Private Function CleanDisk() As Integer

        _logData.Log("Start CleanDisk()", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)

        'Check the Total Size of C:\Inetpub\wwwroot\log
        Try

            Dim di As System.IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo("C:\Inetpub\wwwroot\log")

            'if size is bigger than 1 GB delete Text log files.
            If DirSize(di) > 1000000000 Then

                ' Runs before the regular pass with 1 instead of 7 as its last argument.
                DeleteAllFiles("C:\Inetpub\wwwroot\log", "*.txt", 1)

            End If


            'Delete all Text log files more than 7 days old.
            DeleteAllFiles("C:\Inetpub\wwwroot\log", "*.txt", 7)

            'Delete Text Log more than 30 days old in TALVITRALog
            DeleteAllFiles("C:\TALVITRALog", "WGRDC*.txt", 30)

            'Delete Text Log more than 30 days old in TALVITRALog
            DeleteAllFiles("C:\TALVITRALog", "TALVITRAWeb*.txt", 30)


            _logData.Log("CleanDisk() successful.", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)

        Catch ex As Exception
            _logData.LogException(ex, 0)
        End Try
        _logData.Log("End CleanDisk()", MODULE_NAME, TextLogger.clsLog._logLevelType.dbug)
        Return -1

    End Function
    ''' <summary>
    ''' Recursively sums the lengths of files in the folder and every subfolder; an empty tree
    ''' returns 0. An access or missing-folder error propagates to the caller, which is CleanDisk's
    ''' catch.
    ''' </summary>
    Public Shared Function DirSize(ByVal dirInfo As DirectoryInfo) As Long

        Dim totalSize As Long = 0

        Dim FInfo As FileInfo

        For Each FInfo In dirInfo.GetFiles

            totalSize += FInfo.Length

        Next

        Dim SubDirectoryInfo As DirectoryInfo
        For Each SubDirectoryInfo In dirInfo.GetDirectories
            totalSize += DirSize(SubDirectoryInfo)
        Next

        Return totalSize

    End Function


    ''' <summary>
    ''' Builds "Name:Status;" pairs for six fixed service names, in the order GetServices returns
    ''' them, followed by CPU and memory readings. For example:
    ''' "W3SVC:Running;DataCollectorService:Stopped;CPU Usage:12%;Memory Available:850MB;".
    ''' </summary>
    Public Function GetServiceStatus() As String
        _logData.Log("Start GetServiceStatus()", "GlobalModule", TextLogger.clsLog._logLevelType.dbug)

        Dim allServices() As ServiceProcess.ServiceController = ServiceProcess.ServiceController.GetServices
        If allServices Is Nothing Then

            ' If there are no services, the caller gets an empty string, which PollProcess and
            ' OnTimedEvent both treat as nothing to send.
            Return ""
        End If

        Dim sb As New System.Text.StringBuilder
        Dim ServiceStatus As String

        Try


            For Each sc As ServiceProcess.ServiceController In allServices

                ' Reset for each service, so a status not matched below appends an empty status
                ' after the colon.
                ServiceStatus = String.Empty

                If sc Is Nothing Then
                    ' A Nothing entry returns "" for the whole result, dropping any pairs already
                    ' built and the CPU and memory readings.
                    Return ""
                End If

                If sc.Status = ServiceControllerStatus.ContinuePending Then
                    ServiceStatus = "ContinuePending;"

                ElseIf sc.Status = ServiceControllerStatus.Paused Then
                    ServiceStatus = "Paused;"

                ElseIf sc.Status = ServiceControllerStatus.PausePending Then
                    ServiceStatus = "PausePending;"

                ElseIf sc.Status = ServiceControllerStatus.Running Then
                    ServiceStatus = "Running;"

                ElseIf sc.Status = ServiceControllerStatus.StartPending Then
                    ServiceStatus = "StartPending;"

                ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                    ServiceStatus = "Stopped;"

                ElseIf sc.Status = ServiceControllerStatus.StopPending Then
                    ServiceStatus = "StopPending;"
                End If


                If sc.ServiceName = "MSSQL$SQLEXPRESS" Then
                    sb.Append(sc.ServiceName & ":" & ServiceStatus)
                ElseIf sc.ServiceName = "W3SVC" Then
                    sb.Append(sc.ServiceName & ":" & ServiceStatus)
                ElseIf sc.ServiceName = "DataCollectorService" Then
                    sb.Append(sc.ServiceName & ":" & ServiceStatus)
                ElseIf sc.ServiceName = "WGRSMSService" Then
                    sb.Append(sc.ServiceName & ":" & ServiceStatus)
                ElseIf sc.ServiceName = "IISADMIN" Then
                    sb.Append(sc.ServiceName & ":" & ServiceStatus)
                ElseIf sc.ServiceName = "ReportServer$SQLEXPRESS" Then
                    sb.Append(sc.ServiceName & ":" & ServiceStatus)
                End If


            Next

        Catch ex As Exception

            ' On an exception, the pairs appended so far are kept, and the CPU and memory readings
            ' are still added.
            _logData.Log(ex.Message, "GlobalModule", TextLogger.clsLog._logLevelType.Err)

        End Try

        ' NextValue for a rate counter compares against the previous sample, so the first reading
        ' on a new counter is 0.
        sb.Append("CPU Usage:" & CInt(m_ProcessorCounter.NextValue()) & "%;")
        sb.Append("Memory Available:" & CInt(m_ramCounter.NextValue()) & "MB;")


        _logData.Log("End GetServiceStatus()", "GlobalModule", TextLogger.clsLog._logLevelType.dbug)
        Return sb.ToString
    End Function

#End Region
End Class
