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

End Class
