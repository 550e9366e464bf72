''' <summary>
''' Checks the program's startup against real database files: each test resets the shared globals
''' and the files under Docs\DB with FreshStart, then calls InitGlobalVars again after
''' CloseDatabases to see what startup reads back. The tests cover a first run, the upgrade of an
''' older spc2009.mdb, saved settings, lookup fallbacks, value capping with its message, and a
''' second running copy. All state sits in the program's globals, so each test needs the
''' non-parallel run set in TestSupport.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub FirstRunCreatesProjectDatabase()
        FreshStart()
        Assert.Equal(ADODB.ObjectStateEnum.adStateOpen, Working2009.State)
        Assert.Equal(ADODB.ObjectStateEnum.adStateOpen, Final2009.State)
        Assert.Same(Final2009, FinalDatabase)
        Assert.True(File.Exists(Path.Combine(DBDir, "spc2009.mdb")))
        Assert.True(Guid.TryParse(LookupStringField("Message", "Messages", "Code='InstanceId'", "", Final2009), Nothing))
        Assert.Equal(CALC_PROJECT_NAME, LookupStringField("Name", "Project", "ID=0", "", Final2009))
        Assert.Equal(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Docs").Replace("/", "\").TrimEnd("\"c) & "\", sDocDir.Replace("/", "\"))
        Assert.EndsWith("Docs\DB\", sDBDir)
    End Sub

    <Fact>
    Public Sub UpgradeBringsOldDatabaseLevelAndKeepsSettings()
        FreshStart()
        ' Marks the database as older and damages its schema, so the next startup has to run its
        ' upgrade path.
        Final2009.Execute("UPDATE Messages SET Message='8.1.0' WHERE Code='DatabaseVersion'")
        Final2009.Execute("UPDATE Messages SET Message='2' WHERE Code='DefaultUtility'")
        Final2009.Execute("ALTER TABLE Project DROP COLUMN SepProject")
        Final2009.Execute("DROP TABLE Sponsor")
        ' Project 7 keeps its value only in ProgramTypeID; the assertion below expects the upgrade
        ' to copy 3 into IncentiveProgramID.
        Final2009.Execute("INSERT INTO Project (ID, Name, ProgramTypeID) VALUES (7, 'Old', 3)")
        ' Closing first makes InitGlobalVars reopen the files, as a real restart would.
        CloseDatabases()

        InitGlobalVars()

        Assert.Equal(LookupStringField("Message", "Messages", "Code='DatabaseVersion'", "", Working2009), LookupStringField("Message", "Messages", "Code='DatabaseVersion'", "", Final2009))
        Assert.Equal(Utility.ALMELOR, iDefaultUtility)
        Assert.Equal(3, LookupIntegerField("IncentiveProgramID", "Project", "ID=7", -1, Final2009))
        ' The dropped column is expected back with an empty value for the existing row, not a
        ' missing field.
        Assert.Equal("", LookupStringField("SepProject", "Project", "ID=7", "missing", Final2009))
        ' Sponsor is expected to be recreated, but with no rows.
        Assert.Equal(0, CountRecords(Final2009.Execute("SELECT Name FROM Sponsor")))
    End Sub

    <Fact>
    Public Sub SettingsSurviveSaveAndStart()
        FreshStart()
        iDefaultUtility = Utility.BELRAVEL
        iDefaultProgramType = ProgramType.BELRAVEL_COMMUNITY
        iDefaultIncentiveProgram = IncentiveProgram.BELRAVEL_COMMUNITY_BREA
        bDoNotAskStartupQuestions = True
        iMainPlacement.showCmd = 1
        iMainPlacement.rcNormalPosition.right = 640
        SaveGlobalVars()
        ' Clears the in-memory values, so the assertions pass only if the saved values come back
        ' from the database.
        iDefaultUtility = Utility.UNKNOWN
        bDoNotAskStartupQuestions = False
        iMainPlacement = Nothing
        CloseDatabases()

        InitGlobalVars()

        Assert.Equal(Utility.BELRAVEL, iDefaultUtility)
        Assert.Equal(ProgramType.BELRAVEL_COMMUNITY, iDefaultProgramType)
        Assert.Equal(IncentiveProgram.BELRAVEL_COMMUNITY_BREA, iDefaultIncentiveProgram)
        Assert.True(bDoNotAskStartupQuestions)
        Assert.False(bRestarting)
        Assert.Equal(1, iMainPlacement.showCmd)
        Assert.Equal(640, iMainPlacement.rcNormalPosition.right)
        ' Only showCmd and right were set, yet the reloaded placement is expected to carry length
        ' 44.
        Assert.Equal(44, iMainPlacement.length)

        ' Stored text that is not a placement makes startup fall back to showCmd -1.
        SetStringField("Message", "Messages", "Code='ScreenPlacement'", "not a placement", Final2009)
        CloseDatabases()
        InitGlobalVars()
        Assert.Equal(-1, iMainPlacement.showCmd)
    End Sub

    <Fact>
    Public Sub LookupFallsBackToDefault()
        FreshStart()
        Assert.Equal("none", LookupStringField("Name", "Project", "ID=99", "none"))
        Assert.Equal(-1, LookupIntegerField("ID", "BuildingType", "Name='Nowhere'", -1))
        Assert.Equal(1.5, LookupFloatField("SavedKWh", "Measure", "ID=99", 1.5))
    End Sub

    <Fact>
    Public Sub OverLimitValueIsCappedWithMessage()
        ' The handler is registered before the call because the message box is modal and blocks;
        ' the timer on this thread clicks OK.
        Dim shown = AnswerNextDialog("OK")
        Dim hours As Object = 30
        ' hours is passed ByRef as Object, so the capped value of 24 is written back into it.
        Assert.False(Utils.SafeMaxDateTime(Utils.DateTimeType.HOURPERDAY, hours))
        Assert.Equal(24, hours)
        Assert.Contains("Hours/Day can't be greater than 24", shown())
    End Sub

    ''' <summary>
    ''' A second copy of the program finds spc2009.mdb held by this one: it shows its messages
    ''' (answered with Return through xdotool) and ends instead of opening its main window.
    ''' </summary>
    <Fact>
    Public Sub SecondCopyCannotOpenDatabaseAndEnds()
        FreshStart()
        Dim program As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono", "SPC2009.exe") With {
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory, .UseShellExecute = False})
        Dim iMessages As Integer = 0
        For i As Integer = 1 To 5
            ' Stops as soon as the second copy ends; otherwise a visible window named exactly OK
            ' gets Return. Only answers that finish within 20 seconds are counted.
            If program.WaitForExit(500) Then Exit For
            Dim xdo As Diagnostics.Process = Diagnostics.Process.Start("bash", "-c ""xdotool search --sync --onlyvisible --name '^OK$' && xdotool key Return""")
            If xdo.WaitForExit(20000) Then iMessages += 1 Else xdo.Kill()
        Next
        Dim bEnded As Boolean = program.WaitForExit(5000)
        If Not bEnded Then program.Kill()
        Assert.True(bEnded)
        ' At least one message must have been answered, and the program must have ended before the
        ' fifth attempt.
        Assert.InRange(iMessages, 1, 4)
        ' The second copy must leave this process's connection open.
        Assert.Equal(ADODB.ObjectStateEnum.adStateOpen, Final2009.State)
    End Sub

End Class
