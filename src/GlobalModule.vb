Imports System.Text
Imports System.Data.SqlClient
Imports System.ServiceProcess
Imports System.IO
Imports Microsoft

''' <summary>
''' Exports monitoring data from a local SQL Server database to a remote web service, and carries
''' out maintenance commands on the host. Most export functions follow one path: pick a query by
''' whether a node filter was given, bind the node and time-range parameters, and read every row
''' into a StringBuilder in a fixed delimited layout. They then close the connection and only then
''' hand the text, or its UTF-8 bytes, to a service method with the site ID and server command,
''' returning 1, or 0 if the database step failed. The other members restart Windows services, run
''' batch files from a fixed install folder, prune old files, and move file contents to and from the
''' service during upgrades and browsing. Calls share only the logger, the connection string and the
''' public fields, and each database call opens its own connection.
''' </summary>
Module GlobalModule
    ''' <summary>
    ''' Logger used by every logging call in the module. Two-argument calls pass the module name as
    ''' the source, while some failure paths pass an info-level string and the exception level
    ''' instead.
    ''' </summary>
    Public _logData As New TextLogger.clsLog
    Public POLL_TIME As Long = 5 * 1000

    ''' <summary>
    ''' Uses Windows integrated security on the local SQL Express instance. Queries against the
    ''' node, reading, settings and diagnostic tables use three-part names under TALVITRAData, so
    ''' they reach that database whatever this initial catalog is.
    ''' </summary>
    Private ConnectionString As String = "data source=.\sqlexpress;initial " & _
                "catalog=wgrdata;integrated security=true"
    ''' <summary>
    ''' Module-level value. Functions below that take a SiteID parameter use the parameter, because
    ''' it shadows this field inside them.
    ''' </summary>
    Public SiteID As String

#Region "Supporting methods"
    ''' <summary>
    ''' Reads node status rows whose Timestamp falls between Param1 and Param2, newest first, and
    ''' sends them as one text block to SetNodeStatus3. Each record is a quoted timestamp and seven
    ''' comma-separated values ending in ';'. A database failure is logged and returns 0 before the
    ''' service is contacted, so no partial block is sent. The service call sits outside the Try, so
    ''' its exceptions go to the caller.
    ''' </summary>
    Public Function GetNodeStatus(ByVal SiteID As Integer, ByVal ServerCmd As String, ByVal NodeID As String, ByVal Param1 As String, _
        ByVal Param2 As String) As Integer

        _logData.Log("Start GetNodeStatus()", "GlobalModule")

        Dim sqlCon As SqlConnection
        Dim strQuery As String = ""
        ' NodeID is a String compared with the number 0, so VB converts it numerically. "0" picks
        ' the all-nodes query and any other number filters by node. A non-numeric value throws
        ' here, before the Try, and reaches the caller.
        If NodeID = 0 Then
            strQuery = "SELECT [TimeStamp],[NodeID],[BatteryStatus],[Errors],[Health1],[Health2],[Error2],[Error3] FROM [TALVITRAData].[dbo]." & _
           "[NodeStatus] where  Timestamp between @Param1 and @Param2 order by [Timestamp] DESC"
        Else
            strQuery = "SELECT [TimeStamp],[NodeID], [BatteryStatus],[Errors],[Health1],[Health2],[Error2],[Error3] FROM [TALVITRAData].[dbo]." & _
               "[NodeStatus] where NodeID = @NodeID and Timestamp between @Param1 and @Param2 order by [Timestamp] DESC"
        End If
        Dim Data As New StringBuilder

        sqlCon = Nothing

        Try
            sqlCon = New SqlConnection(ConnectionString)
            sqlCon.Open()

            Dim cmd As New SqlCommand(strQuery, sqlCon)
            ' @NodeID is bound even when the all-nodes query never references it. If(x, "") swaps
            ' Nothing for an empty string so every parameter carries a value. The time bounds go
            ' as strings, and SQL Server converts them against the Timestamp column.
            cmd.Parameters.AddWithValue("@NodeID", If(NodeID, ""))
            cmd.Parameters.AddWithValue("@Param1", If(Param1, ""))
            cmd.Parameters.AddWithValue("@Param2", If(Param2, ""))
            Dim rs As SqlDataReader

            rs = cmd.ExecuteReader()

            While rs.Read()
                ' Only the timestamp is quoted. A record for node 7 looks like
                ' 'ts',7,3,0,95,0,0,0; where the last three zeros may be DBNull columns replaced
                ' below. The timestamp text comes from the value's default string conversion, so
                ' its layout follows the current culture.
                Data.Append("'" & rs(0) & "'") 'timestamp
                Data.Append(",")
                Data.Append(rs(1)) 'NodeID
                Data.Append(",")
                Data.Append(rs(2)) 'BatteryStatus
                Data.Append(",")
                Data.Append(rs(3)) 'Errors
                Data.Append(",")
                Data.Append(rs(4)) 'Health1
                Data.Append(",")
                ' Health2, Error2 and Error3 turn DBNull into 0, which keeps every record at eight
                ' fields. The earlier columns are appended as read, and a DBNull there appends an
                ' empty string.
                If rs(5) Is DBNull.Value Then
                    Data.Append(0) 'Health2
                Else
                    Data.Append(rs(5))
                End If

                Data.Append(",")
                If rs(6) Is DBNull.Value Then
                    Data.Append(0) 'Error2
                Else
                    Data.Append(rs(6))
                End If

                Data.Append(",")
                If rs(7) Is DBNull.Value Then
                    Data.Append(0) 'Error3
                Else
                    Data.Append(rs(7))
                End If

                Data.Append(";")

            End While
            ' Closing the connection also closes the open reader. This runs only when every row
            ' was read.
            sqlCon.Close()

        Catch e As Exception

            ' On any failure, including one partway through the read, the partial text in Data is
            ' dropped, because the function returns before the service call.
            If Not (sqlCon Is Nothing) Then
                sqlCon.Close()
            End If

            _logData.Log(e.Message, CStr(TextLogger.clsLog._logLevelType.InfoLevel), TextLogger.clsLog._logLevelType.ExceptionLevel)
            Return 0

        End Try

        Dim objSvc As New TALVITRAWebService.Service

        ' Reached only after a complete read. An empty result still sends an empty string.
        objSvc.SetNodeStatus3(SiteID, ServerCmd, Data.ToString)
        _logData.Log("End GetNodeStatus()", "GlobalModule")
        Return 1


    End Function

    ''' <summary>
    ''' Sends the same rows as GetNodeStatus in a bulk layout: unquoted comma-separated fields, with
    ''' the site ID and a constant 1 added as columns and one record per line. The text goes as
    ''' UTF-8 bytes to SetNodeStatus2. Nullable columns are not replaced here, so a DBNull becomes
    ''' an empty field.
    ''' </summary>
    Public Function GetNodeStatus_BulkInsert(ByVal SiteID As Integer, ByVal ServerCmd As String, ByVal NodeID As String, ByVal Param1 As String, _
        ByVal Param2 As String) As Integer

        _logData.Log("Start GetNodeStatus()", "GlobalModule")
        Dim sqlCon As SqlConnection
        Dim strQuery As String = ""
        ' As in GetNodeStatus, the string NodeID is compared numerically with 0 outside the Try.
        If NodeID = 0 Then
            ' SiteID is an Integer joined into the SELECT as a constant column, so each row
            ' carries it. With SiteID 12 the text reads ...[NodeID],12, [BatteryStatus]... and
            ' every returned row has 12 in its third column.
            strQuery = "SELECT [TimeStamp],[NodeID]," & SiteID & ", [BatteryStatus],[Errors],[Health1],[Health2],1 as [index],[Error2],[Error3] FROM [TALVITRAData].[dbo]." & _
           "[NodeStatus] where  Timestamp between @Param1 and @Param2 order by [Timestamp] DESC"
        Else
            strQuery = "SELECT [TimeStamp],[NodeID]," & SiteID & ", [BatteryStatus],[Errors],[Health1],[Health2],1 as [index],[Error2],[Error3] FROM [TALVITRAData].[dbo]." & _
                   "[NodeStatus] where NodeID = @NodeID and Timestamp between @Param1 and @Param2 order by [Timestamp] DESC"
        End If

        Dim Data As New StringBuilder

        sqlCon = Nothing

        Try
            sqlCon = New SqlConnection(ConnectionString)
            sqlCon.Open()

            Dim cmd As New SqlCommand(strQuery, sqlCon)
            cmd.Parameters.AddWithValue("@NodeID", If(NodeID, ""))
            cmd.Parameters.AddWithValue("@Param1", If(Param1, ""))
            cmd.Parameters.AddWithValue("@Param2", If(Param2, ""))
            Dim rs As SqlDataReader

            rs = cmd.ExecuteReader()

            While rs.Read()
                ' Output order is timestamp, node, site, battery, errors, health1, health2, index,
                ' error2, error3, matching the SELECT list one to one.
                Data.Append(rs(0)) 'timestamp
                Data.Append(",")
                Data.Append(rs(1)) 'NodeID
                Data.Append(",")
                Data.Append(rs(2)) 'SiteID
                Data.Append(",")
                Data.Append(rs(3)) 'BatteryStatus
                Data.Append(",")
                Data.Append(rs(4)) 'Errors
                Data.Append(",")
                Data.Append(rs(5)) 'Health1
                Data.Append(",")
                Data.Append(rs(6)) 'Health2'
                Data.Append(",")
                Data.Append(rs(7)) 'index'
                Data.Append(",")
                Data.Append(rs(8)) 'Error2'
                Data.Append(",")
                Data.Append(rs(9)) 'Error3'
                ' Rows end with Environment.NewLine instead of ';', and the timestamp is not
                ' quoted.
                Data.Append(Environment.NewLine)
            End While
            sqlCon.Close()

        Catch e As Exception

            If Not (sqlCon Is Nothing) Then
                sqlCon.Close()
            End If
            _logData.Log(e.Message, CStr(TextLogger.clsLog._logLevelType.InfoLevel), TextLogger.clsLog._logLevelType.ExceptionLevel)
            Return 0

        End Try

        Dim objSvc As New TALVITRAWebService.Service

        Dim bytes() As Byte

        'convert data to byte array
        bytes = System.Text.Encoding.UTF8.GetBytes(Data.ToString)
        ' The whole text becomes one UTF-8 array. For an empty result this is a zero-length array,
        ' and it is still sent.
        objSvc.SetNodeStatus2(SiteID, ServerCmd, bytes)
        _logData.Log("End GetNodeStatus()", "GlobalModule")
        Return 1

    End Function

    ''' <summary>
    ''' Finds the installed service whose ServiceName equals the argument and restarts it. If no
    ''' service matches, nothing happens and the result is still 1. IISADMIN is handed to iisreset
    ''' instead. A running or pending service is stopped and restarted, and a stopped one is only
    ''' started. Errors during the restart are logged and give 0. The service list is fetched before
    ''' the Try, so a failure there reaches the caller.
    ''' </summary>
    Public Function RestartProcess(ByVal ServiceName As String) As Integer
        'restart any process hange
        _logData.Log("Start RestartProcess()", "GlobalModule")
        Dim SvcCtrlers() As ServiceController

        SvcCtrlers = ServiceController.GetServices()

        Dim SvcCtrl As ServiceController

        Try
            For Each SvcCtrl In SvcCtrlers

                If SvcCtrl.ServiceName = ServiceName Then

                    _logData.Log("Restart " & ServiceName, "GlobalModule")

                    ' For IISADMIN, iisreset restarts the IIS services itself. Shell launches cmd
                    ' and returns at once, so 1 is returned without waiting for the reset or
                    ' checking its outcome.
                    If SvcCtrl.ServiceName = "IISADMIN" Then

                        ' /TIMEOUT:100 gives the stop step 100 seconds, and /REBOOTONERROR reboots
                        ' the machine if the reset fails.
                        Dim cmd_IISReset As String = "cmd /c " & """IISRESET /RESTART /REBOOTONERROR /TIMEOUT:100"

                        Call Shell(cmd_IISReset, AppWinStyle.MinimizedFocus)
                        Exit For
                    End If

                    If SvcCtrl.Status <> ServiceControllerStatus.Stopped Then
                        ' A service already in StopPending is not told to stop again; it is only
                        ' waited on.
                        If SvcCtrl.Status <> ServiceControllerStatus.StopPending Then SvcCtrl.Stop()
                        ' If the service is not Stopped within 60 seconds, WaitForStatus throws a
                        ' timeout exception. The Catch logs it and returns 0, and Start is never
                        ' called.
                        SvcCtrl.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(60))
                        SvcCtrl.Start()
                        Exit For
                    End If

                    ' Only a service found Stopped reaches this check, because the branch above
                    ' leaves the loop for every other status.
                    If SvcCtrl.Status = ServiceControllerStatus.Stopped Then
                        SvcCtrl.Start()
                        Exit For
                    End If

                End If

            Next
        Catch e As Exception

            _logData.Log(e.Message, "GlobalModule")
            Return 0
        End Try


        _logData.Log("End RestartProcess()", "GlobalModule")
        Return 1

    End Function

    ''' <summary>
    ''' Reads node settings, either all rows (NodeID empty) or one node, and returns them as one
    ''' text block. When ServerCmd is non-empty the same text also goes to SetNodeSettings6. Here
    ''' NodeID is compared with "" rather than 0. A database error returns "" without contacting the
    ''' service.
    ''' </summary>
    Public Function GetNodeSetting(ByVal SiteID As Integer, _
                                   ByVal ServerCmd As String, _
                                   ByVal NodeID As String) As String

        _logData.Log("Start GetNodeSetting()", "GlobalModule")

        Dim sqlCon As SqlConnection
        Dim strQuery As String = ""

        If NodeID = "" Then
            'Notes: DeviceType lists as ReadingType
            strQuery = "SELECT [NodeID],[Description],[SampleRateSec],[Units]," & _
            "[MinValue],[MaxValue],[LCL],[UCL],[SMSAlarm],[LCL_Tripped]," & _
            "[UCL_Tripped],[Excursion_Limit],[DeviceID],[Precision]," & _
            "[NodeDetail],[NodeConfigDetail],[DeviceType],[IPAddress]," & _
            "[DeviceDetail],[APMACAddress] FROM [TALVITRAData].[dbo]." & _
            "[NodeSettings]"
        Else
            strQuery = "SELECT [NodeID],[Description],[SampleRateSec],[Units]," & _
            "[MinValue],[MaxValue],[LCL],[UCL],[SMSAlarm],[LCL_Tripped]," & _
            "[UCL_Tripped],[Excursion_Limit],[DeviceID],[Precision]," & _
            "[NodeDetail],[NodeConfigDetail],[DeviceType],[IPAddress]," & _
            "[DeviceDetail],[APMACAddress] FROM [TALVITRAData].[dbo]." & _
                "[NodeSettings] where NodeID=@NodeID"
        End If
        Dim Data As New StringBuilder

        sqlCon = Nothing

        Try
            sqlCon = New SqlConnection(ConnectionString)
            sqlCon.Open()

            Dim cmd As New SqlCommand(strQuery, sqlCon)
            ' @NodeID is bound only for the filtered query, the only one that uses it.
            If NodeID <> "" Then
                cmd.Parameters.AddWithValue("@NodeID", NodeID)
            End If
            Dim rs As SqlDataReader

            rs = cmd.ExecuteReader()
            Dim nodeDes As String = ""


            ' Fields are separated by '?', text fields are wrapped in single quotes, and each
            ' record ends with ';'. A record starts like 7?'Tank A'?60?'C'?0?100?... Only the
            ' description passes through ReplaceSpecialChars, which removes these delimiters from
            ' it; the other text columns are appended as read.
            While rs.Read()
                Data.Append(rs(0))
                nodeDes = ReplaceSpecialChars(rs(1).ToString) 'Node Description
                Data.Append("?'")
                Data.Append(nodeDes)
                Data.Append("'?")
                Data.Append(rs(2)) 'SampleRateSec
                Data.Append("?'")
                Data.Append(rs(3)) 'Units
                Data.Append("'?")
                Data.Append(rs(4)) 'MinValue
                Data.Append("?")
                Data.Append(rs(5)) 'MaxValue
                Data.Append("?")
                Data.Append(rs(6)) 'LCL
                Data.Append("?")
                Data.Append(rs(7)) 'UCL
                Data.Append("?")
                ' If these flag columns come back as Booleans, CInt gives -1 for True and Math.Abs
                ' turns it into 1, so the flags go out as 0 or 1. A DBNull here makes CInt throw,
                ' which ends the read and returns "".
                Data.Append(Math.Abs(CInt(rs(8)))) 'SMSAlarm
                Data.Append("?")
                Data.Append(Math.Abs(CInt(rs(9)))) 'LCL_Tripped
                Data.Append("?")
                Data.Append(Math.Abs(CInt(rs(10)))) 'UCL_Tripped
                Data.Append("?")
                Data.Append(rs(11)) 'ExcursionDuration
                Data.Append("?")
                ' A missing DeviceID falls back to the row's NodeID, so the field is never empty.
                If rs(12) Is DBNull.Value Then
                    Data.Append(rs(0)) 'DeviceID
                Else
                    Data.Append(rs(12)) 'DeviceID
                End If
                Data.Append("?")
                ' From here on, null columns are written as the text NULL. Precision and
                ' APMACAddress are unquoted, while NodeDetail through DeviceDetail are quoted, so
                ' a null detail becomes 'NULL' in quotes.
                If rs(13) Is DBNull.Value Then
                    Data.Append("NULL") 'Precision
                Else
                    Data.Append(rs(13)) 'Precision
                End If

                Data.Append("?'")
                If rs(14) Is DBNull.Value Then
                    Data.Append("NULL") 'NodeDetail
                Else
                    Data.Append(rs(14)) 'NodeDetail
                End If

                Data.Append("'?'")
                If rs(15) Is DBNull.Value Then
                    Data.Append("NULL") 'NodeConfigDetail
                Else
                    Data.Append(rs(15)) 'NodeConfigDetail
                End If

                Data.Append("'?'")
                If rs(16) Is DBNull.Value Then
                    Data.Append("NULL") 'DeviceType
                Else
                    Data.Append(rs(16)) 'DeviceType
                End If

                Data.Append("'?'")
                If rs(17) Is DBNull.Value Then
                    Data.Append("NULL") 'IPAddress
                Else
                    Data.Append(rs(17)) 'IPAddress
                End If

                Data.Append("'?'")
                If rs(18) Is DBNull.Value Then
                    Data.Append("NULL") 'DeviceDetail
                Else
                    Data.Append(rs(18)) 'DeviceDetail
                End If

                ' This closes the quote around DeviceDetail. APMACAddress follows unquoted, just
                ' before the ';' that ends the record.
                Data.Append("'?")
                If rs(19) Is DBNull.Value Then
                    Data.Append("NULL") 'APMACAddress
                Else
                    Data.Append(rs(19)) 'APMacaddress
                End If

                Data.Append(";")

            End While
            sqlCon.Close()

        Catch e As Exception

            If Not (sqlCon Is Nothing) Then
                sqlCon.Close()
            End If
            _logData.Log(e.Message, "GlobalModule")
            Return ""

        End Try

        ' An empty ServerCmd makes this a read-only call that just returns the text.
        If Not ServerCmd = "" Then
            Dim objSvc As New TALVITRAWebService.Service

            objSvc.SetNodeSettings6(SiteID, ServerCmd, Data.ToString)
        End If

        _logData.Log("End GetNodeSetting()", "GlobalModule")
        Return Data.ToString
    End Function

    ''' <summary>
    ''' Replaces the characters the export layouts use as delimiters: ' and ? become -, and ;
    ''' becomes :. For example, "Tank's lid; #2?" becomes "Tank-s lid: #2-". The Contains checks
    ''' only skip a Replace when nothing matches; the result is the same either way. Callers pass
    ''' rs(...).ToString, which gives "" for DBNull, so the input is never Nothing there.
    ''' </summary>
    Private Function ReplaceSpecialChars(ByVal str1 As String) As String

        'remove single quotes
        Dim strvalue As String = str1

        If str1.Contains("'") Then
            strvalue = str1.Replace("'", "-")
        End If

        'remove ?
        str1 = strvalue
        If str1.Contains("?") Then
            strvalue = str1.Replace("?", "-")
        End If

        'remove ;
        str1 = strvalue
        If str1.Contains(";") Then
            strvalue = str1.Replace(";", ":")
        End If

        Return strvalue

    End Function

    ''' <summary>
    ''' Sends readings in the bulk layout: index, timestamp, site ID literal, node and data,
    ''' comma-separated with one row per line, as UTF-8 bytes to SetNodeData1. NodeID is an Integer
    ''' here, and 0 selects all nodes. The query has no ORDER BY, so rows come in whatever order the
    ''' server returns. With SiteID 12 a line reads like 1532,ts,12,7,21.5.
    ''' </summary>
    Public Function GetNodeData_BulkInsert(ByVal SiteID As Integer, ByVal ServerCmd As String, ByVal NodeID As Integer, ByVal Param1 As String, _
        ByVal Param2 As String) As Integer

        _logData.Log("Start GetNodeData()", "GlobalModule")
        Dim sqlCon As SqlConnection
        Dim strQuery As String = ""
        If NodeID = 0 Then
            strQuery = "SELECT [index],[Timestamp]," & SiteID & ",[NodeID],[data] FROM [TALVITRAData].[dbo]." & _
            "[Readings] where Timestamp between @Param1 and @Param2"
        Else
            strQuery = "SELECT [index],[Timestamp]," & SiteID & ",[NodeID],[data] FROM [TALVITRAData].[dbo]." & _
                   "[Readings] where Timestamp between @Param1 and @Param2 and NodeID=@NodeID"
        End If

        Dim Data As New StringBuilder
        Dim bytes() As Byte

        sqlCon = Nothing

        Try
            sqlCon = New SqlConnection(ConnectionString)
            sqlCon.Open()

            Dim cmd As New SqlCommand(strQuery, sqlCon)
            ' Bound as an integer parameter even for the all-nodes query, which ignores it.
            cmd.Parameters.AddWithValue("@NodeID", NodeID)
            cmd.Parameters.AddWithValue("@Param1", If(Param1, ""))
            cmd.Parameters.AddWithValue("@Param2", If(Param2, ""))
            Dim rs As SqlDataReader

            rs = cmd.ExecuteReader()

            While rs.Read()
                Data.Append(rs(0))
                Data.Append(",")
                Data.Append(rs(1))
                Data.Append(",")
                Data.Append(rs(2))
                Data.Append(",")
                Data.Append(rs(3))
                Data.Append(",")
                Data.Append(rs(4))
                Data.Append(Environment.NewLine)
            End While
            sqlCon.Close()

        Catch e As Exception

            If Not (sqlCon Is Nothing) Then
                sqlCon.Close()
            End If
            _logData.Log(e.Message, "GlobalModule")
            Return 0

        End Try

        Dim objSvc As New TALVITRAWebService.Service
        'convert data to byte array
        bytes = System.Text.Encoding.UTF8.GetBytes(Data.ToString)
        objSvc.SetNodeData1(SiteID, ServerCmd, bytes)
        _logData.Log("End GetNodeData()", "GlobalModule")
        Return 1

    End Function


    ''' <summary>
    ''' Sends readings as records of quoted timestamp, node and data ending in ';' to SetNodeData3,
    ''' then runs GetWTRNodeData with the same arguments. The second call's result is ignored, so
    ''' this returns 1 whenever the first upload went through. If SetNodeData3 throws, the second
    ''' call is skipped and the exception reaches the caller.
    ''' </summary>
    Public Function GetNodeData(ByVal SiteID As Integer, ByVal ServerCmd As String, ByVal NodeID As Integer, ByVal Param1 As String, _
        ByVal Param2 As String) As Integer

        _logData.Log("Start GetNodeData()", "GlobalModule")
        Dim sqlCon As SqlConnection
        Dim strQuery As String = ""
        If NodeID = 0 Then
            strQuery = "SELECT [Timestamp],[NodeID],[data] FROM [TALVITRAData].[dbo]." & _
            "[Readings] where Timestamp between @Param1 and @Param2"
        Else
            strQuery = "SELECT [Timestamp],[NodeID],[data] FROM [TALVITRAData].[dbo]." & _
                   "[Readings] where Timestamp between @Param1 and @Param2 and NodeID=@NodeID"
        End If

        Dim Data As New StringBuilder

        sqlCon = Nothing

        Try
            sqlCon = New SqlConnection(ConnectionString)
            sqlCon.Open()

            Dim cmd As New SqlCommand(strQuery, sqlCon)
            cmd.Parameters.AddWithValue("@NodeID", NodeID)
            cmd.Parameters.AddWithValue("@Param1", If(Param1, ""))
            cmd.Parameters.AddWithValue("@Param2", If(Param2, ""))
            Dim rs As SqlDataReader

            rs = cmd.ExecuteReader()

            While rs.Read()
                Data.Append("'" & rs(0) & "'")
                Data.Append(",")
                Data.Append(rs(1))
                Data.Append(",")
                Data.Append(rs(2))
                Data.Append(";")
            End While
            sqlCon.Close()

        Catch e As Exception

            If Not (sqlCon Is Nothing) Then
                sqlCon.Close()
            End If
            _logData.Log(e.Message, "GlobalModule")
            Return 0

        End Try

        Dim objSvc As New TALVITRAWebService.Service
        objSvc.SetNodeData3(SiteID, ServerCmd, Data.ToString)
        _logData.Log("End GetNodeData()", "GlobalModule")

        ' Runs after the main upload. A missing WTRReadings table or a failure there leaves the
        ' main upload in place and does not change the return value.
        GetWTRNodeData(SiteID, ServerCmd, NodeID, Param1, Param2)

        Return 1

    End Function

    ''' <summary>
    ''' Exports the five-reading table in the quoted-timestamp, ';'-terminated layout, e.g.
    ''' 'ts',7,1.2,3.4,5.6,7.8,9.0; and sends it to SetWTRNodeData. It returns 0 before reaching the
    ''' service if the table check fails or the query fails.
    ''' </summary>
    Public Function GetWTRNodeData(ByVal SiteID As Integer, ByVal ServerCmd As String, ByVal NodeID As Integer, ByVal Param1 As String, _
       ByVal Param2 As String) As Integer

        _logData.Log("Start GetWTRNodeData()", "GlobalModule")
        ' IsWTRReadingsTableExist also returns False when its own query fails, so a database
        ' outage ends this function here with 0 as well.
        If IsWTRReadingsTableExist() = False Then
            Return 0
        End If
        Dim sqlCon As SqlConnection
        Dim strQuery As String = ""
        If NodeID = 0 Then
            strQuery = "SELECT [Timestamp],[NodeID],Reading1,Reading2," & _
                       "Reading3,Reading4,Reading5 FROM [TALVITRAData].[dbo]." & _
            "[WTRReadings] where Timestamp between @Param1 and @Param2"
        Else
            strQuery = "SELECT [Timestamp],[NodeID],Reading1,Reading2," & _
                       "Reading3,Reading4,Reading5 FROM [TALVITRAData].[dbo]." & _
                   "[WTRReadings] where Timestamp between @Param1 and @Param2 and NodeID=@NodeID"
        End If

        Dim Data As New StringBuilder

        sqlCon = Nothing

        Try
            sqlCon = New SqlConnection(ConnectionString)
            sqlCon.Open()

            Dim cmd As New SqlCommand(strQuery, sqlCon)
            cmd.Parameters.AddWithValue("@NodeID", NodeID)
            cmd.Parameters.AddWithValue("@Param1", If(Param1, ""))
            cmd.Parameters.AddWithValue("@Param2", If(Param2, ""))
            Dim rs As SqlDataReader

            rs = cmd.ExecuteReader()

            While rs.Read()
                Data.Append("'" & rs(0) & "'")
                Data.Append(",")
                Data.Append(rs(1))
                Data.Append(",")
                Data.Append(rs(2))
                Data.Append(",")
                Data.Append(rs(3))
                Data.Append(",")
                Data.Append(rs(4))
                Data.Append(",")
                Data.Append(rs(5))
                Data.Append(",")
                Data.Append(rs(6))
                Data.Append(";")
            End While
            sqlCon.Close()

        Catch e As Exception

            If Not (sqlCon Is Nothing) Then
                sqlCon.Close()
            End If
            _logData.Log(e.Message, "GlobalModule")
            Return 0

        End Try

        Dim objSvc As New TALVITRAWebService.Service
        objSvc.SetWTRNodeData(SiteID, ServerCmd, Data.ToString)
        _logData.Log("End GetWTRNodeData()", "GlobalModule")

        Return 1

    End Function

    ''' <summary>
    ''' Returns True if the catalog query yields a row named WTRReadings and False if it yields
    ''' none. Errors are logged and also give False, so callers cannot tell a missing table from a
    ''' failed check.
    ''' </summary>
    Public Function IsWTRReadingsTableExist() As Boolean
        _logData.Log("Start IsWTRReadingsTableExist()", "GlobalModule")
        Dim sqlCon As SqlConnection
        Dim strQuery As String = ""

        strQuery = "SELECT name FROM sys.Tables WHERE name = N'WTRReadings'"

        Dim Data As New StringBuilder

        sqlCon = Nothing

        Dim returnValue As Boolean = False

        Try
            sqlCon = New SqlConnection(ConnectionString)
            sqlCon.Open()

            Dim cmd As New SqlCommand(strQuery, sqlCon)
            Dim rs As SqlDataReader

            rs = cmd.ExecuteReader()

            While rs.Read()
                ' The WHERE clause already limits the result to that name, so any returned row
                ' sets True. The comparison is late-bound on the Object value.
                If rs(0) = "WTRReadings" Then

                    returnValue = True

                End If
            End While
            sqlCon.Close()

        Catch e As Exception

            If Not (sqlCon Is Nothing) Then
                sqlCon.Close()
            End If
            _logData.Log("IsWTRReadingsTableExist() -" & e.Message, CStr(TextLogger.clsLog._logLevelType.InfoLevel), TextLogger.clsLog._logLevelType.ExceptionLevel)

        End Try

        _logData.Log("End IsWTRReadingsTableExist()", "GlobalModule")

        Return returnValue

    End Function


    ''' <summary>
    ''' Each site settings row becomes 'name','phone','port',MaxNodes; with only the last field
    ''' unquoted. On an error the text built so far is returned, which may be partial or empty.
    ''' Nothing is sent to the service from here.
    ''' </summary>
    Public Function GetSiteSetting() As String
        'Purpose:  This function gets site settings and download to server.
        'Returns:  String data

        _logData.Log("Start GetSiteSetting()", "GlobalModule")
        Dim strQuery As String = "SELECT [SiteName],[Modem_PhoneNum],[COMPort]," & _
            "[MaxNodes] FROM [TALVITRAData].[dbo]." & _
            "[SiteSettings]"

        Dim Data As New StringBuilder

        Dim sqlCon As SqlConnection = Nothing

        Try
            sqlCon = New SqlConnection(ConnectionString)
            sqlCon.Open()

            Dim cmd As New SqlCommand(strQuery, sqlCon)
            Dim rs As SqlDataReader

            rs = cmd.ExecuteReader()

            While rs.Read()
                Data.Append("'")
                Data.Append(rs(0))
                Data.Append("','")
                Data.Append(rs(1))
                Data.Append("','")
                Data.Append(rs(2))
                Data.Append("',")
                Data.Append(rs(3))
                Data.Append(";")
            End While
            sqlCon.Close()

        Catch e As Exception

            If Not (sqlCon Is Nothing) Then
                sqlCon.Close()
            End If
            _logData.Log(e.Message, "GlobalModule")

        End Try


        _logData.Log("End GetSiteSetting()", "GlobalModule")
        Return Data.ToString
    End Function

    ''' <summary>
    ''' Each recipient row becomes 'phone','description','email'; with the description passed
    ''' through ReplaceSpecialChars; phone and email are appended as read. On an error the text
    ''' built so far is returned.
    ''' </summary>
    Public Function GetSMSRecipients() As String
        'Purpose:  This function download SMS recipient to server
        'Returns: String data
        _logData.Log("Start GetSMSRecipients()", "GlobalModule")

        Dim strQuery As String = "SELECT [PhoneNum],[Description],[Email] FROM [TALVITRAData].[dbo]." & _
            "[SMSRecipients]"

        Dim Data As New StringBuilder

        Dim sqlCon As SqlConnection = Nothing

        Try
            sqlCon = New SqlConnection(ConnectionString)
            sqlCon.Open()

            Dim cmd As New SqlCommand(strQuery, sqlCon)
            Dim rs As SqlDataReader

            rs = cmd.ExecuteReader()

            While rs.Read()
                Data.Append("'")
                Data.Append(rs(0))
                Data.Append("','")
                Data.Append(ReplaceSpecialChars(rs(1).ToString)) 'Description
                Data.Append("','")
                Data.Append(rs(2))
                Data.Append("';")
            End While
            sqlCon.Close()

        Catch e As Exception

            If Not (sqlCon Is Nothing) Then
                sqlCon.Close()
            End If
            _logData.Log(e.Message, _
                         CStr(TextLogger.clsLog._logLevelType.InfoLevel), _
                         TextLogger.clsLog._logLevelType.ExceptionLevel)

        End Try


        _logData.Log("End GetSMSRecipients()", "GlobalModule")

        Return Data.ToString

    End Function

    ''' <summary>
    ''' Runs the reconnect batch file from the fixed install folder and blocks until it exits, with
    ''' no time limit. Nothing here catches errors, so a failure to start the file goes to the
    ''' caller.
    ''' </summary>
    Public Sub ReconnectNetwork()
        'reconnect internetwork
        _logData.Log("Start ReconnectNetwork()", "GlobalModule")

        Dim p As New Process
        Dim strpath As String = "C:\Program Files\Fabrikam Sensors"

        p.StartInfo.WorkingDirectory = strpath

        p.StartInfo.FileName = "Restart3GWatcher.bat"
        p.StartInfo.CreateNoWindow = False

        p.Start()
        p.WaitForExit()


        _logData.Log("End ReconnectNetwork()", "GlobalModule")
    End Sub


    ''' <summary>
    ''' Same pattern as ReconnectNetwork, using RestartServer.bat. It waits for the batch file to
    ''' exit and writes no end log entry.
    ''' </summary>
    Public Sub RestartServer()
        _logData.Log("Start RestartServer()", "GlobalModule")

        Dim p As New Process
        Dim strpath As String = "C:\Program Files\Fabrikam Sensors"

        p.StartInfo.WorkingDirectory = strpath

        p.StartInfo.FileName = "RestartServer.bat"
        p.StartInfo.CreateNoWindow = False

        p.Start()
        p.WaitForExit()
    End Sub

#End Region
    ''' <summary>
    ''' Passes StartDate and EndDate to DeleteLogFile.bat as two space-separated arguments, so a
    ''' value containing a space arrives as extra arguments. It blocks until the batch file exits.
    ''' </summary>
    Public Sub DeleteLogFiles(ByVal StartDate As String, ByVal EndDate As String)
        'Call Delete log filews service
        'Param: StartDate
        '       EndDate  -  format (Jan_06_2009)
        _logData.Log("Start RestartServer()", "GlobalModule")

        Dim p As New Process
        Dim strpath As String = "C:\Program Files\Fabrikam Sensors"

        p.StartInfo.WorkingDirectory = strpath

        p.StartInfo.FileName = "DeleteLogFile.bat"
        p.StartInfo.Arguments = StartDate & " " & EndDate
        p.StartInfo.CreateNoWindow = False

        p.Start()
        p.WaitForExit()
    End Sub

    ''' <summary>
    ''' Deletes files directly in FolderSpec, not its subfolders, that match SearchPattern and whose
    ''' FileDateTime is NumofDays or more days before Now. With NumofDays 30, a file last written 45
    ''' days ago is deleted and one from 10 days ago is kept; 0 deletes every match. SearchPattern
    ''' goes to GetFiles unchanged, so matching by extension needs a wildcard such as *.txt. A
    ''' missing folder still returns True, and a failed Delete throws to the caller.
    ''' </summary>
    Public Function DeleteAllFiles(ByVal FolderSpec As String, ByVal SearchPattern As String, ByVal NumofDays As Integer) As Boolean
        'Purpose: clean up files older than numofdays
        'Params:  FolderSpec - c:\backupfiles
        '         SearchPattern - .txt
        '         NumofDays - 30 => delete files more than 30 days

        If My.Computer.FileSystem.DirectoryExists(FolderSpec) Then

            Dim DirInfo As IO.DirectoryInfo
            Dim FileInfo As IO.FileInfo

            DirInfo = My.Computer.FileSystem.GetDirectoryInfo(FolderSpec)

            For Each FileInfo In DirInfo.GetFiles(SearchPattern)
                If DateDiff("d", FileDateTime(FileInfo.FullName), Now) >= NumofDays Then
                    FileInfo.Delete()
                End If
            Next

        End If

        Return True
    End Function


#Region "Site Server Upgrade"
    'Date: 2/18/2010
    'Purpose: Update site server

    Private Sub UpdateWEBFilesFromCentral()

        ' Asks the service for every file under the web app upgrade folder and writes each one to
        ' its own FileLocation and Name, logging failed saves and carrying on. The whole upgrade
        ' folder is then copied over the web root with overwrite, so only files whose FileLocation
        ' lies inside that folder reach the web root. Any exception ends the method with a log
        ' entry, and the proxy is disposed in Finally.
        Dim objSvrUpgrade As New TALVITRAWebService.Service

        Try

            Dim fileInfo() As TALVITRAWebService.FileInformation
            fileInfo = objSvrUpgrade.Browse("C:\hosting\webhost4life\member\siteaccount1\ServerUpgrade\TALVITRAWebApp", TALVITRAWebService.FileExtensions.all)

            For i As Integer = 0 To fileInfo.Length - 1

                If fileInfo.Length = 0 Then Exit Sub

                Dim objFile As TALVITRAWebService.FileInformation

                objFile = fileInfo(i)

                If SaveFile(objFile.FileLocation, _
                              objFile.Name, _
                            objFile.FileContent) = True Then
                    _logData.Log("File saved sucessfull at " & objFile.FileLocation & "\" & objFile.Name, "GlobalModule")
                Else
                    _logData.Log("Save file failure!", "GlobalModule")
                End If

                objFile = Nothing

            Next

            My.Computer.FileSystem.CopyDirectory("C:\hosting\webhost4life\member\siteaccount1\ServerUpgrade\TALVITRAWebApp", "C:\inetpub\wwwroot", True)

        Catch e As Exception

            _logData.Log(e.Message, "GlobalModule")
        Finally
            objSvrUpgrade.Dispose()

        End Try

    End Sub

    Private Sub UpdateServiceFilesFromCentral()

        ' Same download loop for the services upgrade folder, but with no copy step: files stay
        ' wherever their FileLocation points.
        Dim objSvrUpgrade As New TALVITRAWebService.Service

        Try

            Dim fileInfo() As TALVITRAWebService.FileInformation
            fileInfo = objSvrUpgrade.Browse("C:\hosting\webhost4life\member\siteaccount1\ServerUpgrade\Services", TALVITRAWebService.FileExtensions.all)

            For i As Integer = 0 To fileInfo.Length - 1

                If fileInfo.Length = 0 Then Exit Sub

                Dim objFile As TALVITRAWebService.FileInformation

                objFile = fileInfo(i)

                If SaveFile(objFile.FileLocation, _
                              objFile.Name, _
                            objFile.FileContent) = True Then
                    _logData.Log("File saved sucessfull at " & objFile.FileLocation & "\" & objFile.Name, "GlobalModule")
                Else
                    _logData.Log("Save file failure!", "GlobalModule")
                End If

                objFile = Nothing

            Next


        Catch e As Exception

            _logData.Log(e.Message, "GlobalModule")
        Finally
            objSvrUpgrade.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Upgrades this server in a fixed order: clear the local upgrade folder, fetch web files
    ''' (copied into the web root), fetch service files, then fetch batch files. It then reports
    ''' ServerCmd for the site through UpdateCommand and finally runs UpgradeServer.cmd from the
    ''' batfiles subfolder, waiting for it to exit. Running the script last means every downloaded
    ''' file is in place first. The two fetch helpers catch their own errors, so a failure inside
    ''' them does not stop this sequence. Other exceptions are logged and skip the remaining steps.
    ''' </summary>
    Public Sub UpgradeServer(ByVal SiteID As Integer, ByVal ServerCmd As String)
        'Purpose: Pull down central server and upgrade site servers
        Dim TmpPath As String = "C:\hosting\webhost4life\member\siteaccount1\ServerUpgrade"

        'If directory exist then remove
        Dim objSvrUpgrade As New TALVITRAWebService.Service
        Try
            _logData.Log("Enter UpgradeServer()", "GlobalModule")

            ' Deleting the folder with all its contents before the downloads keeps files from an
            ' earlier upgrade out of the web-root copy and the script folder.
            If My.Computer.FileSystem.DirectoryExists(TmpPath) Then
                My.Computer.FileSystem.DeleteDirectory(TmpPath, FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If

            UpdateWEBFilesFromCentral() 'copy files on central web servers
            UpdateServiceFilesFromCentral()

            'Copy batfile from devserver to tmp folder
            Dim FileReceived() As TALVITRAWebService.FileInformation

            FileReceived = objSvrUpgrade.Browse("C:\hosting\webhost4life\member\siteaccount1\ServerUpgrade\batfiles", TALVITRAWebService.FileExtensions.all)


            For i As Integer = 0 To FileReceived.Length - 1

                If FileReceived.Length = 0 Then Exit Sub

                Dim FObj As TALVITRAWebService.FileInformation

                FObj = FileReceived(i)

                If SaveFile(FObj.FileLocation, _
                              FObj.Name, _
                            FObj.FileContent) = True Then
                    _logData.Log("File saved sucessfull at " & FObj.FileLocation & "\" & FObj.Name, "GlobalModule")
                Else
                    _logData.Log("Save file failure!", "GlobalModule")
                End If

                FObj = Nothing

            Next

            ' The command is reported before the script starts, so it is reported even if the
            ' script then fails or is missing.
            objSvrUpgrade.UpdateCommand(SiteID, ServerCmd)

            ' The script path expects the batch files to have arrived with a FileLocation of
            ' TmpPath\batfiles. If UpgradeServer.cmd is not there, Start throws and the Catch logs
            ' it.
            Dim BatFile As String = TmpPath & "\batfiles\" & "UpgradeServer.cmd"
            Dim p As New ProcessStartInfo(BatFile)
            Dim pProcess As New Process
            pProcess.StartInfo = p
            pProcess.Start()
            pProcess.WaitForExit()

            _logData.Log("Exit UpgradeServer()", "GlobalModule")

        Catch e As Exception
            _logData.Log(e.Message, "GlobalModule")

        Finally
            objSvrUpgrade.Dispose()


        End Try

    End Sub

    ''' <summary>
    ''' Writes Content to FilePath\Name, creating the folder first, including any missing parent
    ''' folders. FileMode.Create replaces an existing file in full. Any error, including Content
    ''' being Nothing, is logged and returns False. The stream is closed in Finally on both paths.
    ''' </summary>
    Private Function SaveFile(ByVal FilePath As String, ByVal Name As String, ByVal Content() As Byte) As Boolean

        'purpose: save file from byte array
        Dim oFileStream As System.IO.FileStream = Nothing

        Try

            If Not (My.Computer.FileSystem.DirectoryExists(FilePath)) Then
                My.Computer.FileSystem.CreateDirectory(FilePath)
            End If

            oFileStream = System.IO.File.Open(IO.Path.Combine(FilePath, Name), IO.FileMode.Create, IO.FileAccess.Write)
            oFileStream.Write(Content, 0, Content.Length)
            oFileStream.Flush()
            Return True

        Catch e As Exception
            _logData.Log(e.Message, "GlobalModule")
            Return False

        Finally
            If Not (oFileStream Is Nothing) Then
                oFileStream.Close()
            End If

        End Try

    End Function

#End Region

    ''' <summary>
    ''' Extension filter for Browse. Each member maps to its own extension text, and all maps to *.
    ''' It affects only files in subfolders; top-level files are taken regardless.
    ''' </summary>
    Public Enum FileExtensions
        htm
        html
        asp
        aspx
        jpg
        gif
        dll
        exe
        all
    End Enum

    ''' <summary>
    ''' Holds the metadata and bytes of one file. Its fields match those Browse sets on the
    ''' service's FileInformation type.
    ''' </summary>
    Public Class FileInformation
        Public Name As String
        Public Size As Long
        Public CreadedDate As Date
        Public LastModified As Date
        Public LastAccess As Date
        Public FileType As String
        Public FileLocation As String
        Public FileContent() As Byte
    End Class

    ''' <summary>
    ''' Sends files from this server to the service through DownloadFile. A path naming a file sends
    ''' just that file. A folder path sends every top-level file of 30,000,000 bytes or less, then
    ''' the files in its immediate subfolders that match FileExtension, with no size limit and no
    ''' deeper recursion. Any error while collecting is logged and nothing is sent.
    ''' </summary>
    Public Sub Browse(ByVal FilePath As String, ByVal FileExtension As FileExtensions, ByVal SiteID As String)
        'Param: Location
        'Type: File Extension .FileExtensions, .txt

        Dim fiInfo() As TALVITRAWebService.FileInformation = Nothing
        ' k counts the entries filled so far and is also the next free index in fiInfo.
        Dim k As Integer
        Dim objFileInfo As IO.FileInfo
        Dim strExtension As String = ""

        ' For example, aspx gives the subfolder pattern *.aspx and all gives *.*.
        Select Case FileExtension
            Case FileExtensions.asp
                strExtension = "asp"
            Case FileExtensions.aspx
                strExtension = "aspx"
            Case FileExtensions.gif
                strExtension = "gif"
            Case FileExtensions.htm
                strExtension = "htm"
            Case FileExtensions.html
                strExtension = "html"
            Case FileExtensions.jpg
                strExtension = "jpg"
            Case FileExtensions.dll
                strExtension = "dll"
            Case FileExtensions.exe
                strExtension = "exe"
            Case FileExtensions.all
                strExtension = "*"
        End Select


        Try
            If My.Computer.FileSystem.FileExists(FilePath) Then

                Dim fileInfo As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(FilePath)

                ' In the single-file case k is still 0, so the one-element array is filled at
                ' index 0.
                ReDim Preserve fiInfo(0)
                fiInfo(0) = New TALVITRAWebService.FileInformation
                fiInfo(k).Name = fileInfo.Name
                fiInfo(k).Size = fileInfo.Length
                fiInfo(k).LastAccess = fileInfo.LastAccessTime
                fiInfo(k).CreadedDate = fileInfo.CreationTime
                fiInfo(k).LastModified = fileInfo.LastWriteTime
                fiInfo(k).FileType = fileInfo.Extension
                fiInfo(k).FileLocation = fileInfo.DirectoryName

                _logData.Log("File: - " & fileInfo.Name, "GlobalModule")
                _logData.Log("Location: - " & fileInfo.DirectoryName, "GlobalModule")
                fiInfo(k).FileContent = ReadFile(fileInfo.FullName)

                Dim objSvc As New TALVITRAWebService.Service

                objSvc.DownloadFile(fiInfo, SiteID)
                Exit Sub

            Else

                Dim fdDir As New System.IO.DirectoryInfo(FilePath)

                'Read existing file fo FilePath
                Dim dirFiles() As System.IO.FileInfo = fdDir.GetFiles("*.*")
                ' Sized for every top-level file, then trimmed after the size filter.
                ReDim Preserve fiInfo(dirFiles.Length - 1)

                'Screen files by business rules
                For Each objFileInfo In dirFiles

                    ' 30,000,000 bytes is about 28.6 MiB. Larger top-level files are skipped and
                    ' take no slot.
                    If objFileInfo.Length <= 30000000 Then

                        fiInfo(k) = New TALVITRAWebService.FileInformation
                        fiInfo(k).Name = objFileInfo.Name
                        fiInfo(k).Size = objFileInfo.Length
                        fiInfo(k).LastAccess = objFileInfo.LastAccessTime
                        fiInfo(k).CreadedDate = objFileInfo.CreationTime
                        fiInfo(k).LastModified = objFileInfo.LastWriteTime
                        fiInfo(k).FileType = objFileInfo.Extension
                        fiInfo(k).FileLocation = objFileInfo.DirectoryName

                        _logData.Log("File: - " & objFileInfo.Name, "GlobalModule")
                        _logData.Log("Location: - " & objFileInfo.DirectoryName, "GlobalModule")
                        fiInfo(k).FileContent = ReadFile(objFileInfo.FullName)
                        k = k + 1

                    End If

                Next
                ' Example: 5 top-level files with 2 over the limit leave k at 3, and the array is
                ' cut to indices 0 to 2. This leaves no empty slots before subfolder files are
                ' appended.
                ReDim Preserve fiInfo(k - 1)

                'Read file in sub-folder
                Dim fdSubDir() As System.IO.DirectoryInfo = fdDir.GetDirectories

                'Screen files by business rules
                For Each fdDir In fdSubDir

                    ' fdSubDir was read before this loop, so reusing fdDir as the loop variable
                    ' does not change which subfolders are visited.
                    Dim dirExtFiles() As System.IO.FileInfo = fdDir.GetFiles("*." & strExtension)

                    ' Grows the array by this subfolder's match count. Because the length already
                    ' equals k, the new slots start at index k. For example, 3 kept entries plus 2
                    ' matches give length 5, filled at indices 3 and 4.
                    ReDim Preserve fiInfo(fiInfo.Length + dirExtFiles.Length - 1)
                    'Screen files by business rules
                    For Each objFileInfo In dirExtFiles

                        fiInfo(k) = New TALVITRAWebService.FileInformation
                        fiInfo(k).Name = objFileInfo.Name
                        fiInfo(k).Size = objFileInfo.Length
                        fiInfo(k).LastAccess = objFileInfo.LastAccessTime
                        fiInfo(k).CreadedDate = objFileInfo.CreationTime
                        fiInfo(k).LastModified = objFileInfo.LastWriteTime
                        fiInfo(k).FileType = objFileInfo.Extension
                        fiInfo(k).FileLocation = objFileInfo.DirectoryName
                        _logData.Log("File: - " & objFileInfo.Name, "GlobalModule")
                        _logData.Log("Location: - " & objFileInfo.DirectoryName, "GlobalModule")
                        fiInfo(k).FileContent = ReadFile(objFileInfo.FullName)
                        k = k + 1

                    Next
                Next
            End If


        Catch e As Exception

            _logData.Log("exception:-" & e.Message, "GlobalModule")
            Exit Sub

        End Try

        ' Reached only from the folder branch; the single-file branch has already sent its entry
        ' and returned.
        Dim objService As New TALVITRAWebService.Service

        objService.DownloadFile(fiInfo, SiteID)

    End Sub

    ''' <summary>
    ''' Reads the whole file into an array sized from the stream length, using a single Read call. A
    ''' zero-length file gives an empty array. On error it logs and returns Nothing, which Browse
    ''' stores as that file's content.
    ''' </summary>
    Private Function ReadFile(ByVal FilePath As String) As Byte()

        Dim oFileStream As System.IO.FileStream = Nothing
        Try
            oFileStream = System.IO.File.Open(FilePath, IO.FileMode.Open, IO.FileAccess.Read)
            Dim inByte(oFileStream.Length - 1) As Byte

            oFileStream.Read(inByte, 0, oFileStream.Length)
            Return inByte

        Catch e As Exception
            _logData.Log(e.Message, "GlobalModule")
            Return Nothing
        Finally
            If Not (oFileStream Is Nothing) Then
                oFileStream.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends diagnostic rows in the time range, newest first, to SetDiagnosticData3. NodeID is
    ''' compared with the string "0" here, so only "0" selects all nodes and an empty string takes
    ''' the filtered query. Database errors return 0 before the service call.
    ''' </summary>
    Public Function GetServerDiagnosticData(ByVal SiteID As Integer, ByVal ServerCmd As String, ByVal NodeID As String, ByVal Param1 As String, _
        ByVal Param2 As String) As Integer


        _logData.Log("Start GetNodeData()", "GlobalModule")
        Dim sqlCon As SqlConnection = Nothing
        Dim strQuery As String = ""
        If NodeID = "0" Then
            strQuery = "SELECT [timestamp],[NodeID],[Sequence],[RSSI0],[RXPercent],[RSSI1],[RSSI2],[RSSI3],[RSSI4],[Path0],[Path1],[Path2],[Path3],[Path4] FROM [TALVITRAData].[dbo].[Diagnostic] where Timestamp between @Param1 and @Param2 order by [Timestamp] DESC"
        Else
            strQuery = "SELECT [timestamp],[NodeID],[Sequence],[RSSI0],[RXPercent],[RSSI1],[RSSI2],[RSSI3],[RSSI4],[Path0],[Path1],[Path2],[Path3],[Path4] FROM [TALVITRAData].[dbo].[Diagnostic] where Timestamp between @Param1 and @Param2 and NodeID=@NodeID order by [Timestamp] DESC"
        End If

        Dim Data As New StringBuilder

        Try
            sqlCon = New SqlConnection(ConnectionString)
            sqlCon.Open()

            Dim cmd As New SqlCommand(strQuery, sqlCon)
            cmd.Parameters.AddWithValue("@NodeID", If(NodeID, ""))
            cmd.Parameters.AddWithValue("@Param1", If(Param1, ""))
            cmd.Parameters.AddWithValue("@Param2", If(Param2, ""))
            Dim rs As SqlDataReader

            rs = cmd.ExecuteReader()

            While rs.Read()
                ' The timestamp and the five path fields are quoted; the other fields are not. A
                ' record reads like 'ts',7,41,-60,98,-62,-70,-75,-80,'p0','p1','p2','p3','p4'?
                ' with '?' ending each record instead of ';'.
                Data.Append("'" & rs(0) & "'") 'timestamp
                Data.Append(",")
                Data.Append(rs(1)) 'NodeID
                Data.Append(",")
                Data.Append(rs(2)) 'Sequence
                Data.Append(",")
                Data.Append(rs(3)) 'RSSI0
                Data.Append(",")
                Data.Append(rs(4)) 'RXPercent
                Data.Append(",")
                Data.Append(rs(5)) 'RSSI1
                Data.Append(",")
                Data.Append(rs(6)) 'RSSI2
                Data.Append(",")
                Data.Append(rs(7)) 'RSSI3
                Data.Append(",")
                Data.Append(rs(8)) 'RSSI4
                Data.Append(",")
                Data.Append("'" & rs(9) & "'") 'Path0
                Data.Append(",")
                Data.Append("'" & rs(10) & "'") 'Path1
                Data.Append(",")
                Data.Append("'" & rs(11) & "'") 'Path2
                Data.Append(",")
                Data.Append("'" & rs(12) & "'") 'Path3
                Data.Append(",")
                Data.Append("'" & rs(13) & "'") 'Path4
                Data.Append("?")
            End While
            sqlCon.Close()

        Catch e As Exception

            If Not (sqlCon Is Nothing) Then
                sqlCon.Close()
            End If
            _logData.Log(e.Message, "GlobalModule")
            Return 0

        End Try

        Dim objSvc As New TALVITRAWebService.Service
        objSvc.SetDiagnosticData3(SiteID, ServerCmd, Data.ToString)
        _logData.Log("End GetServerDiagnosticData()", "GlobalModule")
        Return 1

    End Function

    ''' <summary>
    ''' Sends diagnostics in the bulk layout: a constant 1 as index first, then the fourteen
    ''' diagnostic columns, then the site ID literal last. That makes sixteen comma-separated fields
    ''' per line, sent as UTF-8 bytes to SetDiagnosticData1. DBNulls become empty fields, and no
    ''' field is quoted.
    ''' </summary>
    Public Function GetServerDiagnosticData_BulkInsert(ByVal SiteID As Integer, ByVal ServerCmd As String, ByVal NodeID As String, ByVal Param1 As String, _
        ByVal Param2 As String) As Integer


        _logData.Log("Start GetNodeData()", "GlobalModule")
        Dim sqlCon As SqlConnection
        Dim strQuery As String = ""
        If NodeID = "0" Then
            ' With SiteID 12 the select list ends ...[Path4],12 FROM..., which puts the site in
            ' the sixteenth column.
            strQuery = "SELECT 1 as [index],[timestamp],[NodeID],[Sequence],[RSSI0],[RXPercent],[RSSI1],[RSSI2],[RSSI3],[RSSI4],[Path0],[Path1],[Path2],[Path3],[Path4]," & SiteID & " FROM [TALVITRAData].[dbo].[Diagnostic] where Timestamp between @Param1 and @Param2 order by [index] DESC"
        Else
            strQuery = "SELECT 1 as [index],[timestamp],[NodeID],[Sequence],[RSSI0],[RXPercent],[RSSI1],[RSSI2],[RSSI3],[RSSI4],[Path0],[Path1],[Path2],[Path3],[Path4]," & SiteID & " FROM [TALVITRAData].[dbo].[Diagnostic] where Timestamp between @Param1 and @Param2 and NodeID=@NodeID"
        End If

        Dim Data As New StringBuilder
        Dim bytes() As Byte

        sqlCon = Nothing

        Try
            sqlCon = New SqlConnection(ConnectionString)
            sqlCon.Open()

            Dim cmd As New SqlCommand(strQuery, sqlCon)
            cmd.Parameters.AddWithValue("@NodeID", If(NodeID, ""))
            cmd.Parameters.AddWithValue("@Param1", If(Param1, ""))
            cmd.Parameters.AddWithValue("@Param2", If(Param2, ""))
            Dim rs As SqlDataReader

            rs = cmd.ExecuteReader()

            While rs.Read()
                ' rs(0) through rs(15) follow the SELECT list order exactly, so adding or moving a
                ' column in the query shifts every later field in the output.
                Data.Append(rs(0))
                Data.Append(",")
                Data.Append(rs(1))
                Data.Append(",")
                Data.Append(rs(2))
                Data.Append(",")
                Data.Append(rs(3))
                Data.Append(",")
                Data.Append(rs(4))
                Data.Append(",")
                Data.Append(rs(5))
                Data.Append(",")
                Data.Append(rs(6))
                Data.Append(",")
                Data.Append(rs(7))
                Data.Append(",")
                Data.Append(rs(8))
                Data.Append(",")
                Data.Append(rs(9))
                Data.Append(",")
                Data.Append(rs(10))
                Data.Append(",")
                Data.Append(rs(11))
                Data.Append(",")
                Data.Append(rs(12))
                Data.Append(",")
                Data.Append(rs(13))
                Data.Append(",")
                Data.Append(rs(14))
                Data.Append(",")
                Data.Append(rs(15))
                Data.Append(Environment.NewLine)
            End While
            sqlCon.Close()

        Catch e As Exception

            If Not (sqlCon Is Nothing) Then
                sqlCon.Close()
            End If
            _logData.Log(e.Message, "GlobalModule")
            Return 0

        End Try

        Dim objSvc As New TALVITRAWebService.Service
        'convert data to byte array
        bytes = System.Text.Encoding.UTF8.GetBytes(Data.ToString)
        objSvc.SetDiagnosticData1(SiteID, ServerCmd, bytes)
        _logData.Log("End GetServerDiagnosticData()", "GlobalModule")
        Return 1

    End Function

End Module
