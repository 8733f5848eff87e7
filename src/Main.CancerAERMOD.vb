' Computes cancer risk for each receptor and pollutant from fixed-column plot files, one per
' pollutant, and writes one CSV row per receptor and pollutant. Each file is read line by line. A
' counter that resets on "*" lines numbers the receptors, and that number indexes an accumulator
' that sums risks across pollutants for the same receptor. Under the Derived method, the pathway
' calculators run up to three times per receptor: a HighEnd ranking pass, an optional breast-milk
' dose ranking pass, and a final pass in which only the top two pathways stay HighEnd. The
' accumulator then becomes the per-receptor total file and, for a named source, rows appended to a
' by-source file.
Option Strict Off
Option Explicit On

Imports System.Collections
Imports Microsoft.VisualBasic
Partial Module Main

    ''' <summary>
    ''' Writes the per-pollutant cancer risk CSV for every receptor, then a per-receptor total CSV,
    ''' and appends per-source totals when SrcName is not "All". Any exception inside the Try ends
    ''' the run with one log line, closes the output files and sets Err1.
    ''' </summary>
    Sub CancerCalculateRiskAERMOD()

        ' Each MM variable holds one pathway's MMCancerDose. They are declared once for the whole
        ' Sub, not per receptor, and are assigned only inside their pathway's flag block. A
        ' pathway whose flag stays False therefore keeps its initial zero in every sum and
        ' ranking. MMDose and MMInhDose both come from inhalation: MMDose is the value passed to
        ' the breast-milk calculation, while MMInhDose is only used for ranking.
        Dim MMDose As Double
        Dim MMInhDose As Double
        Dim MMSoilDose As Double
        Dim MMDermDose As Double
        Dim MMWaterDose As Double
        Dim MMFishDose As Double
        Dim MMCropDose As Double
        Dim MMBeefDose As Double
        Dim MMDairyDose As Double
        Dim MMPigDose As Double
        Dim MMChickenDose As Double
        Dim MMEggDose As Double

        ' Each pathway's Cancer result for the current receptor and pollutant. Every enabled
        ' pathway overwrites its variable for each receptor before the row is built, so the row
        ' never carries a value from the previous receptor. These values feed RiskSum, the detail
        ' row, the accumulator and, under Derived, the driver ranking.
        Dim InhRisk As Double
        Dim SoilRisk As Double
        Dim DermalRisk As Double
        Dim MMILKRisk As Double
        Dim WaterRisk As Double
        Dim FishRisk As Double
        Dim CropRisk As Double
        Dim BeefRisk As Double
        Dim DairyRisk As Double
        Dim PigRisk As Double
        Dim ChickenRisk As Double
        Dim EggRisk As Double

        ' Sum of the ten non-inhalation breast-milk doses. Inhalation is passed separately to
        ' MMotherCancerCalc as MMDose. For example, a soil dose of 2e-4 and a crop dose of 1e-4,
        ' with the rest zero, give a TDose of 3e-4.
        Dim TDose As Double

        ' These are the names written to the last two columns of the detail row. They are "NA" for
        ' methods other than Derived, and they are empty strings when fewer than two (or no)
        ' pathways have a nonzero risk.
        Dim firstdriver As String
        Dim seconddriver As String

        Dim LineRecord As String

        Dim RiskSum As Double

        Dim str2 As String

        Dim ScenarioString As String
        ' One row per receptor and 19 columns. Columns 0-4 hold the identity (number, group,
        ' netid, X, Y), column 5 the total, column 6 the scenario, and columns 7-18 the pathway
        ' risks in summary-header order. It is Object so that += on a still-empty cell starts the
        ' running sum under late binding. Column 0 is later overwritten with the whole formatted
        ' row.
        Dim RiskSumRow(,) As Object

        Dim FOut As String

        Dim swCSV As IO.StreamWriter
        ' Starts as Nothing so the Catch can close it with ?. when the failure happened before the
        ' by-source file was opened.
        Dim swBySrc As IO.StreamWriter = Nothing

        ' u is the 1-based receptor number within the current plot file. It is reset by header
        ' lines and used both as the REC column and as the accumulator row (u - 1).
        Dim u As Integer
        Dim i As Integer

        ' These hold per-pathway percentile strings for the final Derived pass. In those calls,
        ' DIntake fills the first percentile argument and MMIntake the second. Both are reset to
        ' Mean for every receptor before the top-ranked pathways are raised to HighEnd, so earlier
        ' receptors never leave a HighEnd behind.
        Dim DIntake As DIntakeP

        Dim MMIntake As MDIntakeP


        ' A named source prefixes the file name. For example, SrcName "STK1" with Title "Run"
        ' gives OutputPath\STK1.RunCancerRisk.csv, while "All" gives OutputPath\RunCancerRisk.csv.
        If SrcName <> "All" Then
            FOut = OutputPath & "\" & SrcName & "." & Title & "CancerRisk.csv"
        Else
            FOut = OutputPath & "\" & Title & "CancerRisk.csv"

        End If

        ' The writer is created before the Try, so a failure to create this file leaves the Sub as
        ' an exception instead of reaching the Catch below.
        swCSV = New IO.StreamWriter(FOut)
        str2 = ","
        Dim Header As String
        Header = "*HARP - HRACalc v" & version & " " & currdate & " - Cancer Risk -" & FileInputName
        swCSV.WriteLine(Header)
        ' The 25 column names must stay in the same order as the fields LineRecord concatenates
        ' below. Adding or reordering a pathway means changing both places.
        Header = "REC,GRP,NETID,X,Y,CONC,POLID,POLABBREV,RISK_SUM,SCENARIO,DETAILS,INH_RISK,SOIL_RISK,DERMAL_RISK,MMILK_RISK,WATER_RISK,FISH_RISK,CROP_RISK,BEEF_RISK,DAIRY_RISK,PIG_RISK,CHICKEN_RISK,EGG_RISK,1ST_DRIVER,2ND_DRIVER"
        swCSV.WriteLine(Header)

        ' Rows 0 to TotalRec - 1 are allocated, so no plot file may number more than TotalRec
        ' receptors. A larger u makes the accumulator assignment throw, and the Catch then ends
        ' the whole run.
        ReDim RiskSumRow(TotalRec - 1, 18)

        Try

            ' The pollutant count comes from XML node text converted implicitly to a number.
            ' Pollutant i uses row i of rectArrayGLCs for its file paths, and row i + 2 of
            ' rectArrayPol and rectArrayPathway for its parameters.
            For i = 0 To xmlPollutantNum(0).InnerText - 1


                Dim srPlot As IO.StreamReader
                ' Column 0 of rectArrayGLCs holds the main plot file for this pollutant. Its
                ' concentration field drives every pathway except, when POSTFILECAN is set,
                ' inhalation.
                srPlot = New IO.StreamReader(rectArrayGLCs(i, 0)) 'open plot file

                Dim Postfilenum As Integer
                ' Selects which path column the second reader opens: 3 when POSTFILECAN is set,
                ' otherwise 1. In the otherwise case the reader is opened and closed but never
                ' read, yet its file must still open without error.
                If POSTFILECAN = True Then
                    Postfilenum = 3
                Else
                    Postfilenum = 1
                End If


                Dim srCanPlot As IO.StreamReader
                ' When POSTFILECAN is set, this reader advances one line for every line of
                ' srPlot. Line k of both files must therefore describe the same receptor, header
                ' lines included.
                srCanPlot = New IO.StreamReader(rectArrayGLCs(i, Postfilenum)) 'open plot file

                ' Peek returns -1 once the stream is exhausted, so every line is visited, header
                ' lines included. The second reader is advanced inside the loop and is never
                ' checked on its own.
                Do While srPlot.Peek >= 0
                    Dim plotLine As String = srPlot.ReadLine
                    Dim canLine As String = ""
                    If POSTFILECAN = True Then
                        canLine = srCanPlot.ReadLine
                    End If

                    Dim firstChar As String

                    ' A line starting with "*" is a header and resets u to 0. Several headers in a
                    ' row leave u at 0, and the first data line after them becomes receptor 1.
                    firstChar = Left(plotLine, 1)

                    If firstChar = "*" Then
                        u = 0
                    End If

                    If firstChar <> "*" Then
                        u = u + 1

                        ' Mid is 1-based, so the concentration occupies characters 29-42, X
                        ' characters 1-14 and Y characters 15-28. A blank or non-numeric field
                        ' makes CDbl throw, which sends control to the Catch and stops the run for
                        ' all pollutants.
                        Dim plotConc As Double = CDbl(Mid(plotLine, 29, 14))
                        Dim canConc As Double
                        If POSTFILECAN = True Then
                            canConc = CDbl(Mid(canLine, 29, 14))
                        Else
                            canConc = 0
                        End If

                        Dim tempGroup As String
                        Dim tempX As Double
                        Dim tempY As Double
                        Dim tempnetid As String

                        ' Group is read from characters 80-87 and netid from 100-107, with
                        ' trailing spaces trimmed. They are kept as text, so a blank field simply
                        ' becomes an empty column.
                        tempGroup = RTrim(Mid(plotLine, 80, 8))
                        tempX = CDbl(Left(plotLine, 14))
                        tempY = CDbl(Mid(plotLine, 15, 14))
                        tempnetid = RTrim(Mid(plotLine, 100, 8))

                        ' These concentrations come from the pollutant's row in rectArrayPathway
                        ' (column 2 water, 3 fish, 4 pasture), not from the plot line. They are
                        ' therefore the same for every receptor of this pollutant.
                        Dim WaterConc As Double = CDbl(rectArrayPathway(i + 2, 2))
                        Dim PastureConc As Double
                        Dim FishConc As Double = CDbl(rectArrayPathway(i + 2, 3))
                        PastureConc = CDbl(rectArrayPathway(i + 2, 4))

                        ' This builds the first eight detail columns. The CONC column always holds
                        ' plotConc, even when inhalation is computed from canConc. The pollutant
                        ' abbreviation is wrapped in double quotes so that a comma inside it does
                        ' not split the CSV field.
                        LineRecord = u.ToString & str2 & tempGroup & str2 & tempnetid & str2 & tempX.ToString & str2 & tempY.ToString & str2 & plotConc.ToString & str2 & rectArrayPol(i + 2, 0).ToString & str2 & _
                                  """" & rectArrayPol(i + 2, 1).ToString & """" & str2


                        'Build default percentile for adult populations (3-70 yrs)
                        ' "Derived" starts at HighEnd for every pathway. That first pass only
                        ' ranks the pathways, and the final pass further down lowers all but the
                        ' top two to Mean. Any other CalcMethod value leaves IntakePercentile as
                        ' it was.
                        Select Case CalcMethod
                            Case "HighEnd"
                                IntakePercentile = "HighEnd"
                            Case "Mean"
                                IntakePercentile = "Mean"
                            Case "Derived"
                                IntakePercentile = "HighEnd"
                        End Select

                        Dim InhDBRType As String

                        ' RMP combined with Derived falls back to LongTerm24HR, and an
                        ' unrecognised DBRType1 also becomes LongTerm24HR. This mapped value is
                        ' passed only to the inhalation calls that use canConc.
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

                        ' This is the first pass. Both percentile arguments receive
                        ' IntakePercentile, so under HighEnd or Mean this pass gives the final
                        ' values for every pathway.
                        If FlagInh = True Then

                            Dim CInhRisk As InhRisk

                            If POSTFILECAN = True Then
                                ' Inhalation takes canConc from the second file when
                                ' POSTFILECAN is set. Every other pathway uses plotConc.
                                CInhRisk = InhalationCalc(FlagTier2, canConc, GLCAdjFactor, Val(rectArrayPol(i + 2, 3)), RecType, CalcMethod, WorkerEF, InhDBRType, IntakePercentile, IntakePercentile, FlagFAH3rdTrito16, FlagFAH16to70)
                            Else
                                CInhRisk = InhalationCalc(FlagTier2, plotConc, GLCAdjFactor, Val(rectArrayPol(i + 2, 3)), RecType, CalcMethod, WorkerEF, DBRType1, IntakePercentile, IntakePercentile, FlagFAH3rdTrito16, FlagFAH16to70)
                            End If

                            ' At this point MMDose and MMInhDose are equal. The later Derived
                            ' passes may replace MMDose, and only the final pass updates MMInhDose
                            ' again.
                            InhRisk = CInhRisk.Cancer

                            MMInhDose = CInhRisk.MMCancerDose
                            MMDose = CInhRisk.MMCancerDose

                        End If

                        If FlagSoil = True Then
                            Dim CSoilRisk As SoilRisk

                            ' Parameters come from rectArrayPol columns 4, 74 and 75 through Val.
                            ' Val returns 0 for non-numeric text instead of throwing, unlike the
                            ' CDbl conversions of the plot fields.
                            CSoilRisk = SoilCalc(FlagTier2, plotConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, SoilMixingRate, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)))
                            SoilRisk = CSoilRisk.Cancer
                            MMSoilDose = CSoilRisk.MMCancerDose

                        End If

                        If FlagDermal = True Then
                            Dim CDermalRisk As DermalRisk

                            ' Dermal takes no WorkerEF argument. It uses column 78 where soil uses
                            ' 75, and it also uses the DermalClimate setting.
                            CDermalRisk = DermalCalc(FlagTier2, plotConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, SoilMixingRate, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 78)), DermalClimate)
                            DermalRisk = CDermalRisk.Cancer
                            MMDermDose = CDermalRisk.MMCancerDose

                        End If

                        If FlagWater = True Then
                            Dim CWaterRisk As WaterRisk

                            ' Water uses WaterConc from the pathway table rather than the plot
                            ' concentration, together with the water-body settings whose names
                            ' begin with H.
                            CWaterRisk = WaterCalc(FlagTier2, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, IntakePercentile, HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction)
                            WaterRisk = CWaterRisk.Cancer
                            MMWaterDose = CWaterRisk.MMCancerDose

                        End If

                        If FlagFish = True Then
                            Dim CFishRisk As FishRisk

                            ' Fish uses FishConc from the pathway table, the water-body settings
                            ' whose names begin with F, and column 76.
                            CFishRisk = FishCalc(FlagTier2, FishConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, IntakePercentile, FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(i + 2, 76)))
                            FishRisk = CFishRisk.Cancer
                            MMFishDose = CFishRisk.MMCancerDose
                        End If

                        If FlagCrop = True Then
                            Dim CExposedRisk As ExposedRisk
                            Dim CLeafyRisk As LeafyRisk
                            Dim CRootRisk As RootRisk
                            Dim CProtectedRisk As ProtectedRisk

                            ' The four crop calculations share every input except their own
                            ' rectArrayPol column (66 exposed, 65 leafy, 68 root, 67 protected)
                            ' and their own H-prefixed global.
                            CExposedRisk = ExposedCalc(FlagTier2, plotConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), Val(rectArrayPol(i + 2, 66)), HExposed)
                            CLeafyRisk = LeafyCalc(FlagTier2, plotConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), Val(rectArrayPol(i + 2, 65)), HLeafy)
                            CRootRisk = RootCalc(FlagTier2, plotConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), Val(rectArrayPol(i + 2, 68)), HRoot)
                            CProtectedRisk = ProtectedCalc(FlagTier2, plotConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), Val(rectArrayPol(i + 2, 67)), HProtected)

                            ' The four crop results are reported as one column. For example,
                            ' exposed 1e-7, leafy 2e-7, root 0 and protected 3e-7 give a CropRisk
                            ' of 6e-7.
                            CropRisk = CExposedRisk.Cancer + CLeafyRisk.Cancer + CRootRisk.Cancer + CProtectedRisk.Cancer

                            MMCropDose = CExposedRisk.MMCancerDose + CLeafyRisk.MMCancerDose + CRootRisk.MMCancerDose + CProtectedRisk.MMCancerDose

                        End If

                        If FlagBeef = True Then
                            Dim BBeefRisk As BeefRisk

                            ' Beef and dairy pass PastureConc into two parameters and a literal 0
                            ' into another. Both use column 65; beef also uses column 72, and
                            ' dairy (below) uses column 69.
                            BBeefRisk = BeefCalc(FlagTier2, PastureConc, PastureConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, BGrazingFraction, HBeef, Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 72)))
                            BeefRisk = BBeefRisk.Cancer

                            MMBeefDose = BBeefRisk.MMCancerDose
                        End If

                        If FlagDairy = True Then

                            Dim DDairyRisk As DairyRisk

                            DDairyRisk = DairyCalc(FlagTier2, PastureConc, PastureConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, DGrazingFraction, HDairy, Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 69)))
                            DairyRisk = DDairyRisk.Cancer

                            MMDairyDose = DDairyRisk.MMCancerDose
                        End If


                        If FlagPig = True Then
                            Dim PPorkRisk As PorkRisk
                            ' Pig, chicken and egg all take plotConc and WaterConc, the four crop
                            ' columns 65-68, and the shared PF crop fractions. Each adds its own
                            ' column: 73 for pig, 71 for chicken and 70 for egg.
                            PPorkRisk = PorkCalc(FlagTier2, plotConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround, HPork, Val(rectArrayPol(i + 2, 73)), Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 66)), Val(rectArrayPol(i + 2, 67)), Val(rectArrayPol(i + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                            PigRisk = PPorkRisk.Cancer

                            MMPigDose = PPorkRisk.MMCancerDose
                        End If

                        If FlagChicken = True Then
                            Dim PPoultryRisk As PoultryRisk
                            PPoultryRisk = PoultryCalc(FlagTier2, plotConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(i + 2, 71)), Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 66)), Val(rectArrayPol(i + 2, 67)), Val(rectArrayPol(i + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                            ChickenRisk = PPoultryRisk.Cancer

                            MMChickenDose = PPoultryRisk.MMCancerDose

                        End If

                        If FlagEgg = True Then
                            Dim EEggsRisk As EggsRisk
                            EEggsRisk = EggsCalc(FlagTier2, plotConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(i + 2, 70)), Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 66)), Val(rectArrayPol(i + 2, 67)), Val(rectArrayPol(i + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                            EggRisk = EEggsRisk.Cancer

                            MMEggDose = EEggsRisk.MMCancerDose
                        End If


                        If FlagMMother = True Then

                            TDose = MMSoilDose + MMDermDose + MMWaterDose + MMFishDose + MMCropDose + MMBeefDose + MMDairyDose + MMPigDose + MMChickenDose + MMEggDose

                            ' Breast-milk risk uses rectArrayPol columns 94 and 95, the inhalation
                            ' dose as MMDose and the other doses as TDose. This pass result is
                            ' what the Derived ranking starts from.
                            MMILKRisk = MMotherCancerCalc(FlagTier2, Val(rectArrayPol(i + 2, 4)), CalcMethod, IntakePercentile, Val(rectArrayPol(i + 2, 94)), Val(rectArrayPol(i + 2, 95)), MMDose, TDose)

                        End If


                        Dim listsize As Integer
                        ' Both sorted lists are created fresh for each receptor, so rankings from
                        ' one receptor or pollutant never carry into the next.
                        If CalcMethod = "Derived" Then
                            Dim sList As SortedList = New SortedList(RankOrder)
                            Dim sListMM As SortedList = New SortedList(RankOrder)
                            Dim firstdriverMM As String = ""
                            Dim seconddriverMM As String = ""
                            Dim firstdriverNOMM As String = ""
                            Dim seconddriverNOMM As String = ""
                            'MM Based
                            Dim listsizeMM As Integer
                            'array of driver (second highest and highest) based on risk for adjusting dermal and oral route percentiles if breast milk used and HHRA option = RMP or LTPlusSen8HR (Occupational cancer or resid cancer)
                            If FlagMMother = True And MMILKRisk <> 0 Then
                                ' SortedList is keyed by dose value; RankOrder keeps two pathways
                                ' with exactly the same nonzero dose. Zero doses are skipped so
                                ' that they cannot be ranked.
                                If MMInhDose <> 0 Then
                                    sListMM.Add(MMInhDose, "INHALATION")
                                End If
                                If MMSoilDose <> 0 Then
                                    sListMM.Add(MMSoilDose, "SOIL")
                                End If
                                If MMDermDose <> 0 Then
                                    sListMM.Add(MMDermDose, "DERMAL")
                                End If
                                If MMWaterDose <> 0 Then
                                    sListMM.Add(MMWaterDose, "WATER")
                                End If
                                If MMFishDose <> 0 Then
                                    sListMM.Add(MMFishDose, "FISH")
                                End If
                                If MMCropDose <> 0 Then
                                    sListMM.Add(MMCropDose, "CROP")
                                End If

                                If MMBeefDose <> 0 Then
                                    sListMM.Add(MMBeefDose, "BEEF")
                                End If

                                If MMDairyDose <> 0 Then
                                    sListMM.Add(MMDairyDose, "DAIRY")
                                End If

                                If MMPigDose <> 0 Then
                                    sListMM.Add(MMPigDose, "PIG")
                                End If

                                If MMChickenDose <> 0 Then
                                    sListMM.Add(MMChickenDose, "CHICKEN")
                                End If

                                If MMEggDose <> 0 Then
                                    sListMM.Add(MMEggDose, "EGG")
                                End If

                                ' This counts only the nonzero doses that were added. When it is
                                ' zero, both MM driver names stay empty and every MMIntake field
                                ' remains Mean.
                                listsizeMM = sListMM.Keys().Count()

                                If listsizeMM <> 0 Then
                                    ' The last index is taken as the top dose and the one before
                                    ' it as the second, so the code relies on RankOrder placing
                                    ' larger values later. For example, soil 4e-4, crop 1e-4 and
                                    ' water 2e-5 give SOIL first and CROP second.
                                    firstdriverMM = sListMM.GetByIndex(listsizeMM - 1).ToString()
                                End If

                                If listsizeMM > 1 Then
                                    seconddriverMM = sListMM.GetByIndex(listsizeMM - 2).ToString()
                                End If

                                ' The reset to Mean comes first so that only the two ranked
                                ' pathways end up HighEnd. MMIntake has no breast-milk field
                                ' because milk is the target of these doses, not one of their
                                ' sources.
                                MMIntake.Inh = "Mean"
                                MMIntake.Soil = "Mean"
                                MMIntake.Derm = "Mean"
                                MMIntake.Water = "Mean"
                                MMIntake.Fish = "Mean"
                                MMIntake.Crop = "Mean"
                                MMIntake.Beef = "Mean"
                                MMIntake.Dairy = "Mean"
                                MMIntake.Pig = "Mean"
                                MMIntake.Chick = "Mean"
                                MMIntake.Egg = "Mean"

                                If firstdriverMM = "INHALATION" Or seconddriverMM = "INHALATION" Then MMIntake.Inh = "HighEnd"
                                If firstdriverMM = "SOIL" Or seconddriverMM = "SOIL" Then MMIntake.Soil = "HighEnd"
                                If firstdriverMM = "DERMAL" Or seconddriverMM = "DERMAL" Then MMIntake.Derm = "HighEnd"
                                If firstdriverMM = "WATER" Or seconddriverMM = "WATER" Then MMIntake.Water = "HighEnd"
                                If firstdriverMM = "FISH" Or seconddriverMM = "FISH" Then MMIntake.Fish = "HighEnd"
                                If firstdriverMM = "CROP" Or seconddriverMM = "CROP" Then MMIntake.Crop = "HighEnd"
                                If firstdriverMM = "BEEF" Or seconddriverMM = "BEEF" Then MMIntake.Beef = "HighEnd"
                                If firstdriverMM = "DAIRY" Or seconddriverMM = "DAIRY" Then MMIntake.Dairy = "HighEnd"
                                If firstdriverMM = "PIG" Or seconddriverMM = "PIG" Then MMIntake.Pig = "HighEnd"
                                If firstdriverMM = "CHICKEN" Or seconddriverMM = "CHICKEN" Then MMIntake.Chick = "HighEnd"
                                If firstdriverMM = "EGG" Or seconddriverMM = "EGG" Then MMIntake.Egg = "HighEnd"

                                ' In this pass the first percentile argument stays
                                ' IntakePercentile (HighEnd under Derived), and only MMCancerDose
                                ' is kept from each result. The pathway risks from the first pass
                                ' are left unchanged, and those are what the risk ranking below
                                ' uses.
                                If FlagInh = True Then

                                    Dim MIInhRisk As InhRisk

                                    If POSTFILECAN = True Then
                                        MIInhRisk = InhalationCalc(FlagTier2, canConc, GLCAdjFactor, Val(rectArrayPol(i + 2, 3)), RecType, CalcMethod, WorkerEF, InhDBRType, IntakePercentile, MMIntake.Inh, FlagFAH3rdTrito16, FlagFAH16to70)
                                    Else
                                        MIInhRisk = InhalationCalc(FlagTier2, plotConc, GLCAdjFactor, Val(rectArrayPol(i + 2, 3)), RecType, CalcMethod, WorkerEF, DBRType1, IntakePercentile, MMIntake.Inh, FlagFAH3rdTrito16, FlagFAH16to70)
                                    End If
                                    ' Only MMDose is replaced here. MMInhDose keeps its first-pass
                                    ' value until the final pass.
                                    MMDose = MIInhRisk.MMCancerDose

                                End If

                                If FlagSoil = True Then

                                    Dim MISoilRisk As SoilRisk

                                    MISoilRisk = SoilCalc(FlagTier2, plotConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, SoilMixingRate, Deposition, IntakePercentile, MMIntake.Soil, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)))
                                    MMSoilDose = MISoilRisk.MMCancerDose

                                End If

                                If FlagDermal = True Then
                                    Dim MIDermalRisk As DermalRisk

                                    MIDermalRisk = DermalCalc(FlagTier2, plotConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, SoilMixingRate, Deposition, IntakePercentile, MMIntake.Derm, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 78)), DermalClimate)
                                    MMDermDose = MIDermalRisk.MMCancerDose

                                End If

                                If FlagWater = True Then
                                    Dim MIWaterRisk As WaterRisk

                                    MIWaterRisk = WaterCalc(FlagTier2, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, MMIntake.Water, HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction)

                                    MMWaterDose = MIWaterRisk.MMCancerDose
                                End If

                                If FlagFish = True Then
                                    Dim MIFishRisk As FishRisk

                                    MIFishRisk = FishCalc(FlagTier2, FishConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, MMIntake.Fish, FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(i + 2, 76)))
                                    MMFishDose = MIFishRisk.MMCancerDose
                                End If

                                If FlagCrop = True Then
                                    Dim MICExposedRisk As ExposedRisk
                                    Dim MICLeafyRisk As LeafyRisk
                                    Dim MICRootRisk As RootRisk
                                    Dim MICProtectedRisk As ProtectedRisk

                                    MICExposedRisk = ExposedCalc(FlagTier2, plotConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Crop, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), Val(rectArrayPol(i + 2, 66)), HExposed)
                                    MICLeafyRisk = LeafyCalc(FlagTier2, plotConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Crop, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), Val(rectArrayPol(i + 2, 65)), HLeafy)
                                    MICRootRisk = RootCalc(FlagTier2, plotConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Crop, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), Val(rectArrayPol(i + 2, 68)), HRoot)
                                    MICProtectedRisk = ProtectedCalc(FlagTier2, plotConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Crop, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), Val(rectArrayPol(i + 2, 67)), HProtected)

                                    MMCropDose = MICExposedRisk.MMCancerDose + MICLeafyRisk.MMCancerDose + MICRootRisk.MMCancerDose + MICProtectedRisk.MMCancerDose

                                End If

                                If FlagBeef = True Then
                                    Dim MIBBeefRisk As BeefRisk

                                    MIBBeefRisk = BeefCalc(FlagTier2, PastureConc, PastureConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Beef, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, BGrazingFraction, HBeef, Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 72)))
                                    MMBeefDose = MIBBeefRisk.MMCancerDose

                                End If

                                If FlagDairy = True Then

                                    Dim MIDDairyRisk As DairyRisk

                                    MIDDairyRisk = DairyCalc(FlagTier2, PastureConc, PastureConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Dairy, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, DGrazingFraction, HDairy, Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 69)))
                                    MMDairyDose = MIDDairyRisk.MMCancerDose

                                End If


                                If FlagPig = True Then
                                    Dim MIPPorkRisk As PorkRisk
                                    MIPPorkRisk = PorkCalc(FlagTier2, plotConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Pig, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround, HPork, Val(rectArrayPol(i + 2, 73)), Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 66)), Val(rectArrayPol(i + 2, 67)), Val(rectArrayPol(i + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                                    MMPigDose = MIPPorkRisk.MMCancerDose
                                End If

                                If FlagChicken = True Then
                                    Dim MIPPoultryRisk As PoultryRisk
                                    MIPPoultryRisk = PoultryCalc(FlagTier2, plotConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Chick, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(i + 2, 71)), Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 66)), Val(rectArrayPol(i + 2, 67)), Val(rectArrayPol(i + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                                    MMChickenDose = MIPPoultryRisk.MMCancerDose
                                End If

                                If FlagEgg = True Then
                                    Dim MIEEggsRisk As EggsRisk
                                    MIEEggsRisk = EggsCalc(FlagTier2, plotConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Egg, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(i + 2, 70)), Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 66)), Val(rectArrayPol(i + 2, 67)), Val(rectArrayPol(i + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                                    MMEggDose = MIEEggsRisk.MMCancerDose

                                End If


                                ' The enclosing If already requires FlagMMother, so this always
                                ' runs when the branch is taken. It recomputes MMILKRisk from the
                                ' reduced doses, and that recomputed value is the one ranked among
                                ' the pathway risks below.
                                If FlagMMother = True Then

                                    TDose = MMSoilDose + MMDermDose + MMWaterDose + MMFishDose + MMCropDose + MMBeefDose + MMDairyDose + MMPigDose + MMChickenDose + MMEggDose

                                    MMILKRisk = MMotherCancerCalc(FlagTier2, Val(rectArrayPol(i + 2, 4)), CalcMethod, IntakePercentile, Val(rectArrayPol(i + 2, 94)), Val(rectArrayPol(i + 2, 95)), MMDose, TDose)

                                End If


                            Else
                                ' When breast milk is off or its first-pass risk is zero, no dose
                                ' ranking happens. Every breast-milk percentile used in the final
                                ' pass is then Mean.
                                MMIntake.Inh = "Mean"
                                MMIntake.Soil = "Mean"
                                MMIntake.Derm = "Mean"
                                MMIntake.Water = "Mean"
                                MMIntake.Fish = "Mean"
                                MMIntake.Crop = "Mean"
                                MMIntake.Beef = "Mean"
                                MMIntake.Dairy = "Mean"
                                MMIntake.Pig = "Mean"
                                MMIntake.Chick = "Mean"
                                MMIntake.Egg = "Mean"
                            End If


                            'Conc based
                            'array of driver (second highest and highest) based on risk and intake percentile (high-end, central, mean)

                            If InhRisk <> 0 Then sList.Add(InhRisk, "INHALATION")
                            ' These Add calls follow the same rule as the dose list: equal nonzero
                            ' risks from two pathways are both ranked, and zero risks are left out.
                            If SoilRisk <> 0 Then sList.Add(SoilRisk, "SOIL")
                            If DermalRisk <> 0 Then sList.Add(DermalRisk, "DERMAL")
                            ' MMILK competes with the exposure pathways for the top two places. If
                            ' it wins one, the final breast-milk calculation receives HighEnd
                            ' through DIntake.MMilk.
                            If MMILKRisk <> 0 Then sList.Add(MMILKRisk, "MMILK")
                            If WaterRisk <> 0 Then sList.Add(WaterRisk, "WATER")
                            If FishRisk <> 0 Then sList.Add(FishRisk, "FISH")
                            If CropRisk <> 0 Then sList.Add(CropRisk, "CROP")
                            If BeefRisk <> 0 Then sList.Add(BeefRisk, "BEEF")
                            If DairyRisk <> 0 Then sList.Add(DairyRisk, "DAIRY")
                            If PigRisk <> 0 Then sList.Add(PigRisk, "PIG")
                            If ChickenRisk <> 0 Then sList.Add(ChickenRisk, "CHICKEN")
                            If EggRisk <> 0 Then sList.Add(EggRisk, "EGG")


                            ' The count covers only the nonzero risks. With risks of 5e-6 for
                            ' inhalation, 2e-6 for soil and 1e-7 for dermal, listsize is 3: index
                            ' 2 gives INHALATION and index 1 gives SOIL.
                            listsize = sList.Keys().Count()

                            If listsize <> 0 Then
                                firstdriverNOMM = sList.GetByIndex(listsize - 1).ToString()
                            End If

                            If listsize > 1 Then
                                seconddriverNOMM = sList.GetByIndex(listsize - 2).ToString()
                            End If


                            ' The reported drivers reflect the ranking before the final pass. The
                            ' final pass may change the risk values, but it does not re-rank them.
                            firstdriver = firstdriverNOMM
                            seconddriver = seconddriverNOMM


                            ' All twelve fields, including breast milk, start at Mean for every
                            ' receptor. Only the pathways named first or second driver are then
                            ' raised to HighEnd.
                            DIntake.Inh = "Mean"
                            DIntake.Soil = "Mean"
                            DIntake.Derm = "Mean"
                            DIntake.Water = "Mean"
                            DIntake.Fish = "Mean"
                            DIntake.Crop = "Mean"
                            DIntake.Beef = "Mean"
                            DIntake.Dairy = "Mean"
                            DIntake.Pig = "Mean"
                            DIntake.Chick = "Mean"
                            DIntake.Egg = "Mean"
                            DIntake.MMilk = "Mean"

                            If firstdriver = "INHALATION" Or seconddriver = "INHALATION" Then DIntake.Inh = "HighEnd"
                            If firstdriver = "SOIL" Or seconddriver = "SOIL" Then DIntake.Soil = "HighEnd"
                            If firstdriver = "DERMAL" Or seconddriver = "DERMAL" Then DIntake.Derm = "HighEnd"
                            If firstdriver = "WATER" Or seconddriver = "WATER" Then DIntake.Water = "HighEnd"
                            If firstdriver = "FISH" Or seconddriver = "FISH" Then DIntake.Fish = "HighEnd"
                            If firstdriver = "CROP" Or seconddriver = "CROP" Then DIntake.Crop = "HighEnd"
                            If firstdriver = "BEEF" Or seconddriver = "BEEF" Then DIntake.Beef = "HighEnd"
                            If firstdriver = "DAIRY" Or seconddriver = "DAIRY" Then DIntake.Dairy = "HighEnd"
                            If firstdriver = "PIG" Or seconddriver = "PIG" Then DIntake.Pig = "HighEnd"
                            If firstdriver = "CHICKEN" Or seconddriver = "CHICKEN" Then DIntake.Chick = "HighEnd"
                            If firstdriver = "EGG" Or seconddriver = "EGG" Then DIntake.Egg = "HighEnd"
                            If firstdriver = "MMILK" Or seconddriver = "MMILK" Then DIntake.MMilk = "HighEnd"

                            ' In the final pass each call receives its own DIntake percentile and
                            ' the matching MMIntake percentile. Every risk and dose written for
                            ' this receptor under Derived comes from here.
                            If FlagInh = True Then


                                Dim IInhRisk As InhRisk

                                If POSTFILECAN = True Then
                                    IInhRisk = InhalationCalc(FlagTier2, canConc, GLCAdjFactor, Val(rectArrayPol(i + 2, 3)), RecType, CalcMethod, WorkerEF, InhDBRType, DIntake.Inh, MMIntake.Inh, FlagFAH3rdTrito16, FlagFAH16to70)
                                Else
                                    IInhRisk = InhalationCalc(FlagTier2, plotConc, GLCAdjFactor, Val(rectArrayPol(i + 2, 3)), RecType, CalcMethod, WorkerEF, DBRType1, DIntake.Inh, MMIntake.Inh, FlagFAH3rdTrito16, FlagFAH16to70)
                                End If

                                ' The result above, from the second file when POSTFILECAN is set,
                                ' sets InhRisk and the MMDose used by breast milk below.
                                InhRisk = IInhRisk.Cancer

                                MMInhDose = IInhRisk.MMCancerDose
                                MMDose = IInhRisk.MMCancerDose
                            End If


                            If FlagSoil = True Then
                                Dim ISoilRisk As SoilRisk

                                ' Soil, like the other pathways below, now overwrites both its
                                ' risk and its breast-milk dose. As a result TDose is rebuilt
                                ' entirely from final-pass values.
                                ISoilRisk = SoilCalc(FlagTier2, plotConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, SoilMixingRate, Deposition, DIntake.Soil, MMIntake.Soil, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)))
                                SoilRisk = ISoilRisk.Cancer

                                MMSoilDose = ISoilRisk.MMCancerDose
                            End If

                            If FlagDermal = True Then
                                Dim IDermalRisk As DermalRisk

                                IDermalRisk = DermalCalc(FlagTier2, plotConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, SoilMixingRate, Deposition, DIntake.Derm, MMIntake.Derm, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 78)), DermalClimate)
                                DermalRisk = IDermalRisk.Cancer

                                MMDermDose = IDermalRisk.MMCancerDose
                            End If


                            If FlagWater = True Then
                                Dim IWaterRisk As WaterRisk

                                IWaterRisk = WaterCalc(FlagTier2, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, DIntake.Water, MMIntake.Water, HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction)
                                WaterRisk = IWaterRisk.Cancer

                                MMWaterDose = IWaterRisk.MMCancerDose
                            End If


                            If FlagFish = True Then
                                Dim IFishRisk As FishRisk

                                IFishRisk = FishCalc(FlagTier2, FishConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, DIntake.Fish, MMIntake.Fish, FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(i + 2, 76)))
                                FishRisk = IFishRisk.Cancer

                                MMFishDose = IFishRisk.MMCancerDose
                            End If


                            If FlagCrop = True Then
                                Dim ICExposedRisk As ExposedRisk
                                Dim ICLeafyRisk As LeafyRisk
                                Dim ICRootRisk As RootRisk
                                Dim ICProtectedRisk As ProtectedRisk

                                ICExposedRisk = ExposedCalc(FlagTier2, plotConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Crop, MMIntake.Crop, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), Val(rectArrayPol(i + 2, 66)), HExposed)
                                ICLeafyRisk = LeafyCalc(FlagTier2, plotConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Crop, MMIntake.Crop, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), Val(rectArrayPol(i + 2, 65)), HLeafy)
                                ICRootRisk = RootCalc(FlagTier2, plotConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Crop, MMIntake.Crop, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), Val(rectArrayPol(i + 2, 68)), HRoot)
                                ICProtectedRisk = ProtectedCalc(FlagTier2, plotConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Crop, MMIntake.Crop, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), Val(rectArrayPol(i + 2, 67)), HProtected)

                                ' Crop is still ranked and adjusted as a single pathway. All four
                                ' sub-calculations share DIntake.Crop, so either every crop type
                                ' is HighEnd or none is.
                                CropRisk = ICExposedRisk.Cancer + ICLeafyRisk.Cancer + ICRootRisk.Cancer + ICProtectedRisk.Cancer

                                MMCropDose = ICExposedRisk.MMCancerDose + ICLeafyRisk.MMCancerDose + ICRootRisk.MMCancerDose + ICProtectedRisk.MMCancerDose

                            End If


                            If FlagBeef = True Then
                                Dim IBBeefRisk As BeefRisk

                                IBBeefRisk = BeefCalc(FlagTier2, PastureConc, PastureConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Beef, MMIntake.Beef, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, BGrazingFraction, HBeef, Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 72)))
                                BeefRisk = IBBeefRisk.Cancer

                                MMBeefDose = IBBeefRisk.MMCancerDose
                            End If


                            If FlagDairy = True Then

                                Dim IDDairyRisk As DairyRisk

                                IDDairyRisk = DairyCalc(FlagTier2, PastureConc, PastureConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Dairy, MMIntake.Dairy, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, DGrazingFraction, HDairy, Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 69)))
                                DairyRisk = IDDairyRisk.Cancer

                                MMDairyDose = IDDairyRisk.MMCancerDose
                            End If


                            If FlagPig = True Then
                                Dim IPPorkRisk As PorkRisk
                                IPPorkRisk = PorkCalc(FlagTier2, plotConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Pig, MMIntake.Pig, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround, HPork, Val(rectArrayPol(i + 2, 73)), Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 66)), Val(rectArrayPol(i + 2, 67)), Val(rectArrayPol(i + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                                PigRisk = IPPorkRisk.Cancer

                                MMPigDose = IPPorkRisk.MMCancerDose
                            End If

                            If FlagChicken = True Then
                                Dim IPPoultryRisk As PoultryRisk
                                IPPoultryRisk = PoultryCalc(FlagTier2, plotConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Chick, MMIntake.Chick, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(i + 2, 71)), Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 66)), Val(rectArrayPol(i + 2, 67)), Val(rectArrayPol(i + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                                ChickenRisk = IPPoultryRisk.Cancer

                                MMChickenDose = IPPoultryRisk.MMCancerDose
                            End If

                            If FlagEgg = True Then
                                Dim IEEggsRisk As EggsRisk
                                IEEggsRisk = EggsCalc(FlagTier2, plotConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Egg, MMIntake.Egg, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(i + 2, 70)), Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 66)), Val(rectArrayPol(i + 2, 67)), Val(rectArrayPol(i + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                                EggRisk = IEEggsRisk.Cancer

                                MMEggDose = IEEggsRisk.MMCancerDose
                            End If


                            If FlagMMother = True Then

                                TDose = MMSoilDose + MMDermDose + MMWaterDose + MMFishDose + MMCropDose + MMBeefDose + MMDairyDose + MMPigDose + MMChickenDose + MMEggDose

                                ' The percentile argument is DIntake.MMilk rather than
                                ' IntakePercentile. The reported breast-milk risk is therefore
                                ' HighEnd only when milk ranked first or second.
                                MMILKRisk = MMotherCancerCalc(FlagTier2, Val(rectArrayPol(i + 2, 4)), CalcMethod, DIntake.MMilk, Val(rectArrayPol(i + 2, 94)), Val(rectArrayPol(i + 2, 95)), MMDose, TDose)
                            End If

                        Else
                            ' Methods other than Derived skip re-ranking entirely. The row reports
                            ' the first-pass values, computed with the single IntakePercentile
                            ' chosen above.
                            firstdriver = "NA"
                            seconddriver = "NA"
                        End If


                        ' For example, ExposureD "30" gives "30YrCancerRMP" for RMP, or
                        ' "30YrCancerDerived" when CalcMethod is Derived. ScenarioInfo,
                        ' ScenarioFAH and ScenarioUD are then appended. Under RMP the method name
                        ' is left out.
                        If DBRType1 = "RMP" Then
                            ScenarioString = ExposureD & "YrCancerRMP" _
                                    & ScenarioInfo & ScenarioFAH & ScenarioUD
                        Else
                            ScenarioString = ExposureD & "YrCancer" & CalcMethod _
                                    & ScenarioInfo & ScenarioFAH & ScenarioUD
                        End If
                        ' The total adds all twelve risk variables, breast milk included. A
                        ' disabled pathway adds its initial zero.
                        RiskSum = InhRisk + SoilRisk + DermalRisk + MMILKRisk + _
                            FishRisk + WaterRisk + BeefRisk + DairyRisk + CropRisk + PigRisk + ChickenRisk + EggRisk
                        ' Every risk uses the pattern "0.0###e+00", which keeps one to four
                        ' decimals. For example, 3.5e-6 becomes "3.5e-06", 1.23456e-5 becomes
                        ' "1.2346e-05" and 0 becomes "0.0e+00". The DETAILS column is the literal
                        ' "*".
                        LineRecord = LineRecord & Format(RiskSum, "0.0###e+00").ToString & str2 & ScenarioString _
                            & str2 & "*" & str2 & Format(InhRisk, "0.0###e+00").ToString & str2 _
                            & Format(SoilRisk, "0.0###e+00").ToString & str2 & Format(DermalRisk, "0.0###e+00").ToString & str2 _
                            & Format(MMILKRisk, "0.0###e+00").ToString & str2 & Format(WaterRisk, "0.0###e+00").ToString & str2 _
                            & Format(FishRisk, "0.0###e+00").ToString & str2 & Format(CropRisk, "0.0###e+00").ToString & str2 _
                            & Format(BeefRisk, "0.0###e+00").ToString & str2 & Format(DairyRisk, "0.0###e+00").ToString & str2 _
                            & Format(PigRisk, "0.0###e+00").ToString & str2 & Format(ChickenRisk, "0.0###e+00").ToString & str2 _
                            & Format(EggRisk, "0.0###e+00").ToString & str2 & firstdriver & str2 & seconddriver

                        ' RecInd -1 writes every receptor; any other value writes only the
                        ' receptor whose 1-based number equals it, once per pollutant. The
                        ' accumulator below is updated for every receptor either way.
                        If RecInd = -1 Then
                            'All receptor selected
                            swCSV.WriteLine(LineRecord)
                        Else
                            'Individual receptor selected
                            If RecInd = u Then swCSV.WriteLine(LineRecord)
                        End If


                        ' The identity columns are overwritten by every pollutant, so the last
                        ' plot file's values win. Summing by u assumes every plot file lists the
                        ' receptors in the same order.
                        RiskSumRow(u - 1, 0) = u.ToString
                        RiskSumRow(u - 1, 1) = tempGroup
                        RiskSumRow(u - 1, 2) = tempnetid
                        RiskSumRow(u - 1, 3) = tempX.ToString
                        RiskSumRow(u - 1, 4) = tempY.ToString

                        ' Totals accumulate across pollutants. If receptor 1 has 2e-6 from one
                        ' pollutant and 3e-6 from another, its cell ends at 5e-6.
                        RiskSumRow(u - 1, 5) += RiskSum

                        ' The scenario is replaced rather than summed, so the summary shows the
                        ' string built for the last pollutant.
                        RiskSumRow(u - 1, 6) = ScenarioString
                        RiskSumRow(u - 1, 7) += InhRisk
                        RiskSumRow(u - 1, 8) += SoilRisk
                        RiskSumRow(u - 1, 9) += DermalRisk
                        RiskSumRow(u - 1, 10) += MMILKRisk
                        RiskSumRow(u - 1, 11) += WaterRisk
                        RiskSumRow(u - 1, 12) += FishRisk
                        RiskSumRow(u - 1, 13) += CropRisk
                        RiskSumRow(u - 1, 14) += BeefRisk
                        RiskSumRow(u - 1, 15) += DairyRisk
                        RiskSumRow(u - 1, 16) += PigRisk
                        RiskSumRow(u - 1, 17) += ChickenRisk
                        RiskSumRow(u - 1, 18) += EggRisk

                    End If

                Loop

                ' The second reader is closed even when POSTFILECAN is off, because it was always
                ' opened above.
                srPlot.Close()
                srCanPlot.Close()

            Next
            ' The detail file is closed here, before swCSV is reused for the summary file.
            swCSV.Close()

            'Risk sum by rec file

            If SrcName <> "All" Then
                ' The summary file follows the same SrcName prefix rule as the detail file.
                FOut = OutputPath & "\" & SrcName & "." & Title & "CancerRiskSumByRec.csv"
            Else
                FOut = OutputPath & "\" & Title & "CancerRiskSumByRec.csv"

            End If

            swCSV = New IO.StreamWriter(FOut)
            ' The by-source file is opened on every run, including "All". TAppend controls whether
            ' existing rows are kept. For "All" nothing is written to it, and it is deleted at the
            ' end.
            swBySrc = New IO.StreamWriter(OutputPath & "\" & Title & "CancerRiskSumByRecBySrc.csv", TAppend)

            Header = "*HARP - HRACalc v" & version & " " & currdate & " - Cancer Risk - " & FileInputName
            swCSV.WriteLine(Header)
            Header = "REC,GRP,NETID,X,Y,RISK_SUM,SCENARIO,INH_RISK,SOIL_RISK,DERMAL_RISK,MMILK_RISK,WATER_RISK,FISH_RISK,CROP_RISK,BEEF_RISK,DAIRY_RISK,PIG_RISK,CHICKEN_RISK,EGG_RISK"
            swCSV.WriteLine(Header)


            ' Headers go into the by-source file only when it starts fresh and the source is
            ' named. Appending runs add their rows beneath the header an earlier run wrote.
            If TAppend = False Then
                Header = "*HARP - HRACalc v" & version & " " & currdate & " - Cancer Risk by Receptor and Source -" & FileInputName
                If SrcName <> "All" Then
                    swBySrc.WriteLine(Header)
                End If
                Header = "SRC,REC,GRP,NETID,X,Y,RISK_SUM,SCENARIO,INH_RISK,SOIL_RISK,DERMAL_RISK,MMILK_RISK,WATER_RISK,FISH_RISK,CROP_RISK,BEEF_RISK,DAIRY_RISK,PIG_RISK,CHICKEN_RISK,EGG_RISK"

                If SrcName <> "All" Then
                    swBySrc.WriteLine(Header)
                End If

            End If


            ' Each receptor row is built into column 0 by string concatenation. After this loop
            ' the array holds text rather than numeric totals, so it cannot be summed again.
            For i = 0 To TotalRec - 1
                ' Both & and += concatenate here because the operands are strings. For example,
                ' receptor 3 becomes "3,GRP1,NET1,100,200," before the totals are added.
                RiskSumRow(i, 0) = RiskSumRow(i, 0) & str2
                RiskSumRow(i, 0) += RiskSumRow(i, 1) & str2
                RiskSumRow(i, 0) += RiskSumRow(i, 2) & str2
                RiskSumRow(i, 0) += RiskSumRow(i, 3) & str2
                RiskSumRow(i, 0) += RiskSumRow(i, 4) & str2
                ' The totals use the same scientific pattern as the detail file. The last column
                ' has no trailing comma.
                RiskSumRow(i, 0) = RiskSumRow(i, 0) & Format(RiskSumRow(i, 5), "0.0###e+00").ToString & str2
                RiskSumRow(i, 0) += RiskSumRow(i, 6) & str2
                RiskSumRow(i, 0) = RiskSumRow(i, 0) & Format(RiskSumRow(i, 7), "0.0###e+00").ToString & str2
                RiskSumRow(i, 0) = RiskSumRow(i, 0) & Format(RiskSumRow(i, 8), "0.0###e+00").ToString & str2
                RiskSumRow(i, 0) = RiskSumRow(i, 0) & Format(RiskSumRow(i, 9), "0.0###e+00").ToString & str2
                RiskSumRow(i, 0) = RiskSumRow(i, 0) & Format(RiskSumRow(i, 10), "0.0###e+00").ToString & str2
                RiskSumRow(i, 0) = RiskSumRow(i, 0) & Format(RiskSumRow(i, 11), "0.0###e+00").ToString & str2
                RiskSumRow(i, 0) = RiskSumRow(i, 0) & Format(RiskSumRow(i, 12), "0.0###e+00").ToString & str2
                RiskSumRow(i, 0) = RiskSumRow(i, 0) & Format(RiskSumRow(i, 13), "0.0###e+00").ToString & str2
                RiskSumRow(i, 0) = RiskSumRow(i, 0) & Format(RiskSumRow(i, 14), "0.0###e+00").ToString & str2
                RiskSumRow(i, 0) = RiskSumRow(i, 0) & Format(RiskSumRow(i, 15), "0.0###e+00").ToString & str2
                RiskSumRow(i, 0) = RiskSumRow(i, 0) & Format(RiskSumRow(i, 16), "0.0###e+00").ToString & str2
                RiskSumRow(i, 0) = RiskSumRow(i, 0) & Format(RiskSumRow(i, 17), "0.0###e+00").ToString & str2
                RiskSumRow(i, 0) = RiskSumRow(i, 0) & Format(RiskSumRow(i, 18), "0.0###e+00").ToString

                ' The summary applies the same receptor filter as the detail file. Because u was
                ' 1-based, row i matches RecInd = i + 1.
                If RecInd = -1 Then
                    swCSV.WriteLine(RiskSumRow(i, 0))
                    If SrcName <> "All" Then
                        ' Each by-source row is the summary row with the source name and a comma
                        ' in front, matching the extra SRC header column.
                        swBySrc.WriteLine(SrcName & str2 & RiskSumRow(i, 0))
                    End If
                Else
                    If RecInd = i + 1 Then
                        swCSV.WriteLine(RiskSumRow(i, 0))
                        If SrcName <> "All" Then
                            swBySrc.WriteLine(SrcName & str2 & RiskSumRow(i, 0))
                        End If
                    End If
                End If

            Next i

            swCSV.Close()

            ' The by-source writer is closed on every path, so the deletion below can remove the
            ' file in the "All" case.
            swBySrc.Close()

            ' These log messages name the files without the SrcName prefix.
            sboutlog.AppendLine("Cancer risk breakdown by pollutant and receptor saved to: " & OutputPath & "\" & Title & "CancerRisk.csv")
            sboutlog.AppendLine("Cancer risk total by receptor saved to: " & OutputPath & "\" & Title & "CancerRiskSumByRec.csv")

            If SrcName <> "All" Then
                sboutlog.AppendLine("Cancer risk total by receptor and source saved to: " & OutputPath & "\" & Title & "CancerRiskSumByRecBySrc.csv")
            Else
                ' For "All" the empty by-source file opened above is deleted, so only named-source
                ' runs leave one behind.
                System.IO.File.Delete(OutputPath & "\" & Title & "CancerRiskSumByRecBySrc.csv")
            End If

        Catch ex As Exception
            ' Parse errors, index errors and file errors all end up here with this same message.
            ' The files are closed so that the rows written so far reach the disk.
            sboutlog.AppendLine("Error reading cancer plotfile.  Check to make sure the selected file is a plotfile or one is specified.")
            ' swCSV is always open at this point: either the detail file or, after the swap, the
            ' summary file.
            swCSV.Close()
            swBySrc?.Close()
            ' Err1 is how the caller learns this step failed, because the exception itself is
            ' swallowed here.
            Err1 = True
        End Try

    End Sub
End Module
