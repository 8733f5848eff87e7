''' <summary>
''' The pathway modules: each through the program on a scenario with only that pathway and
''' inhalation on, against values worked out from the issue's formulas, then the rules the jobs
''' rest on.
''' </summary>
Public Class PathwayTests
    ' One pollutant at 1 ug/m3 (receptor 1), oral potency 2, half-life 700 days, GRAF 1,
    ' deposition 0.02, from the third trimester for 30 years, 350 days a year, HighEnd rates.
    Const Dep As Double = 0.02
    Const Water As Double = 0.1 ' water and pasture concentrations of the pathway receptor file
    ''' <summary>
    ''' This is the share of the year a resident is exposed; Cancer multiplies it in, while Chronic
    ''' leaves it out.
    ''' </summary>
    Const EFShare As Double = 350 / 365

    ''' <summary>Soil concentration after 70 years: Eggs.vb's base_ratio.</summary>
    Private Shared Function Soil(Conc As Double, SD As Double) As Double
        ' k is the first-order loss rate per day derived from the 700-day half-life.
        Dim k As Double = 0.693 / 700
        ' 25550 days is 70 years and 86400 is the seconds in a day. The factor (T - (1 -
        ' e^-kT)/k)/(kT) is the mean over T of the accumulated load (1 - e^-kt)/k, so this gives
        ' the 70-year average. SD is 0.01 for soil and dermal, and 0.15 for crops and animals.
        Return Conc * Dep * 86400 * (25550 - (1 - Math.Exp(-k * 25550)) / k) / (k * SD * 1333 * 25550)
    End Function

    ''' <summary>A water body of 10000 m2, 5e7 kg, 12 changes a year.</summary>
    Private Shared Function WaterBody(Conc As Double) As Double
        ' This takes a year of deposition in seconds on 10000 m2 and spreads it over 5e7 kg and 12
        ' changes. For example, Water = 0.1 gives 630720000/600000000 = 1.0512.
        Return Conc * Dep * 86400 * 10000 * 365 / (50000000.0 * 12)
    End Function

    ''' <summary>Cancer of a unit dose factor: rates times 10, 10, 3, 1 and the years 0.25, 2, 14, 14, over 70.</summary>
    Private Shared Function Cancer(FI As Double()) As Double
        ' The leading 2 is the potency of column 4. FI follows the bin order third trimester, 0-2,
        ' 2-9, 2-16, 16-30, 16-70. The 2-9 and 16-70 rates go unused because a 30-year resident
        ' starting at -0.25 has no years there.
        Return 2 * EFShare * (FI(0) * 10 * 0.25 + FI(1) * 10 * 2 + FI(3) * 3 * 14 + FI(4) * 14) / 70
    End Function

    Private Shared Function Chronic(FI As Double()) As Double
        ' The weights 2, 14 and 54 years sum to 70, so this is a time-weighted mean rate with no
        ' potency, days share or trimester.
        Return (FI(1) * 2 + FI(3) * 14 + FI(5) * 54) / 70
    End Function

    Private Shared Function Run(ParamArray Pathways As String()) As Scenario
        ' Build leaves the scenario unrun so that a test can change settings first.
        Dim s As Scenario = Build(Pathways)
        s.Run()
        Return s
    End Function

    Private Shared Function Build(ParamArray Pathways As String()) As Scenario
        ' Inhalation is always on, and every pathway named here is turned on beside it.
        Dim s As New Scenario("All")
        For Each p As String In Pathways
            s.SetValue("Pathways/PathwaysEnabled/" & p, "Y")
        Next
        For Each setting In {("Deposition", "0.02"), ("SoilMixingRate", "0.01"), ("DermalClimate", "Mixed"), ("BeefFractionFromGrazing", "1"), ("DairyFractionFromGrazing", "1")}
            s.SetValue("Pathways/" & setting.Item1, setting.Item2)
        Next
        For Each body As String In {"HumanWater", "BeefDairyWater", "PigChickenEggsWater"}
            s.SetValue("Pathways/" & body & "/SurfaceArea", "10000")
            s.SetValue("Pathways/" & body & "/WaterVolume", "50000000")
            s.SetValue("Pathways/" & body & "/VolumeChangesPerYear", "12")
        Next
        For Each f As String In {"HumanWater/FractionFromContamSource", "BeefDairyWater/FractionFromContamSourceBeef", "BeefDairyWater/FractionFromContamSourceDairy",
                                 "PigChickenEggsWater/FractionFromContamSourcePig", "PigChickenEggsWater/FractionFromContamSourceChicken", "PigChickenEggsWater/FractionFromContamSourceEggs", "Egg/FractionFeedOnsiteContaminated",
                                 "Pig/FractionFeedOnsiteContaminated", "Pig/Leafy", "Chicken/FractionFeedOnsiteContaminated", "Chicken/Leafy"}
            ' Every fraction from the contaminated source is 1, so only the homegrown and animal
            ' fractions of 0.1 set below scale the expected values.
            s.SetValue("Pathways/" & f, "1")
        Next
        For Each f As String In {"Pig/Exposed", "Pig/Protected", "Pig/Root", "Chicken/Exposed", "Chicken/Protected", "Chicken/Root"}
            ' Pig and chicken feed is leafy only, so FarmAnimals models their feed with the leafy
            ' term alone.
            s.SetValue("Pathways/" & f, "0")
        Next
        ' These off-ground shares are the Ground column of FarmAnimals: 0.5 for pigs and 0.05 for
        ' chickens and eggs, while cattle use 1.
        s.SetValue("Pathways/Pig/FractionEatenOffGround", "0.5")
        s.SetValue("Pathways/Chicken/FractionEatenOffGround", "0.05")
        s.SetValue("Pathways/Egg/FractionEatenOffGround", "0.05")
        For Each h As String In {"Homegrown/Leafy", "Homegrown/Exposed", "Homegrown/Protected", "Homegrown/Root", "AnimalFractions/Beef", "AnimalFractions/Dairy", "AnimalFractions/Pork", "AnimalFractions/Poultry", "AnimalFractions/Eggs"}
            ' These fractions are the source of the 0.1 factor in every crop and animal
            ' expectation.
            s.SetValue("Pathways/" & h, "0.1")
        Next
        ' Receptor 1 of the plot files gets 1 ug/m3, the concentration all the expectations use.
        Dim p0 As String() = s.AddPollutant({1, 2, 0.5})
        ' Columns 4, 74 and 75 hold potency 2, half-life 700 and GRAF 1. The values of 65-68
        ' reappear as the four crop uptake factors of HomegrownCropsAreSummed, 69-73 as the dairy,
        ' egg, chicken, beef and pig factors of FarmAnimals, 78 as the dermal 0.03, and 94 and 95
        ' as the milk factors 0.5 and 0.2.
        For Each c In {(4, "2"), (74, "700"), (75, "1"), (78, "0.03"), (65, "0.01"), (66, "0.005"), (67, "0.002"), (68, "0.004"),
                       (69, "0.002"), (70, "0.02"), (71, "0.003"), (72, "0.001"), (73, "0.005"), (94, "0.5"), (95, "0.2")}
            p0(c.Item1) = c.Item2
        Next
        ' The order is water, fish, pasture, so fish stays 0.
        s.PathwayConc(0) = {Water, 0, Water}
        Return s
    End Function

    ''' <summary>Tier 2 on, with every one of its switches off.</summary>
    Private Shared Function Tier2(s As Scenario) As Scenario
        s.SetValue("RiskScenario/Tier2On", "Y")
        ' With every switch off, Tier 2 changes nothing until a test turns one back on.
        For Each switch As String In {"EFOn", "Soil/TfOn", "Inhalation/IROn", "Inhalation/FAHOn", "PCEIROn", "Fish/TfOn"}
            s.SetValue("Tier2/" & switch, "N")
        Next
        Return s
    End Function

    ''' <summary>Asserts the cancer risk and chronic dose of receptor 1 for a dose factor Cm and its rates.</summary>
    Private Shared Sub Check(s As Scenario, Name As String, Cm As Double, FI As Double())
        ' Output columns carry the pathway's name, so Name selects, for example, SOIL_RISK and
        ' SOIL_DOSE from receptor 1's row.
        Scenario.Near(Cm * Cancer(FI), s.Value("TCancerRisk.csv", 0, Name & "_RISK"))
        Scenario.Near(Cm * Chronic(FI), s.Value("TNCChronicRisk.csv", 0, Name & "_DOSE"))
    End Sub

    <Fact>
    Public Sub SoilIngestion()
        ' Soil ingestion uses the 70-year soil level at SD 0.01 with the HighEnd soil rates in bin
        ' order.
        Check(Run("Soil"), "SOIL", Soil(1, 0.01) * 0.000000001, {1.4, 40, 20, 10, 1.4, 1.4})
    End Sub

    <Fact>
    Public Sub DermalAbsorptionInAMixedClimate()
        ' Dermal is the soil term scaled by 0.74 for a Mixed climate and by the 0.03 of column 78,
        ' using the HighEnd dermal rates.
        Check(Run("Dermal"), "DERMAL", Soil(1, 0.01) * 0.74 * 0.03 * 0.000000001, {6.3, 18, 16, 13, 6.3, 6.3})
    End Sub

    <Fact>
    Public Sub DrinkingWater()
        ' The expected value is 1.0512 * 1e-6 with the HighEnd drinking-water rates that WaterCalc
        ' holds; the contaminated-source fraction is 1.
        Check(Run("Water"), "WATER", WaterBody(Water) * 0.000001, {45, 110, 60, 50, 45, 45})
    End Sub

    <Fact>
    Public Sub HomegrownCropsAreSummed()
        Dim s As Scenario = Run("HomegrownCrop")
        ' One day's deposition is 0.02*86400 = 1728.
        Dim Csoil As Double = 1 * Dep * 86400
        Dim Cs As Double = Soil(1, 0.15)
        ' Leafy takes 1 - e^-4.5 of the deposit, and exposed takes half of it with 1 - e^-9.
        ' Protected and root get only uptake from the SD 0.15 soil. Each crop has its own rates.
        Dim crops = {(Csoil * (1 - Math.Exp(-4.5)) + Cs * 0.01, {2.9, 6.4, 4.5, 3.6, 2.9, 3.0}),
                     (Csoil * 0.5 * (1 - Math.Exp(-9)) + Cs * 0.005, {5.4, 14, 9.3, 7.5, 5.4, 5.0}),
                     (Cs * 0.002, {3.3, 9.4, 6.3, 5.0, 3.3, 3.1}),
                     (Cs * 0.004, {3.3, 8.4, 5.6, 4.5, 3.3, 3.0})}
        ' Each crop is scaled by its homegrown fraction 0.1 and by 1e-6 before the crops are
        ' added.
        Scenario.Near(crops.Sum(Function(c) c.Item1 * 0.1 * 0.000001 * Cancer(c.Item2)), s.Value("TCancerRisk.csv", 0, "CROP_RISK"))
        Scenario.Near(crops.Sum(Function(c) c.Item1 * 0.1 * 0.000001 * Chronic(c.Item2)), s.Value("TNCChronicRisk.csv", 0, "CROP_DOSE"))
    End Sub

    ''' <summary>Tissue of an animal breathing 1 ug/m3 and drinking the water body of the receptor file.</summary>
    <Theory>
    <InlineData("Beef", "BEEF", 0.001, 107, 45, 8.7, 0.05, 1, 3.2, 8.0, 5.4, 4.4, 3.2, 2.6)>
    <InlineData("Dairy", "DAIRY", 0.002, 122, 80, 22, 0.05, 1, 20, 95, 45, 35, 20, 14)>
    <InlineData("Pig", "PIG", 0.005, 8.2, 8.7, 3.4, 0.04, 0.5, 1.6, 3.3, 2.4, 2.0, 1.6, 1.3)>
    <InlineData("Chicken", "CHICKEN", 0.003, 0.4, 0.23, 0.12, 0.02, 0.05, 2.4, 5.4, 3.8, 3.2, 2.4, 2.0)>
    <InlineData("Egg", "EGG", 0.02, 0.4, 0.23, 0.12, 0.02, 0.05, 4.2, 15, 9.4, 8.1, 4.2, 3.4)>
    Public Sub FarmAnimals(Pathway As String, Name As String, Tco As Double, Air As Double, Drink As Double, Feed As Double, SoilShare As Double, Ground As Double, F0 As Double, F1 As Double, F2 As Double, F3 As Double, F4 As Double, F5 As Double)
        ' Cattle graze the pasture of the receptor file (0.1, also their air); pigs and chickens
        ' eat leafy feed grown in the 1 ug/m3 air, as do the hens of the eggs.
        Dim conc As Double = If(Air > 100, Water, 1)
        ' The feed is built like the leafy crop of HomegrownCropsAreSummed.
        Dim pasture As Double = conc * Dep * 86400 * (1 - Math.Exp(-4.5)) + Soil(conc, 0.15) * 0.01
        ' Tco multiplies the air, water, feed and soil intakes. For pigs, for example, Ground 0.5
        ' and SoilShare 0.04 scale the soil term.
        Dim tissue As Double = Tco * (Air * conc + Drink * WaterBody(Water) + Feed * pasture + Feed * Ground * SoilShare * Soil(conc, 0.15))
        ' The AnimalFractions share of 0.1 and 1e-6 turn tissue into the dose factor that Check
        ' expects.
        Check(Run(Pathway), Name, tissue * 0.1 * 0.000001, {F0, F1, F2, F3, F4, F5})
    End Sub

    <Fact>
    Public Sub MothersMilkFromInhalationAndSoil()
        Dim s As Scenario = Run("MothersMilk", "Soil")
        ' The mother's 16-30 rates: 335 m3 of air, 1.4 mg of soil.
        Dim milk As Double = (0.5 * 1 * 335 * 0.000001 + 0.2 * Soil(1, 0.01) * 0.000000001 * 1.4) * 0.1535
        ' Milk counts only in the 0-2 bin: the days share times potency 2, age factor 10 and 2
        ' years, over 70.
        Scenario.Near(milk * EFShare * 2 * 10 * 2 / 70, s.Value("TCancerRisk.csv", 0, "MMILK_RISK"))
        ' The chronic dose is the milk level itself, with no age weighting.
        Scenario.Near(milk, s.Value("TNCChronicRisk.csv", 0, "MMILK_DOSE"))
    End Sub

    <Fact>
    Public Sub DerivedTakesHighEndRatesForTheTwoLargestPathwaysOnly()
        Dim s As Scenario = Build("Soil", "Dermal", "Water")
        s.SetValue("RiskScenario/IntakeRatePercentile", "Derived")
        s.Run()
        Dim row = s.Rows("TNCChronicRisk.csv")(0)
        Assert.Equal({"INHALATION", "SOIL", "WATER"}, {row("1ST_DRIVER"), row("2ND_DRIVER"), row("3RD_DRIVER")})
        ' Soil is a driver and keeps the HighEnd rates. Dermal is not among the drivers, so the
        ' next check gives it the lower list.
        Scenario.Near(Soil(1, 0.01) * 0.000000001 * Chronic({1.4, 40, 20, 10, 1.4, 1.4}), s.Value("TNCChronicRisk.csv", 0, "SOIL_DOSE"))
        Scenario.Near(Soil(1, 0.01) * 0.74 * 0.03 * 0.000000001 * Chronic({3.2, 9, 8, 6.5, 3.2, 3.2}), s.Value("TNCChronicRisk.csv", 0, "DERMAL_DOSE"))
    End Sub

    ''' <summary>
    ''' Chicken and eggs of hens alike, with Tier 2 rates of 1 and 365 days, give equal doses and
    ''' risks: Derived ranks both, for the mother's milk and for the drivers.
    ''' </summary>
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub DerivedRanksTwoPathwaysWithEqualDoses(Aermod As Boolean)
        ' Chicken and Egg then differ by pathway only. With column 71 copied from 70 and both fed
        ' leafy feed with ground share 0.05, their doses tie.
        Dim s As Scenario = Tier2(Build("Chicken", "Egg", "MothersMilk"))
        s.SetValue("AERMODMode", If(Aermod, "Y", "N"))
        s.SetValue("RiskScenario/IntakeRatePercentile", "Derived")
        s.SetValue("Tier2/EFOn", "Y")
        s.SetValue("Tier2/EF", "365")
        s.SetValue("Tier2/PCEIROn", "Y")
        For Each list As String In {"Chicken/HighEnd", "Chicken/Mean", "Egg/HighEnd", "Egg/Mean"}
            s.SetValue("Tier2/" & list, "1,1,1,1,1,1")
        Next
        s.Pollutants(0)(71) = s.Pollutants(0)(70)
        ' Less milk, so that chicken and eggs come first.
        s.Pollutants(0)(94) = "0.005"
        s.Pollutants(0)(95) = "0.005"
        s.Run()
        Assert.Contains("HRA ran successfully", File.ReadAllText(Path.Combine(s.Folder, "out", "TOutput.txt")))
        ' The chronic file names inhalation first, then the two largest doses.
        For Each result In {("TCancerRisk.csv", "_RISK", "1ST_DRIVER", "2ND_DRIVER"), ("TNCChronicRisk.csv", "_DOSE", "2ND_DRIVER", "3RD_DRIVER")}
            Dim row = s.Rows(result.Item1)(0)
            ' EGG and MMILK must both be nonzero so that the tie and the ranking are not among
            ' zeros.
            Assert.NotEqual(0, s.Value(result.Item1, 0, "EGG" & result.Item2))
            Assert.NotEqual(0, s.Value(result.Item1, 0, "MMILK" & result.Item2))
            Assert.Equal(row("EGG" & result.Item2), row("CHICKEN" & result.Item2))
            ' The tie leaves the order of the two undetermined, so they are compared after
            ' sorting.
            Assert.Equal({"CHICKEN", "EGG"}, {row(result.Item3), row(result.Item4)}.OrderBy(Function(d) d))
        Next
    End Sub

    ''' <summary>A Tier 2 list of intake rates with fewer than six values fails the run instead of giving zeros.</summary>
    <Theory>
    <InlineData("Egg", "PCEIROn", "Egg/HighEnd")>
    <InlineData("Fish", "Fish/TfOn", "Fish/HighEnd")>
    <InlineData("Inhalation", "Inhalation/IROn", "Inhalation/HighEnd")>
    Public Sub AShortTier2ListFailsTheRun(Pathway As String, Switch As String, List As String)
        Dim s As Scenario = Tier2(Build(Pathway))
        s.SetValue("Tier2/" & Switch, "Y")
        ' The full list must log success and the two-value list must not; both runs use the same
        ' folder.
        For Each values As String In {"1,1,1,1,1,1", "1,1"}
            s.SetValue("Tier2/" & List, values)
            s.Run()
            Assert.Equal(values.Split(","c).Length = 6, File.ReadAllText(Path.Combine(s.Folder, "out", "TOutput.txt")).Contains("HRA ran successfully"))
        Next
    End Sub

    <Fact>
    Public Sub SoilGivesZerosForAZeroHalfLife()
        ' The calc functions read the age bins from shared fields, so the bins are set first.
        EDBinDistributions(-0.25, 30)
        ' A nonzero result at 700 days shows that the zeros below come from the half-life alone.
        Assert.NotEqual(0, SoilCalc(False, 1, 2, "Resident", "HighEnd", 250, 0.01, Dep, "HighEnd", "HighEnd", 700, 1).Cancer)
        Dim r As SoilRisk = SoilCalc(False, 1, 2, "Resident", "HighEnd", 250, 0.01, Dep, "HighEnd", "HighEnd", 0, 1)
        Assert.Equal({0.0, 0.0, 0.0, 0.0}, {r.Cancer, r.ChronicDose, r.MMCancerDose, r.MMChronicDose})
    End Sub

    <Fact>
    Public Sub WaterExposureFrequencyOfWorkersAndTier2()
        EDBinDistributions(-0.25, 30)
        Dim doc As New XmlDocument()
        doc.LoadXml("<Tier2><EFOn>Y</EFOn><EF>200</EF></Tier2>")
        ' WaterCalc reads the Tier 2 exposure frequency from this shared node list, which gives
        ' 200 days.
        [Global].xmlTier2 = doc.GetElementsByTagName("Tier2")
        Dim resident As Double = WaterCalc(False, Water, 2, "Resident", "HighEnd", 250, Dep, "HighEnd", "HighEnd", 10000, 50000000, 12, 1).Cancer
        Scenario.Near(WaterBody(Water) * 0.000001 * Cancer({45, 110, 60, 50, 45, 45}), resident)
        ' A worker without Tier 2 gets the WorkerEF of 250 days, which is 250/350 of the
        ' resident's risk.
        Scenario.Near(resident * 250 / 350, WaterCalc(False, Water, 2, "Worker", "HighEnd", 250, Dep, "HighEnd", "HighEnd", 10000, 50000000, 12, 1).Cancer)
        ' With Tier 2 on, the node's 200 days replace the 250.
        Scenario.Near(resident * 200 / 350, WaterCalc(True, Water, 2, "Worker", "HighEnd", 250, Dep, "HighEnd", "HighEnd", 10000, 50000000, 12, 1).Cancer)
    End Sub

    <Fact>
    Public Sub DermalLoadFollowsTheClimateAndWorkersGet250Days()
        EDBinDistributions(-0.25, 30)
        Dim warm As Double = DermalCalc(False, 1, 2, "Resident", "HighEnd", 0.01, Dep, "HighEnd", "HighEnd", 700, 0.03, "Warm").Cancer
        ' The expected ratios to Warm are Mixed 0.74, Cold 0.51 and Hot 0, and the worker is Warm
        ' with 250 days. Rounding to six places lets Assert.Equal compare exactly.
        Assert.Equal({1, 0.74, 0.51, 0, Math.Round(250 / 350, 6)},
                     {"Warm", "Mixed", "Cold", "Hot", "Worker"}.Select(Function(c) Math.Round(DermalCalc(False, 1, 2, If(c = "Worker", c, "Resident"), "HighEnd", 0.01, Dep, "HighEnd", "HighEnd", 700, 0.03, If(c = "Worker", "Warm", c)).Cancer / warm, 6)))
    End Sub

    <Fact>
    Public Sub CropsWithoutUptakeKeepOnlyTheirDepositionShare()
        Dim Csoil As Double = 1 * Dep * 86400
        ' With a zero uptake factor the soil term drops out, so leafy keeps only its deposition
        ' part.
        Scenario.Near(Csoil * (1 - Math.Exp(-4.5)) * 0.1 * 0.000001 * Chronic({2.9, 6.4, 4.5, 3.6, 2.9, 3.0}),
                      LeafyCalc(False, 1, 2, "Resident", "HighEnd", 250, 0.15, Dep, "HighEnd", "HighEnd", 700, 1, 0, 0.1).ChronicDose)
        Scenario.Near(Csoil * 0.5 * (1 - Math.Exp(-9)) * 0.1 * 0.000001 * Chronic({5.4, 14, 9.3, 7.5, 5.4, 5.0}),
                      ExposedCalc(False, 1, 2, "Resident", "HighEnd", 250, 0.15, Dep, "HighEnd", "HighEnd", 700, 1, 0, 0.1).ChronicDose)
        ' Protected and root get nothing but uptake, so with none they give exactly zero.
        Assert.Equal(0, ProtectedCalc(False, 1, 2, "Resident", "HighEnd", 250, 0.15, Dep, "HighEnd", "HighEnd", 700, 1, 0, 0.1).ChronicDose)
        Assert.Equal(0, RootCalc(False, 1, 2, "Resident", "HighEnd", 250, 0.15, Dep, "HighEnd", "HighEnd", 700, 1, 0, 0.1).ChronicDose)
    End Sub

    <Fact>
    Public Sub AnimalsWithoutWaterFeedOrSoilGetOnlyTheirAirShare()
        ' With the water, feed and soil inputs zero, pork is Tco 0.005 times the 8.2 air intake at
        ' 1 ug/m3; beef uses 0.001 and 107.
        Scenario.Near(0.005 * 8.2 * 1 * 0.1 * 0.000001 * Chronic({1.6, 3.3, 2.4, 2.0, 1.6, 1.3}),
                      PorkCalc(False, 1, Water, 2, "Resident", "HighEnd", 250, 0.15, Dep, "HighEnd", "HighEnd", 700, 1, 10000, 50000000, 12, 0, 0, 0, 0.1, 0.005, 0.01, 0.005, 0.002, 0.004, 1, 1, 1, 1).ChronicDose)
        Scenario.Near(0.001 * 107 * 1 * 0.1 * 0.000001 * Chronic({3.2, 8.0, 5.4, 4.4, 3.2, 2.6}),
                      BeefCalc(False, 1, Water, 2, "Resident", "HighEnd", 250, 0.15, Dep, "HighEnd", "HighEnd", 700, 1, 10000, 50000000, 12, 0, 0, 0, 0.1, 0.01, 0.001).ChronicDose)
    End Sub

    <Fact>
    Public Sub NoMilkRiskWithoutTheFirstTwoYears()
        EDBinDistributions(-0.25, 30)
        Assert.NotEqual(0, MMotherCancerCalc(False, 2, "HighEnd", "HighEnd", 0.5, 0.2, 0.0003, 0.0001))
        ' Starting at 16 puts no years in 0-2, the only bin that milk cancer uses.
        EDBinDistributions(16, 25)
        Assert.Equal(0, MMotherCancerCalc(False, 2, "HighEnd", "HighEnd", 0.5, 0.2, 0.0003, 0.0001))
        ' The chronic dose ignores the bins: (0.5*0.0003 + 0.2*0.0001)*0.1535 = 2.6095e-5.
        Scenario.Near((0.5 * 0.0003 + 0.2 * 0.0001) * 0.1535, MMotherChronicCalc("HighEnd", "HighEnd", 0.5, 0.2, 0.0003, 0.0001))
    End Sub
End Class
