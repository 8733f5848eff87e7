<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program's jobs, run as a user runs them, and the rules of module Main that they rest on.
''' </summary>
Public Class MainTests
    ' Inhalation cancer of 1 ug/m3 with a potency of 1, LongTerm24HR HighEnd rates, 350 days, from
    ' the third trimester for 30 years: (361*10*0.25 + 1090*10*2 + 745*3*14 + 335*14) / 70.
    Private Shared ReadOnly CancerPerUnit As Double = 350 / 365 * 0.000001 * 58682.5 / 70

    ''' <summary>
    ''' Two pollutants. P0: period 0.5, 1, 0.25 and hourly 10, 20, 5; potency 0.1, acute REL 2
    ''' (CNS), chronic REL 4 (RESP), 8-hour REL 5 (RESP). P1: period 1 and hourly 4 everywhere;
    ''' potency 0.2, acute REL 8, chronic REL 2, 8-hour REL 4.
    ''' </summary>
    Private Shared Function TwoPollutants(Kind As String, Aermod As Boolean) As Scenario
        ' Each Scenario writes to its own GUID-named temp folder, so the two scenarios a theory
        ' builds never read each other's output files.
        Dim s As New Scenario(Kind)
        s.SetValue("AERMODMode", If(Aermod, "Y", "N"))
        ' P0's three period values become the three receptors of its plot files, and receptor 0
        ' gives the First column of the theories below. For example, 0.5 over chronic REL 4 is
        ' 0.125.
        Dim p0 As String() = s.AddPollutant({0.5, 1, 0.25}, {10, 20, 5})
        Dim p1 As String() = s.AddPollutant({1, 1, 1}, {4, 4, 4})
        ' Each tuple holds a row and then its potency, acute REL, chronic REL and 8-hour REL,
        ' which are written to columns 3, 5, 6 and 79.
        For Each p In {(p0, "0.1", "2", "4", "5"), (p1, "0.2", "8", "2", "4")}
            ' p.Item1 is the same array that AddPollutant stored in Pollutants, so these writes
            ' reach the table that Run writes out.
            p.Item1(3) = p.Item2
            p.Item1(5) = p.Item3
            p.Item1(6) = p.Item4
            p.Item1(79) = p.Item5
            ' Columns 10, 29 and 86 lie in the ranges that AddPollutant fills with "False".
            ' Setting them to "True" turns on the flags behind the CNS and RESP columns the tests
            ' read.
            p.Item1(10) = "True"
            p.Item1(29) = "True"
            p.Item1(86) = "True"
        Next
        Return s
    End Function

    <Fact>
    Public Sub MissingInputFileIsLogged()
        Dim s As New Scenario("All")
        ' Deleting any old log first means the second assertion holds only if this run wrote the
        ' file.
        File.Delete("/Output.txt")
        Assert.Contains("Error Reading Input File", s.Run("missing.xml"))
        ' OutputPath and Title are not read yet, so the log goes to "\Output.txt".
        Assert.Contains("Error Reading Input File", File.ReadAllText("/Output.txt"))
    End Sub

    <Theory>
    <InlineData("NCAcute", "NCAcuteRisk", "CNS", 5.0, 5.5)>
    <InlineData("NCChronic8HR", "NCChronic8HrRisk", "RESP", 0.1, 0.35)>
    <InlineData("NCChronic", "NCChronicRisk", "RESP", 0.125, 0.625)>
    <InlineData("Cancer", "CancerRisk", "RISK_SUM", 0.05, 0.25)>
    Public Sub AermodWritesPerPollutantAndSumByReceptor(Kind As String, Name As String, Column As String, First As Double, Sum As Double)
        ' Worked sums for receptor 0: acute is 10/2 + 4/8 = 5.5; chronic is 0.5/4 + 1/2 = 0.625;
        ' 8-hour is 0.5/5 + 1/4 = 0.35, because the default GlcColumns use the period file for
        ' 8-hour; cancer is 0.5*0.1 + 1*0.2 = 0.25.
        Dim s As Scenario = TwoPollutants(Kind, True)
        s.Run()
        Dim unit As Double = If(Kind = "Cancer", CancerPerUnit, 1)
        Scenario.Near(First * unit, s.Value("T" & Name & ".csv", 0, Column))
        Scenario.Near(Sum * unit, s.Value("T" & Name & "SumByRec.csv", 0, Column))
        ' GetTotalNoReceptor: the two "*" header lines of each plot file are no receptors.
        Assert.Equal(3, s.Rows("T" & Name & "SumByRec.csv").Count)
    End Sub

    <Theory>
    <InlineData("NCAcute", "NCAcuteRisk", "CNS", 5.0)>
    <InlineData("NCChronic8HR", "NCChronic8HrRisk", "RESP", 0.1)>
    <InlineData("NCChronic", "NCChronicRisk", "RESP", 0.125)>
    <InlineData("Cancer", "CancerRisk", "RISK_SUM", 0.05)>
    Public Sub NonAermodWritesOneRowAPollutant(Kind As String, Name As String, Column As String, First As Double)
        ' Without AERMOD the GLC row carries only receptor 0's period and hourly values, so each
        ' pollutant yields one row and the file holds two.
        Dim s As Scenario = TwoPollutants(Kind, False)
        s.Run()
        Scenario.Near(First * If(Kind = "Cancer", CancerPerUnit, 1), s.Value("T" & Name & ".csv", 0, Column))
        Assert.Equal(2, s.Rows("T" & Name & ".csv").Count)
    End Sub

    <Fact>
    Public Sub AllRunsCancerChronicAndAcute()
        Dim s As Scenario = TwoPollutants("All", True)
        Assert.Contains("All Risk Calculated", s.Run())
        Scenario.Near(0.25 * CancerPerUnit, s.Value("TCancerRiskSumByRec.csv", 0, "RISK_SUM"))
        Scenario.Near(0.625, s.Value("TNCChronicRiskSumByRec.csv", 0, "MAXHI"))
        Scenario.Near(5.5, s.Value("TNCAcuteRiskSumByRec.csv", 0, "MAXHI"))
        Assert.False(File.Exists(Path.Combine(s.Folder, "out", "TNCChronic8HrRisk.csv")))
        Assert.Contains("HRA ran successfully", File.ReadAllText(Path.Combine(s.Folder, "out", "TOutput.txt")))
    End Sub

    <Fact>
    Public Sub ReceptorIndexWritesOnlyThatReceptor()
        Dim s As Scenario = TwoPollutants("NCChronic", True)
        ' Receptor 2 has period 1 for both pollutants, so RESP is 1/4 + 1/2 = 0.75, and each
        ' pollutant keeps one row for it.
        s.SetValue("ReceptorIndex", "2")
        s.Run()
        Assert.Equal({"2", "2"}, s.Rows("TNCChronicRisk.csv").Select(Function(r) r("REC")))
        Dim sums = s.Rows("TNCChronicRiskSumByRec.csv")
        Assert.Equal("2", sums.Single()("REC"))
        Scenario.Near(1 / 4 + 1 / 2, Double.Parse(sums(0)("RESP"), Globalization.CultureInfo.InvariantCulture))
    End Sub

    <Fact>
    Public Sub SingleSourcesAppendToTheBySourceFile()
        Dim s As Scenario = TwoPollutants("NCAcute", True)
        s.SetValue("SourceName", "S1")
        s.Run()
        s.SetValue("SourceName", "S2")
        s.SetValue("Append", "Y")
        ' Only this second run has Append set, so S2's rows follow S1's in the by-source file
        ' instead of replacing them.
        s.Run()
        Scenario.Near(5.5, s.Value("S2.TNCAcuteRiskSumByRec.csv", 0, "CNS"))
        Dim bySource = s.Rows("TNCAcuteRiskSumByRecBySrc.csv")
        Assert.Equal({"S1", "S1", "S1", "S2", "S2", "S2"}, bySource.Select(Function(r) r("SRC")))
        ' Row 3 is S2's first receptor, at 10/2 + 4/8 = 5.5, the same as S1's because only the
        ' source name changed.
        Scenario.Near(5.5, Double.Parse(bySource(3)("CNS"), Globalization.CultureInfo.InvariantCulture))
    End Sub

    <Fact>
    Public Sub TheGLCAdjustmentIsForWorkersOnly()
        ' The resident expects factor 1, so the GLC adjustment is ignored for residents. The
        ' worker gets the factor 2 and 250 of the 350 days that CancerPerUnit assumes.
        For Each receptor In {("Resident", 1.0), ("Worker", 2 * 250 / 350)}
            Dim s As Scenario = TwoPollutants("Cancer", False)
            s.SetValue("RiskScenario/ReceptorType", receptor.Item1)
            s.SetValue("Pathways/Inhalation/UseAdj", "Y")
            s.SetValue("Pathways/Inhalation/GLCAdjustmentFactor", "2")
            s.Run()
            Scenario.Near(0.05 * CancerPerUnit * receptor.Item2, s.Value("TCancerRisk.csv", 0, "INH_RISK"))
        Next
    End Sub

    ''' <summary>
    ''' Derived with RMP rates ranks and reports inhalation with the long-term rates; in AERMOD mode
    ''' the reported risk comes from the worker cancer plot file (here the hourly one) when it is on.
    ''' </summary>
    <Theory>
    <InlineData(True, 1.0)>
    <InlineData(False, 0.05)>
    Public Sub DerivedInhalationUsesTheLongTermRatesAndTheWorkerCancerFile(Aermod As Boolean, Risk As Double)
        Dim s As Scenario = TwoPollutants("Cancer", Aermod)
        s.SetValue("RiskScenario/IntakeRatePercentile", "Derived")
        s.SetValue("Pathways/Inhalation/DBRType", "RMP")
        s.SetValue("Pathways/Inhalation/USEPOSTFILECAN", "Y")
        ' The fourth plot column, the worker cancer file, is the hourly file here. So in AERMOD
        ' mode P0's receptor 0 gives 10*0.1 = 1.0 units, instead of the 0.05 the period file gives
        ' without AERMOD.
        s.GlcColumns = "period{0}.txt,hourly{0}.txt,period{0}.txt,hourly{0}.txt,P{0}"
        s.Run()
        Scenario.Near(Risk * CancerPerUnit, s.Value("TCancerRisk.csv", 0, "INH_RISK"))
    End Sub

    <Fact>
    Public Sub AnOutputFolderThatIsMissingIsReportedOnTheConsole()
        Dim s As Scenario = TwoPollutants("Cancer", True)
        ' Run creates only the out folder, so the folder named here does not exist, and the
        ' printed message must name it.
        s.SetValue("Output", "absent-folder")
        Dim printed As String = s.Run()
        Assert.Contains("Error Reading Input File", printed)
        Assert.Contains("absent-folder", printed)
    End Sub

    <Theory>
    <InlineData(-0.25, 30, 0.25, 2, 0, 14, 14, 0)>
    <InlineData(-0.25, 70, 0.25, 2, 0, 14, 0, 54)>
    <InlineData(-0.25, 9, 0.25, 2, 7, 0, 0, 0)>
    <InlineData(16, 25, 0, 0, 0, 0, 0, 25)>
    <InlineData(1, 5, 0, 1, 4, 0, 0, 0)>
    Public Sub ExposureYearsFallInTheirAgeBins(StartAge As Single, Duration As Single, T3 As Single, A0to2 As Single, A2to9 As Single, A2to16 As Single, A16to30 As Single, A16to70 As Single)
        ' EDBinDistributions fills shared [Global] fields, which is one reason the assembly turns
        ' off parallel test runs.
        EDBinDistributions(StartAge, Duration)
        ' Worked cases: starting at -0.25 for 30 years gives 0.25, 2, 14 in 2-16 and 14 in 16-30.
        ' Seventy years puts 54 in 16-70 instead. Nine years puts 7 in 2-9. Starting at 16 for 25
        ' years fills only 16-70.
        Assert.Equal({T3, A0to2, A2to9, A2to16, A16to30, A16to70},
                     {[Global].ged3rdTrimester, [Global].ged0to2, [Global].ged2to9, [Global].ged2to16, [Global].ged16to30, [Global].ged16to70})
    End Sub
End Class
