' Writes one cancer-risk CSV row for each record in the GLCList file. Each row holds the
' per-pathway risks from the pathway calculators and their sum. Records are paired with rows of
' rectArrayPol by position, starting at row 2, and every concentration is scaled by column 77 of
' that row before use. For the Derived method the pathways run up to three times: a first pass at
' the high-end percentile, an optional pass that ranks mother's-milk doses to choose their
' percentiles, and a final pass that ranks the pathway risks and raises the top two to HighEnd
' while the rest use Mean. Pathway results are kept in variables declared once for the whole loop,
' so each pass reads what the previous pass left. The output file is opened before the loop,
' closed after it, and its path is written to sboutlog.
Imports System.IO
Imports System.Math

Partial Module Main
    ''' <summary>
    ''' Takes no parameters and returns nothing. Its inputs are module-level settings such as
    ''' CalcMethod, DBRType1, the Flag switches and the pathway parameters, and its outputs are the
    ''' CSV file and a line in sboutlog.
    ''' </summary>
    Sub CancerCalculateRisk()


        ' The milk pass and the final pass both refresh this dose, so by the time
        ' MMotherCancerCalc reads it, it reflects the newest percentile choice.
        Dim MMCancerInh As Double
        ' These are declared once before the loop, so each starts at 0 and carries over from one
        ' record to the next. A pathway whose Flag is off is never assigned and stays 0, so the
        ' `<> 0` tests keep it out of both rankings and it adds nothing to RISK_SUM. The Cancer
        ' values are the per-pathway risks written to the file, and the MMCancer values are the
        ' per-pathway doses that feed the mother's-milk calculation.
        Dim MMCancerInhRank, MMCancerSoil, MMCancerDermal, MMCancerBeef, MMCancerProduce, MMCancerDairy, MMCancerEggs, MMCancerPoultry, MMCancerPork, MMCancerWater, MMCancerFish, CancerInhalationRisk, CancerSoilRisk, CancerDermalRisk, CancerMMilkRisk, CancerBeefRisk, CancerProduceRisk, CancerDairyRisk, CancerEggsRisk, CancerPoultryRisk, CancerPorkRisk, CancerWaterRisk, CancerFishRisk As Double
        ' j counts the records read so far, and record j uses rectArrayPol row j + 2. The first
        ' record reads row 2 and the fifth reads row 6, so the GLCList records must be in the same
        ' order as the pollutant rows.
        Dim j As Integer = 0
        Dim HeadSeparator, Header, LineRecord As String

        ' Opening a StreamWriter on a path creates the file or overwrites an existing file of that
        ' name, so a rerun with the same OutputPath and Title replaces the earlier results.
        Dim CancerTab As StreamWriter = New StreamWriter(OutputPath & "\" & Title & "CancerRisk.csv")

        ' One separator joins the header fields and every data field. It must stay a comma,
        ' because the column header below is a hard-coded comma-separated list.
        HeadSeparator = ","

        ' The first output line is a title line that starts with an asterisk and carries the
        ' version, the run date and the input file name. The column header follows as the second
        ' line.
        Header = "*HARP - HRACalc v" & version & " " & currdate & " - Cancer Risk -" & FileInputName
        CancerTab.WriteLine(Header)
        ' The data fields are written in exactly this order, 26 columns in all, so any change to
        ' the fields concatenated into LineRecord below must be mirrored here.
        Header = "INDEX,GRP1,GRP2,POLID,POLABBREV,CONC,RISK_SUM,SCENARIO,DETAILS,INH_RISK,SOIL_RISK,DERMAL_RISK,MMILK_RISK,WATER_RISK,FISH_RISK,CROP_RISK,BEEF_RISK,DAIRY_RISK,PIG_RISK,CHICKEN_RISK,EGG_RISK,1ST_DRIVER,2ND_DRIVER,PASTURE_CONC,FISH_CONC,WATER_CONC"
        CancerTab.WriteLine(Header)

        ' Each GLCList record becomes one result row. The Using block disposes the parser when the
        ' loop ends, including when a calculation throws.
        Using TFP As New FileIO.TextFieldParser(GLCList)

            TFP.TextFieldType = FileIO.FieldType.Delimited
            ' Fields split only on commas. TextFieldParser honours quoted fields by default, so a
            ' quoted value that contains a comma stays one field.
            TFP.Delimiters = New String() {","}


            Do Until TFP.EndOfData
                ' Fields 0 to 5 and 7 to 9 are indexed directly, so each record needs at least ten
                ' fields or the access throws.
                Dim currentRow As String() = TFP.ReadFields()
                ' The first four fields are copied as text. The fifth is wrapped in double quotes
                ' (Chr(34)) so a comma inside it stays in one CSV field. The sixth goes through
                ' Val, so a non-numeric concentration is written as 0 rather than as text.
                LineRecord = currentRow(0).ToString & HeadSeparator & currentRow(1).ToString & HeadSeparator & currentRow(2).ToString & HeadSeparator & currentRow(3).ToString & HeadSeparator & Chr(34) & currentRow(4).ToString & Chr(34) & HeadSeparator & Val(currentRow(5)).ToString & HeadSeparator

                ' Every concentration is multiplied by the same factor from column 77 of the
                ' matching pollutant row, and Val turns a blank or non-numeric cell into 0. For
                ' example, a CONC of 2.5 and a column-77 value of 0.4 give Inh_Air_Pol = 1.0.
                Dim Inh_Air_Pol As Double = Val(currentRow(5)) * Val(rectArrayPol(j + 2, 77))
                ' The pasture, fish and water concentrations come from fields 7, 8 and 9. They are
                ' also written back out, scaled, in the last three columns.
                Dim Pasture_Conc_Pol As Double = Val(currentRow(7)) * Val(rectArrayPol(j + 2, 77))
                Dim Fish_Conc_Pol As Double = Val(currentRow(8)) * Val(rectArrayPol(j + 2, 77))
                Dim water_conc_Pol As Double = Val(currentRow(9)) * Val(rectArrayPol(j + 2, 77))

                ' This sets the percentile for the first pass. A CalcMethod outside these three
                ' leaves IntakePercentile at whatever value it already held.
                Select Case CalcMethod
                    Case "HighEnd"
                        IntakePercentile = "HighEnd"
                    Case "Mean"
                        IntakePercentile = "Mean"
                    Case "Derived"
                        ' Derived runs its first pass at HighEnd. In Derived mode every enabled
                        ' pathway is recomputed in the final pass, so these first-pass results
                        ' serve only to rank the pathways.
                        IntakePercentile = "HighEnd"
                End Select
                Dim InhDBRType As String
                ' Only RMP with HighEnd keeps RMP. RMP with Derived or Mean falls to LongTerm24HR,
                ' as does any unlisted DBRType1. Every inhalation pass uses InhDBRType, so the
                ' derived ranking and the reported risk come from the same rates.
                If DBRType1 = "RMP" And CalcMethod = "Derived" Then
                    InhDBRType = "LongTerm24HR"
                ElseIf DBRType1 = "RMP" And CalcMethod = "HighEnd" Then
                    InhDBRType = "RMP"
                ElseIf DBRType1 = "LongTerm24HR" Then
                    InhDBRType = "LongTerm24HR"
                ElseIf DBRType1 = "SedentaryPassive8HR" Then
                    InhDBRType = "SedentaryPassive8HR"
                ElseIf DBRType1 = "Light8HR" Then
                    InhDBRType = "Light8HR"
                ElseIf DBRType1 = "Moderate8HR" Then
                    InhDBRType = "Moderate8HR"
                Else
                    InhDBRType = "LongTerm24HR"
                End If

                '***Inhalation
                If FlagInh = True Then
                    ' In the first pass both percentile slots receive IntakePercentile, so the
                    ' pathway risk and its milk dose use the same percentile. Inhalation alone
                    ' takes column 3 of the pollutant row and GLCAdjFactor; every other pathway
                    ' call takes column 4.
                    Dim Inhalation_Risk_Comp As InhRisk = InhalationCalc(FlagTier2, Inh_Air_Pol, GLCAdjFactor, Val(rectArrayPol(j + 2, 3)), RecType, CalcMethod, WorkerEF, InhDBRType, IntakePercentile, IntakePercentile, FlagFAH3rdTrito16, FlagFAH16to70)

                    CancerInhalationRisk = Inhalation_Risk_Comp.Cancer
                    ' MMCancerInhRank and MMCancerInh hold the same dose here. MMCancerInhRank is
                    ' used for ranking and MMCancerInh feeds mother's milk.
                    MMCancerInhRank = Inhalation_Risk_Comp.MMCancerDose

                    MMCancerInh = Inhalation_Risk_Comp.MMCancerDose

                End If

                '***SOIL
                If FlagSoil = True Then
                    ' Soil and dermal both work from the air concentration, together with
                    ' SoilMixingRate and Deposition, rather than from a separately supplied soil
                    ' concentration.
                    Dim Soil_Risk_Comp As SoilRisk = SoilCalc(FlagTier2, Inh_Air_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, SoilMixingRate, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)))

                    CancerSoilRisk = Soil_Risk_Comp.Cancer

                    MMCancerSoil = Soil_Risk_Comp.MMCancerDose

                End If

                '***DERMAL
                If FlagDermal = True Then
                    ' Dermal differs from soil by taking no WorkerEF, by using column 78 in place
                    ' of 75, and by adding DermalClimate.
                    Dim Dermal_Risk_Comp As DermalRisk = DermalCalc(FlagTier2, Inh_Air_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, SoilMixingRate, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 78)), DermalClimate)

                    CancerDermalRisk = Dermal_Risk_Comp.Cancer

                    MMCancerDermal = Dermal_Risk_Comp.MMCancerDose

                End If

                '***WATER
                If FlagWater = True Then
                    ' Water and fish use their own scaled concentrations (fields 9 and 8) rather
                    ' than the air concentration. Each brings its own group of water parameters:
                    ' the H settings for water and the F settings for fish.
                    Dim Water_Risk_Comp As WaterRisk = WaterCalc(FlagTier2, water_conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, IntakePercentile, HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction)

                    CancerWaterRisk = Water_Risk_Comp.Cancer

                    MMCancerWater = Water_Risk_Comp.MMCancerDose

                End If

                '***Fish
                If FlagFish = True Then
                    ' Fish alone also takes column 76 of the pollutant row.
                    Dim Fish_Risk_Comp As FishRisk = FishCalc(FlagTier2, Fish_Conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, IntakePercentile, FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(j + 2, 76)))

                    CancerFishRisk = Fish_Risk_Comp.Cancer

                    MMCancerFish = Fish_Risk_Comp.MMCancerDose

                End If

                '***Exposed Produce
                If FlagCrop = True Then
                    ' The CROP pathway is four calculators called with the same arguments, except
                    ' for the column (66, 65, 68, 67) and the HExposed, HLeafy, HRoot or
                    ' HProtected setting. The same 0.15F literal appears in every produce and
                    ' animal call in all three passes, so any change to it has to be made in each
                    ' call.
                    Dim Exposed_Risk_Comp As ExposedRisk = ExposedCalc(FlagTier2, Inh_Air_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 66)), HExposed)
                    Dim Leafy_Risk_Comp As LeafyRisk = LeafyCalc(FlagTier2, Inh_Air_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 65)), HLeafy)
                    Dim Root_Risk_Comp As RootRisk = RootCalc(FlagTier2, Inh_Air_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 68)), HRoot)
                    Dim Protected_Risk_Comp As ProtectedRisk = ProtectedCalc(FlagTier2, Inh_Air_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 67)), HProtected)

                    ' Only these sums are reported or ranked, so a single produce type can never
                    ' become a driver on its own.
                    CancerProduceRisk = Exposed_Risk_Comp.Cancer + Leafy_Risk_Comp.Cancer + Root_Risk_Comp.Cancer + Protected_Risk_Comp.Cancer
                    MMCancerProduce = Exposed_Risk_Comp.MMCancerDose + Leafy_Risk_Comp.MMCancerDose + Root_Risk_Comp.MMCancerDose + Protected_Risk_Comp.MMCancerDose
                End If

                '***BEEF
                If FlagBeef = True Then
                    ' Beef and dairy pass Pasture_Conc_Pol in two argument slots, plus a 0F
                    ' literal. They share the BD water settings and BWaterFraction, and differ in
                    ' grazing fraction, in HBeef versus HDairy, and in their last column (72 for
                    ' beef, 69 for dairy).
                    Dim Beef_Risk_Comp As BeefRisk = BeefCalc(FlagTier2, Pasture_Conc_Pol, Pasture_Conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0F, BGrazingFraction, HBeef, Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 72)))

                    CancerBeefRisk = Beef_Risk_Comp.Cancer

                    MMCancerBeef = Beef_Risk_Comp.MMCancerDose


                End If

                '***DAIRY
                If FlagDairy = True Then
                    Dim Dairy_Risk_Comp As DairyRisk = DairyCalc(FlagTier2, Pasture_Conc_Pol, Pasture_Conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0F, DGrazingFraction, HDairy, Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 69)))

                    CancerDairyRisk = Dairy_Risk_Comp.Cancer

                    MMCancerDairy = Dairy_Risk_Comp.MMCancerDose


                End If

                '***PIG
                If FlagPig = True Then
                    ' Pig, chicken and egg each take both the air and water concentrations,
                    ' columns 65 to 68, and PFLeafy, PFExposed, PFProtected and PFRoot. Each also
                    ' has its own water fraction, feed settings, H setting and one column of its
                    ' own (73 for pig, 71 for chicken, 70 for egg).
                    Dim Pork_Risk_Comp As PorkRisk = PorkCalc(FlagTier2, Inh_Air_Pol, water_conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround, HPork, Val(rectArrayPol(j + 2, 73)), Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 66)), Val(rectArrayPol(j + 2, 67)), Val(rectArrayPol(j + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)

                    CancerPorkRisk = Pork_Risk_Comp.Cancer

                    MMCancerPork = Pork_Risk_Comp.MMCancerDose


                End If

                '***Chcken
                If FlagChicken = True Then
                    Dim Poultry_Risk_Comp As PoultryRisk = PoultryCalc(FlagTier2, Inh_Air_Pol, water_conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(j + 2, 71)), Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 66)), Val(rectArrayPol(j + 2, 67)), Val(rectArrayPol(j + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)

                    CancerPoultryRisk = Poultry_Risk_Comp.Cancer

                    MMCancerPoultry = Poultry_Risk_Comp.MMCancerDose


                End If

                '***Eggs
                If FlagEgg = True Then
                    Dim Eggs_Risk_Comp As EggsRisk = EggsCalc(FlagTier2, Inh_Air_Pol, water_conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(j + 2, 70)), Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 66)), Val(rectArrayPol(j + 2, 67)), Val(rectArrayPol(j + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)

                    CancerEggsRisk = Eggs_Risk_Comp.Cancer

                    MMCancerEggs = Eggs_Risk_Comp.MMCancerDose


                End If

                '***Maternal Milk (formely Breast milk
                If FlagMMother = True Then
                    ' The milk calculation takes the inhalation dose separately and all other
                    ' doses as one sum. A pathway that is switched off adds 0 because its dose was
                    ' never set. For example, soil 1e-7 and beef 3e-7 with everything else off
                    ' give TotalFood = 4e-7.
                    Dim TotalFood As Double = MMCancerSoil + MMCancerDermal + MMCancerWater + MMCancerFish + MMCancerProduce + MMCancerBeef + MMCancerDairy + MMCancerPork + MMCancerPoultry + MMCancerEggs
                    ' This first-pass milk risk is computed at IntakePercentile. For Derived, its
                    ' being nonzero is what lets the milk-dose ranking run.
                    CancerMMilkRisk = MMotherCancerCalc(FlagTier2, Val(rectArrayPol(j + 2, 4)), CalcMethod, IntakePercentile, Val(rectArrayPol(j + 2, 94)), Val(rectArrayPol(j + 2, 95)), MMCancerInh, TotalFood)
                End If

                ' Both names are assigned on every path through the If below: the two top risk
                ' drivers for Derived, and NA for any other method.
                Dim FirstDriverName, SecondDriverName As String

                ' Only Derived reruns the pathways. HighEnd and Mean keep the first-pass results
                ' as they are.
                If CalcMethod = "Derived" Then
                    ' Both lists are keyed by the value and hold the pathway name. SortedList
                    ' keeps its keys in ascending order, so the last index is the largest pathway
                    ' and the one before it is the second largest. RankOrder keeps two pathways
                    ' that give exactly the same nonzero value. Zero values are never added.
                    Dim DriverRiskList As New System.Collections.SortedList(RankOrder)
                    Dim RankRiskList As New System.Collections.SortedList(RankOrder)
                    Dim Driver1, Driver2, firstDriver, secondDriver As String
                    firstDriver = ""
                    secondDriver = ""
                    Driver1 = ""
                    Driver2 = ""

                    ' MMDriver holds one percentile per pathway for the milk doses, and Driver
                    ' holds one per pathway for the reported risks. Only Driver has an MMilk
                    ' entry, because milk is itself a pathway risk but not a source of milk dose.
                    Dim MMDriver As MDIntakeP
                    Dim Driver As DIntakeP

                    ' The milk-dose ranking runs only when milk is enabled and the first-pass milk
                    ' risk is nonzero. Otherwise the Else branch sets every milk percentile to
                    ' Mean.
                    If FlagMMother = True And CancerMMilkRisk <> 0 Then
                        ' MMCancerInhRank is the inhalation milk dose from pass one. The milk pass
                        ' below refreshes only MMCancerInh, so this ranking always sees the
                        ' first-pass value.
                        If MMCancerInhRank <> 0 Then RankRiskList.Add(MMCancerInhRank, "INHALATION")
                        If MMCancerSoil <> 0 Then RankRiskList.Add(MMCancerSoil, "SOIL")
                        If MMCancerDermal <> 0 Then RankRiskList.Add(MMCancerDermal, "DERMAL")
                        If MMCancerWater <> 0 Then RankRiskList.Add(MMCancerWater, "WATER")
                        If MMCancerFish <> 0 Then RankRiskList.Add(MMCancerFish, "FISH")
                        If MMCancerProduce <> 0 Then RankRiskList.Add(MMCancerProduce, "CROP")
                        If MMCancerBeef <> 0 Then RankRiskList.Add(MMCancerBeef, "BEEF")
                        If MMCancerDairy <> 0 Then RankRiskList.Add(MMCancerDairy, "DAIRY")
                        If MMCancerPork <> 0 Then RankRiskList.Add(MMCancerPork, "PIG")
                        If MMCancerPoultry <> 0 Then RankRiskList.Add(MMCancerPoultry, "CHICKEN")
                        If MMCancerEggs <> 0 Then RankRiskList.Add(MMCancerEggs, "EGG")

                        ' For example, doses of INHALATION 2e-8, SOIL 5e-8 and BEEF 9e-8 sort as
                        ' inhalation, soil, beef, so Driver1 is BEEF and Driver2 is SOIL. With one
                        ' nonzero dose Driver2 stays empty, and with none both stay empty and
                        ' every milk percentile stays Mean.
                        Dim RankCount As Integer = RankRiskList.Keys.Count
                        If RankCount <> 0 Then Driver1 = RankRiskList.GetByIndex(RankCount - 1).ToString()
                        If RankCount > 1 Then Driver2 = RankRiskList.GetByIndex(RankCount - 2).ToString()

                        ' Every milk percentile starts at Mean, and only the one or two top-ranked
                        ' pathways are raised to HighEnd.
                        MMDriver.Inh = "Mean"
                        MMDriver.Soil = "Mean"
                        MMDriver.Derm = "Mean"
                        MMDriver.Water = "Mean"
                        MMDriver.Fish = "Mean"
                        MMDriver.Crop = "Mean"
                        MMDriver.Beef = "Mean"
                        MMDriver.Dairy = "Mean"
                        MMDriver.Pig = "Mean"
                        MMDriver.Chick = "Mean"
                        MMDriver.Egg = "Mean"

                        ' Names are compared exactly with the labels added to RankRiskList above.
                        ' Only the two top names can match, so at most two milk percentiles become
                        ' HighEnd.
                        If Driver1 = "INHALATION" Or Driver2 = "INHALATION" Then MMDriver.Inh = "HighEnd"
                        If Driver1 = "SOIL" Or Driver2 = "SOIL" Then MMDriver.Soil = "HighEnd"
                        If Driver1 = "DERMAL" Or Driver2 = "DERMAL" Then MMDriver.Derm = "HighEnd"
                        If Driver1 = "WATER" Or Driver2 = "WATER" Then MMDriver.Water = "HighEnd"
                        If Driver1 = "FISH" Or Driver2 = "FISH" Then MMDriver.Fish = "HighEnd"
                        If Driver1 = "CROP" Or Driver2 = "CROP" Then MMDriver.Crop = "HighEnd"
                        If Driver1 = "BEEF" Or Driver2 = "BEEF" Then MMDriver.Beef = "HighEnd"
                        If Driver1 = "DAIRY" Or Driver2 = "DAIRY" Then MMDriver.Dairy = "HighEnd"
                        If Driver1 = "PIG" Or Driver2 = "PIG" Then MMDriver.Pig = "HighEnd"
                        If Driver1 = "CHICKEN" Or Driver2 = "CHICKEN" Then MMDriver.Chick = "HighEnd"
                        If Driver1 = "EGG" Or Driver2 = "EGG" Then MMDriver.Egg = "HighEnd"

                        ' In the milk pass each enabled pathway is recomputed with
                        ' IntakePercentile in the first slot and its MMDriver percentile in the
                        ' second. Only MMCancerDose is kept, so the first-pass pathway risks stay
                        ' in place for the driver ranking below.
                        If FlagInh = True Then

                            Dim Inhalation_Risk_Comp As InhRisk = InhalationCalc(FlagTier2, Inh_Air_Pol, GLCAdjFactor, Val(rectArrayPol(j + 2, 3)), RecType, CalcMethod, WorkerEF, InhDBRType, IntakePercentile, MMDriver.Inh, FlagFAH3rdTrito16, FlagFAH16to70)
                            MMCancerInh = Inhalation_Risk_Comp.MMCancerDose
                        End If

                        '***SOIL
                        If FlagSoil = True Then
                            Dim Soil_Risk_Comp As SoilRisk = SoilCalc(FlagTier2, Inh_Air_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, SoilMixingRate, Deposition, IntakePercentile, MMDriver.Soil, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)))
                            MMCancerSoil = Soil_Risk_Comp.MMCancerDose
                        End If
                        '***DERMAL
                        If FlagDermal = True Then
                            Dim Dermal_Risk_Comp As DermalRisk = DermalCalc(FlagTier2, Inh_Air_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, SoilMixingRate, Deposition, IntakePercentile, MMDriver.Derm, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 78)), DermalClimate)
                            MMCancerDermal = Dermal_Risk_Comp.MMCancerDose
                        End If
                        '***WATER
                        If FlagWater = True Then
                            MMCancerWater = WaterCalc(FlagTier2, water_conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, MMDriver.Water, HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction).MMCancerDose
                        End If
                        '***Fish
                        If FlagFish = True Then
                            Dim Fish_Risk_Comp As FishRisk = FishCalc(FlagTier2, Fish_Conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, MMDriver.Fish, FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(j + 2, 76)))
                            MMCancerFish = Fish_Risk_Comp.MMCancerDose
                        End If
                        '***CROP-formely exposed produce
                        If FlagCrop = True Then
                            Dim Exposed_Risk_Comp As ExposedRisk = ExposedCalc(FlagTier2, Inh_Air_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, MMDriver.Crop, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 66)), HExposed)
                            Dim Leafy_Risk_Comp As LeafyRisk = LeafyCalc(FlagTier2, Inh_Air_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, MMDriver.Crop, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 65)), HLeafy)
                            Dim Root_Risk_Comp As RootRisk = RootCalc(FlagTier2, Inh_Air_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, MMDriver.Crop, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 68)), HRoot)
                            Dim Protected_Risk_Comp As ProtectedRisk = ProtectedCalc(FlagTier2, Inh_Air_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, MMDriver.Crop, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 67)), HProtected)
                            ' The CROP milk dose is again the four-part sum, matching the way CROP
                            ' was ranked.
                            MMCancerProduce = Exposed_Risk_Comp.MMCancerDose + Leafy_Risk_Comp.MMCancerDose + Root_Risk_Comp.MMCancerDose + Protected_Risk_Comp.MMCancerDose
                        End If
                        '***BEEF
                        If FlagBeef = True Then
                            MMCancerBeef = BeefCalc(FlagTier2, Pasture_Conc_Pol, Pasture_Conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, MMDriver.Beef, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0F, BGrazingFraction, HBeef, Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 72))).MMCancerDose
                        End If
                        '***DAIRY
                        If FlagDairy = True Then
                            MMCancerDairy = DairyCalc(FlagTier2, Pasture_Conc_Pol, Pasture_Conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, MMDriver.Dairy, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0F, DGrazingFraction, HDairy, Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 69))).MMCancerDose
                        End If
                        '***PIG
                        If FlagPig = True Then

                            MMCancerPork = PorkCalc(FlagTier2, Inh_Air_Pol, water_conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, MMDriver.Pig, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround, HPork, Val(rectArrayPol(j + 2, 73)), Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 66)), Val(rectArrayPol(j + 2, 67)), Val(rectArrayPol(j + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot).MMCancerDose
                        End If
                        '***Chcken
                        If FlagChicken = True Then
                            MMCancerPoultry = PoultryCalc(FlagTier2, Inh_Air_Pol, water_conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, MMDriver.Chick, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(j + 2, 71)), Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 66)), Val(rectArrayPol(j + 2, 67)), Val(rectArrayPol(j + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot).MMCancerDose
                        End If
                        '***Eggs
                        If FlagEgg = True Then
                            MMCancerEggs = EggsCalc(FlagTier2, Inh_Air_Pol, water_conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, MMDriver.Egg, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(j + 2, 70)), Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 66)), Val(rectArrayPol(j + 2, 67)), Val(rectArrayPol(j + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot).MMCancerDose
                        End If
                        '***Maternal Milk
                        If FlagMMother = True Then
                            ' The milk risk is recomputed from the refreshed doses before the
                            ' driver ranking, so the MMILK entry is ranked by this value rather
                            ' than by the first-pass one.
                            Dim TotalFood As Double = MMCancerSoil + MMCancerDermal + MMCancerWater + MMCancerFish + MMCancerProduce + MMCancerBeef + MMCancerDairy + MMCancerPork + MMCancerPoultry + MMCancerEggs
                            CancerMMilkRisk = MMotherCancerCalc(FlagTier2, Val(rectArrayPol(j + 2, 4)), CalcMethod, IntakePercentile, Val(rectArrayPol(j + 2, 94)), Val(rectArrayPol(j + 2, 95)), MMCancerInh, TotalFood)
                        End If
                    Else
                        ' Without a milk ranking, the final pass computes every milk dose at Mean.
                        MMDriver.Inh = "Mean"
                        MMDriver.Soil = "Mean"
                        MMDriver.Derm = "Mean"
                        MMDriver.Water = "Mean"
                        MMDriver.Fish = "Mean"
                        MMDriver.Crop = "Mean"
                        MMDriver.Beef = "Mean"
                        MMDriver.Dairy = "Mean"
                        MMDriver.Pig = "Mean"
                        MMDriver.Chick = "Mean"
                        MMDriver.Egg = "Mean"

                    End If
                    ' This ranks all twelve pathway risks, mother's milk included. Apart from
                    ' MMILK, these are still the first-pass values computed at IntakePercentile.
                    If CancerInhalationRisk <> 0 Then DriverRiskList.Add(CancerInhalationRisk, "INHALATION")
                    If CancerSoilRisk <> 0 Then DriverRiskList.Add(CancerSoilRisk, "SOIL")
                    If CancerDermalRisk <> 0 Then DriverRiskList.Add(CancerDermalRisk, "DERMAL")
                    If CancerMMilkRisk <> 0 Then DriverRiskList.Add(CancerMMilkRisk, "MMILK")
                    If CancerWaterRisk <> 0 Then DriverRiskList.Add(CancerWaterRisk, "WATER")
                    If CancerFishRisk <> 0 Then DriverRiskList.Add(CancerFishRisk, "FISH")
                    If CancerProduceRisk <> 0 Then DriverRiskList.Add(CancerProduceRisk, "CROP")
                    If CancerBeefRisk <> 0 Then DriverRiskList.Add(CancerBeefRisk, "BEEF")
                    If CancerDairyRisk <> 0 Then DriverRiskList.Add(CancerDairyRisk, "DAIRY")
                    If CancerPorkRisk <> 0 Then DriverRiskList.Add(CancerPorkRisk, "PIG")
                    If CancerPoultryRisk <> 0 Then DriverRiskList.Add(CancerPoultryRisk, "CHICKEN")
                    If CancerEggsRisk <> 0 Then DriverRiskList.Add(CancerEggsRisk, "EGG")

                    ' For example, INHALATION 4e-6, MMILK 7e-6 and SOIL 1e-6 sort as soil,
                    ' inhalation, milk, so firstDriver is MMILK and secondDriver is INHALATION.
                    ' Driver.MMilk and Driver.Inh then become HighEnd, and soil stays Mean.
                    Dim DriverCount As Integer = DriverRiskList.Keys.Count
                    If DriverCount <> 0 Then firstDriver = DriverRiskList.GetByIndex(DriverCount - 1).ToString()
                    If DriverCount > 1 Then secondDriver = DriverRiskList.GetByIndex(DriverCount - 2).ToString()

                    ' FirstDriverName and SecondDriverName carry the two driver names into the
                    ' 1ST_DRIVER and 2ND_DRIVER columns. An empty name writes an empty field.
                    FirstDriverName = firstDriver
                    SecondDriverName = secondDriver

                    ' This follows the same scheme as MMDriver: every pathway defaults to Mean,
                    ' and at most the two named drivers become HighEnd.
                    Driver.Inh = "Mean"
                    Driver.Soil = "Mean"
                    Driver.Derm = "Mean"
                    Driver.Water = "Mean"
                    Driver.Fish = "Mean"
                    Driver.Crop = "Mean"
                    Driver.Beef = "Mean"
                    Driver.Dairy = "Mean"
                    Driver.Pig = "Mean"
                    Driver.Chick = "Mean"
                    Driver.Egg = "Mean"
                    Driver.MMilk = "Mean"

                    ' Matching is by exact name, so the labels added to DriverRiskList must stay
                    ' identical to those tested here. A label that differs leaves its pathway at
                    ' Mean with no error.
                    If firstDriver = "INHALATION" Or secondDriver = "INHALATION" Then Driver.Inh = "HighEnd"
                    If firstDriver = "SOIL" Or secondDriver = "SOIL" Then Driver.Soil = "HighEnd"
                    If firstDriver = "DERMAL" Or secondDriver = "DERMAL" Then Driver.Derm = "HighEnd"
                    If firstDriver = "WATER" Or secondDriver = "WATER" Then Driver.Water = "HighEnd"
                    If firstDriver = "FISH" Or secondDriver = "FISH" Then Driver.Fish = "HighEnd"
                    If firstDriver = "CROP" Or secondDriver = "CROP" Then Driver.Crop = "HighEnd"
                    If firstDriver = "BEEF" Or secondDriver = "BEEF" Then Driver.Beef = "HighEnd"
                    If firstDriver = "DAIRY" Or secondDriver = "DAIRY" Then Driver.Dairy = "HighEnd"
                    If firstDriver = "PIG" Or secondDriver = "PIG" Then Driver.Pig = "HighEnd"
                    If firstDriver = "CHICKEN" Or secondDriver = "CHICKEN" Then Driver.Chick = "HighEnd"
                    If firstDriver = "EGG" Or secondDriver = "EGG" Then Driver.Egg = "HighEnd"
                    If firstDriver = "MMILK" Or secondDriver = "MMILK" Then Driver.MMilk = "HighEnd"

                    '***Inhalation
                    If FlagInh = True Then

                        ' In the final pass each enabled pathway is recomputed with its Driver
                        ' percentile for the reported risk and its MMDriver percentile for the
                        ' milk dose, replacing the first-pass values. The pathways run in the same
                        ' order as before, so every milk dose is refreshed before the milk risk is
                        ' recomputed at the end.
                        Dim Inhalation_Risk_Comp As InhRisk = InhalationCalc(FlagTier2, Inh_Air_Pol, GLCAdjFactor, Val(rectArrayPol(j + 2, 3)), RecType, CalcMethod, WorkerEF, InhDBRType, Driver.Inh, MMDriver.Inh, FlagFAH3rdTrito16, FlagFAH16to70)

                        CancerInhalationRisk = Inhalation_Risk_Comp.Cancer

                        ' Both inhalation dose copies are refreshed here, so after this pass they
                        ' hold the same value again.
                        MMCancerInhRank = Inhalation_Risk_Comp.MMCancerDose
                        MMCancerInh = Inhalation_Risk_Comp.MMCancerDose

                    End If

                    '***SOIL
                    If FlagSoil = True Then
                        Dim Soil_Risk_Comp As SoilRisk = SoilCalc(FlagTier2, Inh_Air_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, SoilMixingRate, Deposition, Driver.Soil, MMDriver.Soil, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)))

                        CancerSoilRisk = Soil_Risk_Comp.Cancer

                        MMCancerSoil = Soil_Risk_Comp.MMCancerDose
                    End If
                    '***DERMAL
                    If FlagDermal = True Then
                        Dim Dermal_Risk_Comp As DermalRisk = DermalCalc(FlagTier2, Inh_Air_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, SoilMixingRate, Deposition, Driver.Derm, MMDriver.Derm, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 78)), DermalClimate)

                        CancerDermalRisk = Dermal_Risk_Comp.Cancer

                        MMCancerDermal = Dermal_Risk_Comp.MMCancerDose
                    End If
                    '***WATER
                    If FlagWater = True Then
                        Dim Water_Risk_Comp As WaterRisk = WaterCalc(FlagTier2, water_conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, Driver.Water, MMDriver.Water, HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction)

                        CancerWaterRisk = Water_Risk_Comp.Cancer

                        MMCancerWater = Water_Risk_Comp.MMCancerDose

                    End If
                    '***Fish
                    If FlagFish = True Then
                        Dim Fish_Risk_Comp As FishRisk = FishCalc(FlagTier2, Fish_Conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, Driver.Fish, MMDriver.Fish, FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(j + 2, 76)))

                        CancerFishRisk = Fish_Risk_Comp.Cancer

                        MMCancerFish = Fish_Risk_Comp.MMCancerDose
                    End If
                    '***Exposed Produce
                    If FlagCrop = True Then
                        Dim Exposed_Risk_Comp As ExposedRisk = ExposedCalc(FlagTier2, Inh_Air_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, Driver.Crop, MMDriver.Crop, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 66)), HExposed)
                        Dim Leafy_Risk_Comp As LeafyRisk = LeafyCalc(FlagTier2, Inh_Air_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, Driver.Crop, MMDriver.Crop, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 65)), HLeafy)
                        Dim Root_Risk_Comp As RootRisk = RootCalc(FlagTier2, Inh_Air_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, Driver.Crop, MMDriver.Crop, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 68)), HRoot)
                        Dim Protected_Risk_Comp As ProtectedRisk = ProtectedCalc(FlagTier2, Inh_Air_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, Driver.Crop, MMDriver.Crop, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 67)), HProtected)

                        CancerProduceRisk = Exposed_Risk_Comp.Cancer + Leafy_Risk_Comp.Cancer + Root_Risk_Comp.Cancer + Protected_Risk_Comp.Cancer
                        MMCancerProduce = Exposed_Risk_Comp.MMCancerDose + Leafy_Risk_Comp.MMCancerDose + Root_Risk_Comp.MMCancerDose + Protected_Risk_Comp.MMCancerDose

                    End If

                    '*** BEEF
                    If FlagBeef = True Then
                        Dim Beef_Risk_Comp As BeefRisk = BeefCalc(FlagTier2, Pasture_Conc_Pol, Pasture_Conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, Driver.Beef, MMDriver.Beef, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0F, BGrazingFraction, HBeef, Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 72)))

                        CancerBeefRisk = Beef_Risk_Comp.Cancer

                        MMCancerBeef = Beef_Risk_Comp.MMCancerDose

                    End If

                    '*** DAIRY
                    If FlagDairy = True Then
                        Dim Dairy_Risk_Comp As DairyRisk = DairyCalc(FlagTier2, Pasture_Conc_Pol, Pasture_Conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, Driver.Dairy, MMDriver.Dairy, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0F, DGrazingFraction, HDairy, Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 69)))

                        CancerDairyRisk = Dairy_Risk_Comp.Cancer

                        MMCancerDairy = Dairy_Risk_Comp.MMCancerDose

                    End If

                    '***PIG
                    If FlagPig = True Then
                        Dim Pork_Risk_Comp As PorkRisk = PorkCalc(FlagTier2, Inh_Air_Pol, water_conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, Driver.Pig, MMDriver.Pig, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround, HPork, Val(rectArrayPol(j + 2, 73)), Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 66)), Val(rectArrayPol(j + 2, 67)), Val(rectArrayPol(j + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)

                        CancerPorkRisk = Pork_Risk_Comp.Cancer

                        MMCancerPork = Pork_Risk_Comp.MMCancerDose

                    End If

                    '***Chcken
                    If FlagChicken = True Then
                        Dim Poultry_Risk_Comp As PoultryRisk = PoultryCalc(FlagTier2, Inh_Air_Pol, water_conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, Driver.Chick, MMDriver.Chick, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(j + 2, 71)), Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 66)), Val(rectArrayPol(j + 2, 67)), Val(rectArrayPol(j + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)

                        CancerPoultryRisk = Poultry_Risk_Comp.Cancer

                        MMCancerPoultry = Poultry_Risk_Comp.MMCancerDose


                    End If

                    '***Eggs
                    If FlagEgg = True Then
                        Dim Eggs_Risk_Comp As EggsRisk = EggsCalc(FlagTier2, Inh_Air_Pol, water_conc_Pol, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, Driver.Egg, MMDriver.Egg, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(j + 2, 70)), Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 66)), Val(rectArrayPol(j + 2, 67)), Val(rectArrayPol(j + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)

                        CancerEggsRisk = Eggs_Risk_Comp.Cancer

                        MMCancerEggs = Eggs_Risk_Comp.MMCancerDose


                    End If
                    '***Maternal Milk
                    If FlagMMother = True Then
                        ' This uses the doses refreshed in this pass and Driver.MMilk as the
                        ' percentile, so the reported milk risk follows the final driver choice.
                        Dim TotalFood As Double = MMCancerSoil + MMCancerDermal + MMCancerWater + MMCancerFish + MMCancerProduce + MMCancerBeef + MMCancerDairy + MMCancerPork + MMCancerPoultry + MMCancerEggs
                        CancerMMilkRisk = MMotherCancerCalc(FlagTier2, Val(rectArrayPol(j + 2, 4)), CalcMethod, Driver.MMilk, Val(rectArrayPol(j + 2, 94)), Val(rectArrayPol(j + 2, 95)), MMCancerInh, TotalFood)
                    End If

                Else
                    ' Non-derived methods report NA in both driver columns and keep their
                    ' first-pass results.
                    FirstDriverName = "NA"
                    SecondDriverName = "NA"

                End If

                Dim ExpSet As String
                ' RMP runs are labelled RMP whatever the CalcMethod, while other runs put the
                ' CalcMethod text into the label. ExposureD and the three Scenario values are
                ' joined with no separator.
                If DBRType1 = "RMP" Then
                    ExpSet = ExposureD & "YrCancerRMP" & ScenarioInfo & ScenarioFAH & ScenarioUD
                Else
                    ExpSet = ExposureD & "YrCancer" & CalcMethod & ScenarioInfo & ScenarioFAH & ScenarioUD
                End If


                ' RISK_SUM is the plain sum of the twelve pathway risks, and pathways that are off
                ' add 0. For example, inhalation 3e-6 and soil 1e-6 with everything else at 0 give
                ' 4e-6.
                Dim CancerRisk = CancerInhalationRisk + CancerSoilRisk + CancerDermalRisk + CancerMMilkRisk + CancerFishRisk + CancerWaterRisk + CancerBeefRisk + CancerDairyRisk + CancerProduceRisk + CancerPorkRisk + CancerPoultryRisk + CancerEggsRisk

                ' Each numeric field uses a scientific format with one leading digit, one to four
                ' decimals and a signed two-digit exponent. So 0.000012345 is written as
                ' 1.2345e-05, 0.00001 as 1.0e-05, and 0 as 0.0e+00. The DETAILS column is always
                ' an asterisk.
                LineRecord &= Format(CancerRisk, "0.0###e+00").ToString() & HeadSeparator &
                ExpSet & HeadSeparator & "*" & HeadSeparator &
                Format(CancerInhalationRisk, "0.0###e+00").ToString() & HeadSeparator &
                Format(CancerSoilRisk, "0.0###e+00").ToString() & HeadSeparator &
                Format(CancerDermalRisk, "0.0###e+00").ToString() & HeadSeparator &
                Format(CancerMMilkRisk, "0.0###e+00").ToString() & HeadSeparator &
                Format(CancerWaterRisk, "0.0###e+00").ToString() & HeadSeparator &
                Format(CancerFishRisk, "0.0###e+00").ToString() & HeadSeparator &
                Format(CancerProduceRisk, "0.0###e+00").ToString() & HeadSeparator &
                Format(CancerBeefRisk, "0.0###e+00").ToString() & HeadSeparator &
                Format(CancerDairyRisk, "0.0###e+00").ToString() & HeadSeparator &
                Format(CancerPorkRisk, "0.0###e+00").ToString() & HeadSeparator &
                Format(CancerPoultryRisk, "0.0###e+00").ToString() & HeadSeparator &
                Format(CancerEggsRisk, "0.0###e+00").ToString() & HeadSeparator &
                FirstDriverName & HeadSeparator & SecondDriverName & HeadSeparator &
                Format(Pasture_Conc_Pol, "0.0###e+00").ToString() & HeadSeparator &
                Format(Fish_Conc_Pol, "0.0###e+00").ToString() & HeadSeparator &
                Format(water_conc_Pol, "0.0###e+00").ToString()
                '*** Write to file ****
                CancerTab.WriteLine(LineRecord)

                ' Advancing j at the end of each record keeps the records and pollutant rows in
                ' step. This is the only place j changes.
                j += 1

            Loop
        End Using

        ' The writer is closed only after the last record, so the file is complete once this line
        ' runs.
        CancerTab.Close()
        ' The logged path is built the same way as the path the writer opened.
        sboutlog.AppendLine("Cancer risk saved to: " & OutputPath & "\" & Title & "CancerRisk.csv")
    End Sub

    '*** Cancer calculation end ****

End Module
