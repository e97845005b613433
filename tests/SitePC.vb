Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports Central
Imports SqlExpress
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The site PC as the tests see it: a working folder holding the Windows folders that the code names,
' the registry, the site database stand-in and the central service stand-in, started once.
Friend Module SitePC

    Friend Const ConnectionString As String = "data source=.\sqlexpress;initial catalog=wgrdata;integrated security=true"
    Friend ReadOnly Root As String = FindRoot()
    Friend ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "FenmeRelTests-" & Guid.NewGuid().ToString("N"))
    Friend ReadOnly ScriptsFolder As String = Path.Combine(Work, "C:/Program Files/Fabrikam Sensors")
    Friend ReadOnly LogFile As String = Path.Combine(Work, "FenmeRelLog.txt")
    Friend Central As CentralStandIn

    Sub New()
        Directory.CreateDirectory(ScriptsFolder)
        Directory.CreateDirectory(Path.Combine(Work, "C:\Inetpub\wwwroot\log"))
        Directory.CreateDirectory(Path.Combine(Work, "C:\TALVITRALog"))
        Environment.CurrentDirectory = Work
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Work, "registry"))
        Environment.SetEnvironmentVariable("NTLM_USER_FILE", Path.Combine(Root, "stubs", "ntlm_user.txt"))
        Environment.SetEnvironmentVariable("PATH", Path.Combine(Root, "stubs", "bin") & ":" & Environment.GetEnvironmentVariable("PATH"))

        Dim db As New SqlExpressStandIn(Path.Combine(Work, "TALVITRAData.sqlite"), Path.Combine(Root, "src", "TALVITRAData.sql"))
        db.Start(0)
        Central = New CentralStandIn(New FenmeRel.TALVITRAWebService.Service().Url, Path.Combine(Work, "central"))
        Central.Start()
    End Sub

    Private Function FindRoot() As String
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(folder, "src", "TALVITRAData.sql"))
            folder = Path.GetDirectoryName(folder)
        End While
        Return folder
    End Function

    ' Runs one statement on the site database through SqlClient, with the code's connection string.
    Friend Sub Sql(ByVal Statement As String, ByVal ParamArray Values() As Object)
        Using con As New SqlConnection(ConnectionString)
            con.Open()
            Dim cmd As New SqlCommand(Statement, con)
            For i As Integer = 0 To Values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, Values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' Queues the commands at the central stand-in, then runs the service's command handler once, for
    ' site 12 as OnStart sets it.
    Friend Sub RunCommands(ByVal ParamArray Commands() As String)
        File.WriteAllLines(Central.CommandsFile, Commands)
        File.WriteAllText(Central.ReceivedFile, "")
        FenmeRel.GlobalModule._logData.Init("FenmeRel", LogFile, 0)
        FenmeRel.GlobalModule.SiteID = "12"
        CallPrivate(New FenmeRel.ClientService, "OnTimedEvent", Nothing)
    End Sub

    ' Calls a ClientService method that only the service manager or the service itself calls.
    Friend Sub CallPrivate(ByVal Service As FenmeRel.ClientService, ByVal Method As String, ByVal Args() As Object)
        GetType(FenmeRel.ClientService).GetMethod(Method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Service, Args)
    End Sub

    Friend Function OpenCommands() As String()
        Return File.ReadAllLines(Central.CommandsFile)
    End Function

    ' The records of the uploads that reached the central stand-in: method, site, command, data.
    Friend Function Received(ByVal Method As String) As String()()
        Return File.ReadAllLines(Central.ReceivedFile).Select(Function(l) l.Split(ControlChars.Tab)).Where(Function(r) r(0) = Method).ToArray()
    End Function

End Module
