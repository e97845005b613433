Imports System.IO
Imports Xunit

' Each command that the central service queues, run through ClientService.OnTimedEvent on the site
' database stand-in, with what arrives at the central stand-in.
Public Class CommandTests

    Private Const Day1 As String = "2024-01-01 00:00:00,2024-01-02 00:00:00"

    Private Shared Function Data(ByVal Method As String) As String()
        Return Received(Method).Select(Function(r) r(3)).ToArray()
    End Function

    <Fact>
    Public Sub NSSendsTheStatusOfOneNodeAndNS1OfAllNodesInRange()
        Sql("DELETE FROM [TALVITRAData].[dbo].[NodeStatus]")
        Sql("INSERT INTO [TALVITRAData].[dbo].[NodeStatus] VALUES ('2024-01-01 10:00:00', 2, 90, 0, 1, NULL, 3, NULL)")
        Sql("INSERT INTO [TALVITRAData].[dbo].[NodeStatus] VALUES ('2024-01-03 10:00:00', 2, 80, 0, 1, 1, 0, 0)")
        Sql("INSERT INTO [TALVITRAData].[dbo].[NodeStatus] VALUES ('2024-01-01 12:00:00', 3, 70, 1, 0, 2, 0, 4)")

        RunCommands("1?NS?2," & Day1, "2?NS1?0," & Day1)

        Assert.Equal({"1?NS?2," & Day1, "2?NS1?0," & Day1}, Received("SetNodeStatus3").Select(Function(r) r(2)).ToArray())
        Assert.Equal({"'2024-01-01 10:00:00',2,90,0,1,0,3,0;", _
                      "'2024-01-01 12:00:00',3,70,1,0,2,0,4;'2024-01-01 10:00:00',2,90,0,1,0,3,0;"}, Data("SetNodeStatus3"))
        Assert.Empty(OpenCommands())
    End Sub

    <Fact>
    Public Sub URSetsThePollingIntervalAndClosesTheCommand()
        RunCommands("3?UR?45000")

        Assert.Equal(45000, FenmeRel.GlobalModule.POLL_TIME)
        Assert.Empty(OpenCommands())
    End Sub

    <Fact>
    Public Sub CFSendsTheSettingsOfOneNodeAndOfAllWithDescriptionsCleaned()
        Sql("DELETE FROM [TALVITRAData].[dbo].[NodeSettings]")
        Sql("INSERT INTO [TALVITRAData].[dbo].[NodeSettings] VALUES (@p0, @p1, 60, 'C', 0.5, 40, 2, 8, 1, 0, 1, 300, NULL, NULL, 'probe', NULL, 'T1', '10.0.0.5', NULL, NULL)", 5, "Tank 'A'? west; top")
        Sql("INSERT INTO [TALVITRAData].[dbo].[NodeSettings] VALUES (6, 'Door', 30, '', 0, 1, 0, 1, 0, 0, 0, 0, 66, 2, 'd', 'c', 'T2', 'ip', 'dd', 'mac')")

        RunCommands("4?CF?5", "5?CF?")

        Dim node5 As String = "5?'Tank -A-- west: top'?60?'C'?0.5?40?2?8?1?0?1?300?5?NULL?'probe'?'NULL'?'T1'?'10.0.0.5'?'NULL'?NULL;"
        Dim node6 As String = "6?'Door'?30?''?0?1?0?1?0?0?0?0?66?2?'d'?'c'?'T2'?'ip'?'dd'?mac;"
        Assert.Equal({node5, node5 & node6}, Data("SetNodeSettings6"))
        Assert.Empty(OpenCommands())

        ' A row that can't be read sends no settings and leaves the command open.
        Sql("INSERT INTO [TALVITRAData].[dbo].[NodeSettings] VALUES (7, 'Gate', 30, '', 0, 1, 0, 1, NULL, 0, 0, 0, 67, 2, 'd', 'c', 'T2', 'ip', 'dd', 'mac')")
        RunCommands("6?CF?")
        Assert.Empty(Data("SetNodeSettings6"))
        Assert.Equal({"6?CF?"}, OpenCommands())
    End Sub

    <Fact>
    Public Sub SRSendsTheSiteSettingsAndClosesTheCommand()
        Sql("DELETE FROM [TALVITRAData].[dbo].[SiteSettings]")
        Sql("INSERT INTO [TALVITRAData].[dbo].[SiteSettings] VALUES (@p0, @p1, @p2, @p3)", "North Plant", "5550100", "COM3", 40)

        RunCommands("7?SR?")

        Assert.Equal({"SetSiteSettings", "12", "", "'North Plant','5550100','COM3',40;"}, Received("SetSiteSettings").Single())
        Assert.Empty(OpenCommands())
    End Sub

    <Fact>
    Public Sub RBAndDLRunTheSiteScriptsAndCloseTheCommands()
        File.Delete(Path.Combine(ScriptsFolder, "scripts-ran.txt"))

        RunCommands("8?RB?", "9?DL?Jan_01_2024,Jan_02_2024")

        Assert.Equal({"RestartServer.bat", "DeleteLogFile.bat Jan_01_2024 Jan_02_2024"}, File.ReadAllLines(Path.Combine(ScriptsFolder, "scripts-ran.txt")).Select(Function(l) l.Trim()).ToArray())
        Assert.Empty(OpenCommands())
    End Sub

    <Fact>
    Public Sub TTSendsReadingsInRangeAndWTRReadingsWhileThatTableExists()
        Sql("DELETE FROM [TALVITRAData].[dbo].[Readings]")
        Sql("DELETE FROM [TALVITRAData].[dbo].[WTRReadings]")
        Sql("INSERT INTO [TALVITRAData].[dbo].[Readings] VALUES (1, '2024-01-01 08:00:00', 3, 21.5)")
        Sql("INSERT INTO [TALVITRAData].[dbo].[Readings] VALUES (2, '2024-01-01 09:00:00', 4, 19)")
        Sql("INSERT INTO [TALVITRAData].[dbo].[Readings] VALUES (3, '2024-01-05 09:00:00', 3, 30)")
        Sql("INSERT INTO [TALVITRAData].[dbo].[WTRReadings] VALUES ('2024-01-01 08:30:00', 3, 1, 2, 3, 4, 5.5)")

        RunCommands("10?TT?0," & Day1, "11?TT1?3," & Day1)

        Assert.Equal({"'2024-01-01 08:00:00',3,21.5;'2024-01-01 09:00:00',4,19;", "'2024-01-01 08:00:00',3,21.5;"}, Data("SetNodeData3"))
        Assert.Equal({"'2024-01-01 08:30:00',3,1,2,3,4,5.5;", "'2024-01-01 08:30:00',3,1,2,3,4,5.5;"}, Data("SetWTRNodeData"))
        Assert.Empty(OpenCommands())

        Sql("ALTER TABLE [TALVITRAData].[dbo].[WTRReadings] RENAME TO [WTRReadingsAway]")
        Try
            Assert.False(FenmeRel.GlobalModule.IsWTRReadingsTableExist())
            RunCommands("12?TT?0," & Day1)
            Assert.Single(Data("SetNodeData3"))
            Assert.Empty(Data("SetWTRNodeData"))
        Finally
            Sql("ALTER TABLE [WTRReadingsAway] RENAME TO [WTRReadings]")
        End Try
    End Sub

    <Fact>
    Public Sub TSSendsTheSMSRecipientsAndClosesTheCommand()
        Sql("DELETE FROM [TALVITRAData].[dbo].[SMSRecipients]")
        Sql("INSERT INTO [TALVITRAData].[dbo].[SMSRecipients] VALUES ('5550101', 'Night shift; on call?', 'ops@example.com')")

        RunCommands("13?TS?")

        Assert.Equal({"'5550101','Night shift: on call-','ops@example.com';"}, Data("SetSMSRecipients1"))
        Assert.Empty(OpenCommands())
    End Sub

    <Fact>
    Public Sub USSavesTheWebServiceAndBatchFilesFromTheCentralServer()
        Dim upgrade As String = "C:\hosting\webhost4life\member\siteaccount1\ServerUpgrade"
        For Each f As String() In {({"TALVITRAWebApp", "index.htm", "<html/>"}), ({"Services", "FenmeRel.exe", "new build"}), ({"batfiles", "UpgradeServer.cmd", "copy"})}
            Dim folder As String = Path.Combine(Work, "central", "browse", "C/hosting/webhost4life/member/siteaccount1/ServerUpgrade", f(0))
            Directory.CreateDirectory(folder)
            File.WriteAllText(Path.Combine(folder, f(1)), f(2))
        Next

        RunCommands("14?US?")

        Assert.Equal("<html/>", File.ReadAllText(Path.Combine(upgrade & "\TALVITRAWebApp", "index.htm")))
        Assert.Equal("new build", File.ReadAllText(Path.Combine(upgrade & "\Services", "FenmeRel.exe")))
        Assert.Equal("copy", File.ReadAllText(Path.Combine(upgrade & "\batfiles", "UpgradeServer.cmd")))
        Assert.Equal("<html/>", File.ReadAllText(Path.Combine("C:\inetpub\wwwroot", "index.htm")))
        Assert.Empty(OpenCommands())
    End Sub

    <Fact>
    Public Sub DFSendsAFoldersFilesWithItsSubFoldersFilesOrOneFile()
        Dim folder As String = Path.Combine(Work, "C:\Export")
        Directory.CreateDirectory(Path.Combine(folder, "old"))
        File.WriteAllText(Path.Combine(folder, "today.txt"), "alpha")
        File.WriteAllText(Path.Combine(folder, "old", "last.csv"), "beta, gamma")

        RunCommands("15?DF?C:\Export", "16?DF?C:\Export/today.txt")

        Assert.Equal({"today.txt (5 bytes), last.csv (11 bytes)", "today.txt (5 bytes)"}, Data("DownloadFile"))
        Assert.Equal("alpha", File.ReadAllText(Path.Combine(Work, "central", "downloads", "today.txt")))
        Assert.Equal("beta, gamma", File.ReadAllText(Path.Combine(Work, "central", "downloads", "last.csv")))
        Assert.Empty(OpenCommands())
    End Sub

    <Fact>
    Public Sub SDSendsTheDiagnosticsOfAllNodesAndSD1OfOneInRange()
        Sql("DELETE FROM [TALVITRAData].[dbo].[Diagnostic]")
        Sql("INSERT INTO [TALVITRAData].[dbo].[Diagnostic] VALUES ('2024-01-01 06:00:00', 3, 1, -60, 98.5, -61, -62, -63, -64, 'a', 'b', 'c', 'd', 'e')")
        Sql("INSERT INTO [TALVITRAData].[dbo].[Diagnostic] VALUES ('2024-01-01 07:00:00', 4, 2, -70, 90, -71, -72, -73, -74, 'f', 'g', 'h', 'i', 'j')")
        Sql("INSERT INTO [TALVITRAData].[dbo].[Diagnostic] VALUES ('2024-02-01 07:00:00', 3, 3, -50, 99, -51, -52, -53, -54, 'k', 'l', 'm', 'n', 'o')")

        RunCommands("17?SD?0," & Day1, "18?SD1?3," & Day1)

        Dim node3 As String = "'2024-01-01 06:00:00',3,1,-60,98.5,-61,-62,-63,-64,'a','b','c','d','e'?"
        Dim node4 As String = "'2024-01-01 07:00:00',4,2,-70,90,-71,-72,-73,-74,'f','g','h','i','j'?"
        Assert.Equal({node4 & node3, node3}, Data("SetDiagnosticData3"))
        Assert.Empty(OpenCommands())
    End Sub

    <Fact>
    Public Sub AnUnknownCommandIsClosedAndEveryCommandOfTheListRuns()
        RunCommands("19?XX?1", "20?SR?")

        Assert.Single(Received("SetSiteSettings"))
        Assert.Empty(OpenCommands())
    End Sub

    <Fact>
    Public Sub NSWithoutParametersStopsTheListAndClosesNothing()
        RunCommands("21?NS?", "22?SR?")

        Assert.Empty(Received("SetSiteSettings"))
        Assert.Equal({"21?NS?", "22?SR?"}, OpenCommands())
    End Sub

End Class
