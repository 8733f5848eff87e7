' Computes chronic noncancer hazard indices for every receptor and pollutant from AERMOD
' concentration files and writes them to CSV. For each pollutant it streams that pollutant's
' fixed-width receptor file. Each record's air concentration becomes an inhalation hazard
' quotient, and each enabled pathway adds its dose divided by the pollutant's oral reference
' value, across fourteen health endpoints. Under the Derived method the doses are recomputed so
' that only the two largest pathways keep HighEnd percentiles. Each record's row goes to a detail
' file, while endpoint values are summed per receptor across pollutants in TotalMediChronic. After
' the last pollutant those totals feed a per-receptor summary with the largest endpoint and, for a
' named source, a shared by-source file.
Option Strict Off
Option Explicit On
Imports System.Xml 'Provides the classes for processing XML data
Imports System.IO

Partial Module Main
    ''' <summary>
    ''' Takes no parameters. Everything it reads comes from module-level state such as OutputPath,
    ''' SrcName, Title, the rectArray tables, the pathway flags, CalcMethod and RecInd. Everything
    ''' it produces goes to CSV files and sboutlog. The pollutant loop has to finish before the
    ''' summary files are written, because the summary rows come from per-receptor totals that are
    ''' complete only after every pollutant has been added in.
    ''' </summary>
    Public Sub NCChronicCalculateRiskAERMOD()

        ' The mm variables hold the MMChronicDose part of each pathway result, which is used only
        ' as input to the mother's-milk calculation. The mlc variables hold each pathway's own
        ' ChronicDose, which feeds the hazard index and the detail row. All of them are
        ' procedure-level, so a value stays in place until the next record for a pathway whose
        ' flag is on overwrites it.
        Dim mmInhDose As Double
        Dim mlcSoil As Double
        Dim mlcDermal As Double
        Dim mlcWater As Double
        Dim mlcFish As Double
        Dim mlcCrop As Double
        Dim mlcBeef As Double
        Dim mlcDairy As Double
        Dim mlcPork As Double
        Dim mlcPoultry As Double
        Dim mlcEggs As Double
        ' Holds the mother's-milk dose built from mmInhDose and the summed oral MM doses. It is
        ' both added to the oral endpoints and ranked as the MMILK pathway in the Derived method.
        Dim mlcMMother As Double
        ' Sum of the ten oral MM doses (soil through eggs), recomputed before each mother's-milk
        ' call so that it always matches the latest pathway results.
        Dim mmOralDose As Double

        ' Set to 0 on each '*' line and incremented on each data line. Its value is therefore the
        ' one-based receptor number, written in the REC column and used, minus one, as the row of
        ' TotalMediChronic.
        Dim mlRecNum As Integer 'counter for receptors
        Dim mlsScenario As String

        Dim mlsTempStr As String
        Dim mlsLineStr As String
        Dim mlsCSVFileName As String
        Dim mlsHeadString As String
        Dim mlsCSVFileName2 As String
        ' Columns 0 to 5 hold REC, GRP, NETID, X, Y and SCENARIO as text, and each pollutant
        ' overwrites them. Columns 6 to 19 hold the fourteen endpoint totals in header order, CV
        ' through GENERAL, and each pollutant adds to them.
        Dim TotalMediChronic(,) As Object 'Total chronic risk for each receptor and each media for each pollutant
        ' The largest of the fourteen summed endpoint values for one receptor. It becomes the
        ' MAXHI column of the summary file.
        Dim maxRisk As Double

        Dim mmSoilDose As Double
        Dim mmDermalDose As Double
        Dim mmWaterDose As Double
        Dim mmFishDose As Double
        Dim mmCropDose As Double
        Dim mmBeefDose As Double
        Dim mmDairyDose As Double
        Dim mmPorkDose As Double
        Dim mmPoultryDose As Double
        Dim mmEggsDose As Double

        'get the output file name and path
        If SrcName <> "All" Then
            ' For example, OutputPath out, SrcName S1 and Title Run give
            ' out\S1.RunNCChronicRisk.csv. When SrcName is All the source prefix is dropped,
            ' giving out\RunNCChronicRisk.csv.
            mlsCSVFileName = OutputPath & "\" & SrcName & "." & Title & "NCChronicRisk.csv"
        Else
            mlsCSVFileName = OutputPath & "\" & Title & "NCChronicRisk.csv"
        End If

        ' The writer replaces any existing file of that name and stays open for the whole
        ' pollutant loop. Rows for every pollutant go into this one file, grouped by pollutant in
        ' loop order.
        Dim swCSV As New StreamWriter(mlsCSVFileName)

        ' Field delimiter placed between every column of the detail and summary rows.
        mlsTempStr = ","

        ' The title line starts with '*', the same first character that the reader below treats as
        ' a header line.
        mlsHeadString = "*HARP - HRACalc v" & version & " " & currdate & " - Chronic Risk -" & FileInputName
        swCSV.WriteLine(mlsHeadString)
        'add Inhalation for each health effects
        mlsHeadString = "REC,GRP,NETID,X,Y,CONC,POLID,POLABBREV,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL,DETAILS,INH_CONC,SOIL_DOSE,DERMAL_DOSE,MMILK_DOSE,WATER_DOSE,FISH_DOSE,CROP_DOSE,BEEF_DOSE,DAIRY_DOSE,PIG_DOSE,CHICKEN_DOSE,EGG_DOSE,1ST_DRIVER,2ND_DRIVER,3RD_DRIVER"
        ' This column list must stay in step with the row assembled below. That row holds eight
        ' receptor and pollutant fields, SCENARIO, the fourteen endpoint hazard indices in this
        ' order and a '*' under DETAILS. It then holds the concentration, eleven pathway doses and
        ' three driver names, the first of which is always INHALATION.
        swCSV.WriteLine(mlsHeadString)


        'store results to another 2D array to calculate the summary risk values for each chemical and each receptor
        ReDim TotalMediChronic(TotalRec - 1, 19)

        'Find dose-response info for the relevant pollutants
        For j As Integer = 0 To xmlPollutantNum(0).InnerText - 1
            'Get file containing air concentrations for the current pollutant
            Dim srTemp As StreamReader
            ' rectArrayGLCs(j, 0) holds the path of pollutant j's concentration file. The
            ' pollutant count comes from the InnerText of xmlPollutantNum(0), which Option Strict
            ' Off converts from text to a number for the loop bound. Every file has to list the
            ' same receptors in the same order, because a line's position alone decides which
            ' TotalMediChronic row it is added to.
            srTemp = New StreamReader(rectArrayGLCs(j, 0))
            ' Peek returns -1 once no characters remain, so every line is read, including a last
            ' line without a line break.
            While srTemp.Peek() >= 0
                ' Cleared for each line so that the row for one receptor never carries text from
                ' the previous one.
                mlsLineStr = ""

                Dim sLine As String = srTemp.ReadLine()

                ' Left returns an empty string for a blank line. Such a line therefore falls into
                ' the data branch, and converting its blank numeric fields raises an error.
                Dim firstChar As String = Left(sLine, 1)
                If firstChar = "*" Then
                    ' Any line that begins with '*' resets the counter, so numbering restarts at 1
                    ' after each header block. Header lines write nothing to the output.
                    mlRecNum = 0   '1st record must start with * 
                    'A file with an * in the beginning of the first record is record headers
                End If
                If firstChar <> "*" Then 'valid records

                    mlRecNum = mlRecNum + 1       'increment the record counter
                    ' Converted to stream reading commands
                    Dim AERMODconc As Double : AERMODconc = CDbl(Mid(sLine, 29, 14)) 'Concentration from AERMOD
                    ' RTrim removes only the trailing padding of the fixed-width field, so any
                    ' leading spaces stay in the group ID.
                    Dim mlsGroupID As String : mlsGroupID = RTrim(Mid(sLine, 80, 8)) 'AERMOD group ID
                    Dim mlCenX As Double : mlCenX = CDbl(Left(sLine, 14)) 'UTMX coordinate
                    Dim mlCenY As Double : mlCenY = CDbl(Mid(sLine, 15, 14)) 'UTMY coordinate
                    Dim mlsNetID As String : mlsNetID = RTrim(Mid(sLine, 100, 8)) 'netID
                    Dim mlWaterConc, mlFishConc, mlVegConc As Double
                    ' Pollutant j's values sit at row j + 2, the same row offset used for it in
                    ' rectArrayPol. Columns 2, 3 and 4 are passed on as the water, fish and
                    ' vegetation concentrations. None of them depends on the receptor line; only
                    ' the air concentration changes from line to line.
                    mlWaterConc = rectArrayPathway(j + 2, 2)
                    mlFishConc = rectArrayPathway(j + 2, 3)
                    mlVegConc = rectArrayPathway(j + 2, 4)

                    ' These first eight fields are fixed for the record, and the row is finished
                    ' only after the hazard indices are known. The abbreviation is wrapped in
                    ' double quotes so that a comma inside it does not split the CSV field.
                    mlsLineStr = mlRecNum.ToString & mlsTempStr _
                        & mlsGroupID & mlsTempStr _
                        & mlsNetID & mlsTempStr _
                        & mlCenX.ToString & mlsTempStr _
                        & mlCenY.ToString & mlsTempStr _
                        & AERMODconc.ToString & mlsTempStr _
                        & rectArrayPol(j + 2, 0).ToString & mlsTempStr _
                        & """" & rectArrayPol(j + 2, 1).ToString & """" & mlsTempStr

                    ' Single, so both reference values are held at single precision while the
                    ' concentrations and doses divided by them are Double.
                    Dim ChronicREL As Single
                    Dim Noehx As Single
                    ' These structures are declared inside the loop without initializers. VB does
                    ' not reinitialize such locals on each pass, so only the explicit resets below
                    ' keep one record's endpoint flags and hazard sums from carrying into the
                    ' next.
                    Dim hltppnc As TOHQinh 'total health effects for one pollutant
                    Dim hltpdnc As TOHQoral
                    Dim ppHI As TOHIs
                    Dim DIntake As DIntakeP
                    Dim MM As MDIntakeP
                    ' Filled in both branches of the CalcMethod test further down. They print in
                    ' the second and third driver columns.
                    Dim fDriver As String
                    Dim sDriver As String

                    ' Derived starts with HighEnd for every pathway; all but the two largest
                    ' pathways drop to Mean later. A CalcMethod outside these three cases leaves
                    ' IntakePercentile at whatever value it already had.
                    Select Case CalcMethod
                        Case "HighEnd"
                            IntakePercentile = "HighEnd"
                        Case "Mean"
                            IntakePercentile = "Mean"
                        Case "Derived"
                            IntakePercentile = "HighEnd"
                    End Select
                    'Initialize these variables
                    'risk driver for each pollutant and each health end-point
                    hltppnc.CV = False
                    hltppnc.CNS = False
                    hltppnc.IMMUN = False
                    hltppnc.KIDNEY = False
                    hltppnc.GILV = False
                    hltppnc.REPRODEVEL = False
                    hltppnc.RESP = False
                    hltppnc.SKIN = False
                    hltppnc.EYE = False
                    hltppnc.BONETEETH = False
                    hltppnc.ENDO = False
                    hltppnc.BLOOD = False
                    hltppnc.ODOR = False
                    hltppnc.GENERAL = False

                    hltpdnc.CV = False
                    hltpdnc.CNS = False
                    hltpdnc.IMMUN = False
                    hltpdnc.KIDNEY = False
                    hltpdnc.GILV = False
                    hltpdnc.REPRODEVEL = False
                    hltpdnc.RESP = False
                    hltpdnc.SKIN = False
                    hltpdnc.EYE = False
                    hltpdnc.BONETEETH = False
                    hltpdnc.ENDO = False
                    hltpdnc.BLOOD = False
                    hltpdnc.ODOR = False
                    hltpdnc.GENERAL = False

                    ' Columns 23 to 36 of the pollutant row mark the endpoints the inhalation
                    ' reference applies to, in the order CV, CNS, IMMUN, KIDNEY, GILV, REPRODEVEL,
                    ' RESP, SKIN, EYE, BONETEETH, ENDO, BLOOD, ODOR, GENERAL. Option Strict Off
                    ' tests each cell as a Boolean, so the stored value must convert to one.
                    If rectArrayPol(j + 2, 23) Then hltppnc.CV = True
                    If rectArrayPol(j + 2, 24) Then hltppnc.CNS = True
                    If rectArrayPol(j + 2, 25) Then hltppnc.IMMUN = True
                    If rectArrayPol(j + 2, 26) Then hltppnc.KIDNEY = True
                    If rectArrayPol(j + 2, 27) Then hltppnc.GILV = True
                    If rectArrayPol(j + 2, 28) Then hltppnc.REPRODEVEL = True
                    If rectArrayPol(j + 2, 29) Then hltppnc.RESP = True
                    If rectArrayPol(j + 2, 30) Then hltppnc.SKIN = True
                    If rectArrayPol(j + 2, 31) Then hltppnc.EYE = True
                    If rectArrayPol(j + 2, 32) Then hltppnc.BONETEETH = True
                    If rectArrayPol(j + 2, 33) Then hltppnc.ENDO = True
                    If rectArrayPol(j + 2, 34) Then hltppnc.BLOOD = True
                    If rectArrayPol(j + 2, 35) Then hltppnc.ODOR = True
                    If rectArrayPol(j + 2, 36) Then hltppnc.GENERAL = True

                    ' Columns 37 to 50 mark the same fourteen endpoints for the oral reference. A
                    ' pollutant can be flagged for an endpoint by one route and not the other, and
                    ' then only that route contributes to the endpoint.
                    If rectArrayPol(j + 2, 37) Then hltpdnc.CV = True
                    If rectArrayPol(j + 2, 38) Then hltpdnc.CNS = True
                    If rectArrayPol(j + 2, 39) Then hltpdnc.IMMUN = True
                    If rectArrayPol(j + 2, 40) Then hltpdnc.KIDNEY = True
                    If rectArrayPol(j + 2, 41) Then hltpdnc.GILV = True
                    If rectArrayPol(j + 2, 42) Then hltpdnc.REPRODEVEL = True
                    If rectArrayPol(j + 2, 43) Then hltpdnc.RESP = True
                    If rectArrayPol(j + 2, 44) Then hltpdnc.SKIN = True
                    If rectArrayPol(j + 2, 45) Then hltpdnc.EYE = True
                    If rectArrayPol(j + 2, 46) Then hltpdnc.BONETEETH = True
                    If rectArrayPol(j + 2, 47) Then hltpdnc.ENDO = True
                    If rectArrayPol(j + 2, 48) Then hltpdnc.BLOOD = True
                    If rectArrayPol(j + 2, 49) Then hltpdnc.ODOR = True
                    If rectArrayPol(j + 2, 50) Then hltpdnc.GENERAL = True

                    ' All fourteen sums start at zero for each record. An endpoint flagged by
                    ' neither route stays 0 and prints as 0.0e+00.
                    ppHI.CV = 0
                    ppHI.CNS = 0
                    ppHI.IMMUN = 0
                    ppHI.KIDNEY = 0
                    ppHI.GILV = 0
                    ppHI.REPRODEVEL = 0
                    ppHI.RESP = 0
                    ppHI.SKIN = 0
                    ppHI.EYE = 0
                    ppHI.BONETEETH = 0
                    ppHI.ENDO = 0
                    ppHI.BLOOD = 0
                    ppHI.ODOR = 0
                    ppHI.GENERAL = 0
                    ' ChronicREL is divided into the inhalation concentration and Noehx into the
                    ' oral doses. Val returns 0 for text that does not start with a number.
                    ChronicREL = Val(rectArrayPol(j + 2, 6))
                    Noehx = Val(rectArrayPol(j + 2, 7))

                    ' FlagInh is set True just before the test. The inhalation block here and the
                    ' later FlagInh checks therefore always run, and mmInhDose is always
                    ' refreshed.
                    FlagInh = True
                    If FlagInh Then 'Inhalation risk
                        ' Only MMChronicDose is kept from this call; the inhalation hazard
                        ' quotient below is built from the concentration itself. Column 3 of the
                        ' pollutant row, GLCAdjFactor and DBRType1 are passed through.
                        ' IntakePercentile is given twice, as the pathway percentile and as the
                        ' mother's-milk percentile, for this first pass.
                        mmInhDose = InhalationCalc(FlagTier2, AERMODconc, GLCAdjFactor,
                                           Val(rectArrayPol(j + 2, 3)), RecType, CalcMethod,
                                           WorkerEF, DBRType1, IntakePercentile, IntakePercentile, FlagFAH3rdTrito16, FlagFAH16to70).MMChronicDose
                        ' The inhalation hazard quotient is the air concentration divided by the
                        ' inhalation reference value in ChronicREL. For example, a concentration
                        ' of 0.5 with a ChronicREL of 2 gives 0.25. Each flagged endpoint is assigned,
                        ' not added to, so inhalation has to come before the oral pathways. A zero
                        ' ChronicREL makes floating-point division return Infinity, or NaN when the
                        ' concentration is also zero; it does not raise an error.
                        If hltppnc.CV Then ppHI.CV = AERMODconc / ChronicREL
                        If hltppnc.CNS Then ppHI.CNS = AERMODconc / ChronicREL
                        If hltppnc.IMMUN Then ppHI.IMMUN = AERMODconc / ChronicREL
                        If hltppnc.KIDNEY Then ppHI.KIDNEY = AERMODconc / ChronicREL
                        If hltppnc.GILV Then ppHI.GILV = AERMODconc / ChronicREL
                        If hltppnc.REPRODEVEL Then ppHI.REPRODEVEL = AERMODconc / ChronicREL
                        If hltppnc.RESP Then ppHI.RESP = AERMODconc / ChronicREL
                        If hltppnc.SKIN Then ppHI.SKIN = AERMODconc / ChronicREL
                        If hltppnc.EYE Then ppHI.EYE = AERMODconc / ChronicREL
                        If hltppnc.BONETEETH Then ppHI.BONETEETH = AERMODconc / ChronicREL
                        If hltppnc.ENDO Then ppHI.ENDO = AERMODconc / ChronicREL
                        If hltppnc.BLOOD Then ppHI.BLOOD = AERMODconc / ChronicREL
                        If hltppnc.ODOR Then ppHI.ODOR = AERMODconc / ChronicREL
                        If hltppnc.GENERAL Then ppHI.GENERAL = AERMODconc / ChronicREL
                    End If

                    ' Oral pathways add rather than assign, so each enabled one stacks on top of
                    ' the inhalation quotient. For example, with CV flagged for both routes, a
                    ' concentration of 0.5, ChronicREL 2, a soil dose of 0.002 and Noehx 0.01, CV
                    ' becomes 0.25 + 0.2 = 0.45.
                    If FlagSoil Then
                        ' Column 4 of the pollutant row goes to every oral pathway. Soil also
                        ' receives columns 74 and 75, SoilMixingRate and Deposition, and uses the
                        ' record's air concentration rather than a media concentration.
                        With SoilCalc(FlagTier2, AERMODconc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod,
                                      WorkerEF, SoilMixingRate, Deposition, IntakePercentile, IntakePercentile,
                                      Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)))
                            ' ChronicDose feeds the hazard index and the SOIL_DOSE column.
                            ' MMChronicDose is kept only for the mother's-milk total.
                            mlcSoil = .ChronicDose
                            mmSoilDose = .MMChronicDose
                        End With
                        ' A zero Noehx makes these floating-point divisions yield Infinity or NaN
                        ' instead of raising an error. That value then spreads into every flagged
                        ' endpoint and into the receptor totals.
                        If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcSoil / Noehx
                        If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcSoil / Noehx
                        If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcSoil / Noehx
                        If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcSoil / Noehx
                        If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcSoil / Noehx
                        If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcSoil / Noehx
                        If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcSoil / Noehx
                        If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcSoil / Noehx
                        If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcSoil / Noehx
                        If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcSoil / Noehx
                        If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcSoil / Noehx
                        If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcSoil / Noehx
                        If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcSoil / Noehx
                        If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcSoil / Noehx
                    End If

                    ' Unlike the ingestion pathways, DermalCalc takes no WorkerEF argument, and it
                    ' receives DermalClimate and column 78 of the pollutant row. Its dose is still
                    ' divided by the oral reference Noehx, the same way as the ingestion doses.
                    If FlagDermal Then
                        'start Dermal calculations
                        'DermalClimate factor passed to DermalCalc
                        With DermalCalc(FlagTier2, AERMODconc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod,
                                     SoilMixingRate, Deposition, IntakePercentile, IntakePercentile,
                                     Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 78)), DermalClimate)
                            mlcDermal = .ChronicDose
                            mmDermalDose = .MMChronicDose
                        End With
                        If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcDermal / Noehx
                        If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcDermal / Noehx
                        If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcDermal / Noehx
                        If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcDermal / Noehx
                        If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcDermal / Noehx
                        If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcDermal / Noehx
                        If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcDermal / Noehx
                        If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcDermal / Noehx
                        If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcDermal / Noehx
                        If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcDermal / Noehx
                        If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcDermal / Noehx
                        If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcDermal / Noehx
                        If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcDermal / Noehx
                        If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcDermal / Noehx
                    End If

                    ' Water uses the per-pollutant water concentration and the HWater settings.
                    ' None of its arguments varies between receptor lines, while the pathways
                    ' driven by the air concentration do.
                    If FlagWater Then
                        With WaterCalc(FlagTier2, mlWaterConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, IntakePercentile,
                                             HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction)
                            mlcWater = .ChronicDose
                            mmWaterDose = .MMChronicDose
                        End With

                        If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcWater / Noehx
                        If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcWater / Noehx
                        If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcWater / Noehx
                        If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcWater / Noehx
                        If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcWater / Noehx
                        If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcWater / Noehx
                        If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcWater / Noehx
                        If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcWater / Noehx
                        If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcWater / Noehx
                        If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcWater / Noehx
                        If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcWater / Noehx
                        If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcWater / Noehx
                        If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcWater / Noehx
                        If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcWater / Noehx
                    End If

                    ' Fish uses the per-pollutant fish concentration, the FWater settings and
                    ' column 76 of the pollutant row. As with water, none of its arguments depends
                    ' on the receptor line.
                    If FlagFish Then
                        With FishCalc(FlagTier2, mlFishConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, IntakePercentile,
                                     FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(j + 2, 76)))
                            mlcFish = .ChronicDose
                            mmFishDose = .MMChronicDose
                        End With
                        If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcFish / Noehx
                        If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcFish / Noehx
                        If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcFish / Noehx
                        If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcFish / Noehx
                        If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcFish / Noehx
                        If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcFish / Noehx
                        If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcFish / Noehx
                        If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcFish / Noehx
                        If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcFish / Noehx
                        If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcFish / Noehx
                        If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcFish / Noehx
                        If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcFish / Noehx
                        If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcFish / Noehx
                        If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcFish / Noehx
                    End If

                    ' The crop dose is the sum of four sub-pathway results. Each is computed from
                    ' the air concentration with its own pollutant column (66 exposed, 65 leafy,
                    ' 68 root, 67 protected) and its own H setting. For example, parts of 0.001,
                    ' 0.002, 0.0005 and 0.0005 give a crop dose of 0.004, which is then treated as
                    ' one CROP pathway for hazard and ranking.
                    If FlagCrop Then
                        Dim cropExposed As ExposedRisk = ExposedCalc(FlagTier2, AERMODconc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile,
                                            Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 66)), HExposed)
                        Dim cropLeafy As LeafyRisk = LeafyCalc(FlagTier2, AERMODconc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile,
                                            Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 65)), HLeafy)
                        Dim cropRoot As RootRisk = RootCalc(FlagTier2, AERMODconc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile,
                                            Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 68)), HRoot)
                        Dim cropProtected As ProtectedRisk = ProtectedCalc(FlagTier2, AERMODconc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile,
                                             Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 67)), HProtected)

                        mlcCrop = cropExposed.ChronicDose + cropLeafy.ChronicDose + cropRoot.ChronicDose + cropProtected.ChronicDose
                        mmCropDose = cropExposed.MMChronicDose + cropLeafy.MMChronicDose + cropRoot.MMChronicDose + cropProtected.MMChronicDose
                        If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcCrop / Noehx
                        If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcCrop / Noehx
                        If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcCrop / Noehx
                        If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcCrop / Noehx
                        If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcCrop / Noehx
                        If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcCrop / Noehx
                        If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcCrop / Noehx
                        If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcCrop / Noehx
                        If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcCrop / Noehx
                        If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcCrop / Noehx
                        If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcCrop / Noehx
                        If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcCrop / Noehx
                        If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcCrop / Noehx
                        If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcCrop / Noehx
                    End If
                    ' Beef and dairy are driven by the per-pollutant vegetation and water
                    ' concentrations instead of the air concentration. They share the BD water
                    ' settings and BWaterFraction. They differ in grazing fraction, H setting and
                    ' their final pollutant column, 72 for beef and 69 for dairy.
                    If FlagBeef Then
                        With BeefCalc(FlagTier2, mlVegConc, mlWaterConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile,
                                       Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)),
                                           BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, BGrazingFraction,
                                           HBeef, Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 72)))
                            mlcBeef = .ChronicDose
                            mmBeefDose = .MMChronicDose
                        End With

                        If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcBeef / Noehx
                        If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcBeef / Noehx
                        If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcBeef / Noehx
                        If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcBeef / Noehx
                        If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcBeef / Noehx
                        If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcBeef / Noehx
                        If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcBeef / Noehx
                        If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcBeef / Noehx
                        If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcBeef / Noehx
                        If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcBeef / Noehx
                        If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcBeef / Noehx
                        If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcBeef / Noehx
                        If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcBeef / Noehx
                        If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcBeef / Noehx
                    End If
                    If FlagDairy Then
                        With DairyCalc(FlagTier2, mlVegConc, mlWaterConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF,
                                               0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)),
                                               BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, DGrazingFraction, HDairy, Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 69)))
                            mlcDairy = .ChronicDose
                            mmDairyDose = .MMChronicDose
                        End With
                        If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcDairy / Noehx
                        If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcDairy / Noehx
                        If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcDairy / Noehx
                        If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcDairy / Noehx
                        If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcDairy / Noehx
                        If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcDairy / Noehx
                        If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcDairy / Noehx
                        If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcDairy / Noehx
                        If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcDairy / Noehx
                        If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcDairy / Noehx
                        If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcDairy / Noehx
                        If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcDairy / Noehx
                        If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcDairy / Noehx
                        If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcDairy / Noehx
                    End If

                    ' Pig, chicken and egg all take the air concentration and the water
                    ' concentration, share the PC water settings and the PF crop fractions, and
                    ' receive columns 65 to 68. Each also passes its own feed settings and one
                    ' animal-specific pollutant column: 73 for pig, 71 for chicken and 70 for egg.
                    If FlagPig Then
                        With PorkCalc(FlagTier2, AERMODconc, mlWaterConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF,
                                              0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)),
                                              PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround,
                                              HPork, Val(rectArrayPol(j + 2, 73)), Val(rectArrayPol(j + 2, 65)),
                                              Val(rectArrayPol(j + 2, 66)), Val(rectArrayPol(j + 2, 67)), Val(rectArrayPol(j + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                            mlcPork = .ChronicDose
                            mmPorkDose = .MMChronicDose
                        End With
                        If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcPork / Noehx
                        If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcPork / Noehx
                        If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcPork / Noehx
                        If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcPork / Noehx
                        If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcPork / Noehx
                        If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcPork / Noehx
                        If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcPork / Noehx
                        If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcPork / Noehx
                        If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcPork / Noehx
                        If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcPork / Noehx
                        If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcPork / Noehx
                        If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcPork / Noehx
                        If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcPork / Noehx
                        If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcPork / Noehx
                    End If

                    If FlagChicken Then
                        With PoultryCalc(FlagTier2, AERMODconc, mlWaterConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF,
                                                 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)),
                                                 PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(j + 2, 71)), Val(rectArrayPol(j + 2, 65)),
                                                 Val(rectArrayPol(j + 2, 66)), Val(rectArrayPol(j + 2, 67)), Val(rectArrayPol(j + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                            mlcPoultry = .ChronicDose
                            mmPoultryDose = .MMChronicDose
                        End With

                        If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcPoultry / Noehx
                        If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcPoultry / Noehx
                        If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcPoultry / Noehx
                        If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcPoultry / Noehx
                        If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcPoultry / Noehx
                        If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcPoultry / Noehx
                        If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcPoultry / Noehx
                        If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcPoultry / Noehx
                        If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcPoultry / Noehx
                        If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcPoultry / Noehx
                        If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcPoultry / Noehx
                        If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcPoultry / Noehx
                        If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcPoultry / Noehx
                        If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcPoultry / Noehx
                    End If

                    If FlagEgg Then
                        With EggsCalc(FlagTier2, AERMODconc, mlWaterConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF,
                                              0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)),
                                              PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(j + 2, 70)), Val(rectArrayPol(j + 2, 65)),
                                              Val(rectArrayPol(j + 2, 66)), Val(rectArrayPol(j + 2, 67)), Val(rectArrayPol(j + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                            mlcEggs = .ChronicDose
                            mmEggsDose = .MMChronicDose
                        End With
                        If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcEggs / Noehx
                        If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcEggs / Noehx
                        If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcEggs / Noehx
                        If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcEggs / Noehx
                        If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcEggs / Noehx
                        If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcEggs / Noehx
                        If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcEggs / Noehx
                        If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcEggs / Noehx
                        If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcEggs / Noehx
                        If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcEggs / Noehx
                        If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcEggs / Noehx
                        If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcEggs / Noehx
                        If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcEggs / Noehx
                        If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcEggs / Noehx
                    End If

                    ' This must follow all the other pathway blocks, because it sums their MM
                    ' doses. A pathway whose flag is off contributes zero, since its MM variable
                    ' is never assigned and starts at zero. The inhalation MM dose in
                    ' mmInhDose is passed in separately.
                    If FlagMMother Then
                        ' For example, a soil MM dose of 1e-4, a water MM dose of 3e-4 and every
                        ' other oral MM dose zero give an mmOralDose of 4e-4. That value goes with
                        ' mmInhDose and columns 94 and 95 of the pollutant row into
                        ' MMotherChronicCalc.
                        mmOralDose = mmSoilDose + mmDermalDose + mmWaterDose + mmFishDose + mmCropDose + mmBeefDose + mmDairyDose + mmPorkDose + mmPoultryDose + mmEggsDose
                        ' The result counts as one more oral dose. It is divided by Noehx and
                        ' added to each oral-flagged endpoint, and it fills the MMILK_DOSE column.
                        mlcMMother = MMotherChronicCalc(CalcMethod, IntakePercentile, Val(rectArrayPol(j + 2, 94)), Val(rectArrayPol(j + 2, 95)), mmInhDose, mmOralDose)
                        If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcMMother / Noehx
                        If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcMMother / Noehx
                        If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcMMother / Noehx
                        If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcMMother / Noehx
                        If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcMMother / Noehx
                        If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcMMother / Noehx
                        If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcMMother / Noehx
                        If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcMMother / Noehx
                        If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcMMother / Noehx
                        If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcMMother / Noehx
                        If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcMMother / Noehx
                        If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcMMother / Noehx
                        If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcMMother / Noehx
                        If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcMMother / Noehx
                    End If

                    ' The Derived method recomputes doses in up to two further passes. If mother's
                    ' milk contributes, its inputs are first redone with HighEnd kept only for the
                    ' two largest multipathway doses. Every pathway is then ranked by its own
                    ' dose, the top two keep HighEnd and the rest drop to Mean, and the hazard
                    ' indices are rebuilt from zero. Other methods write the first-pass results as
                    ' they stand.
                    If CalcMethod = "Derived" Then
                        ' SortedList keeps its keys in ascending order, so the entry at the last
                        ' index is the pathway with the largest dose, and the one before it is the
                        ' second largest. Doses are the keys and pathway names are the values.
                        ' RankOrder keeps two pathways with exactly the same non-zero dose.
                        Dim pathwayList As New SortedList(RankOrder)
                        ' mmPathwayList ranks the MMChronicDose values that feed mother's milk,
                        ' and pathwayList ranks each pathway's own ChronicDose. Both lists are
                        ' created fresh for every record, so no ranking carries over.
                        Dim mmPathwayList As New SortedList(RankOrder)
                        Dim firstDriver As String = ""
                        Dim secDriver As String = ""

                        Dim firstmultimedia As String = ""
                        Dim secmultimedia As String = ""
                        Dim numOfMMItem As Integer

                        'check if the pollutant has multiple-pathway risk
                        If FlagMMother And mlcMMother <> 0 Then

                            ' This branch runs only when mother's milk is enabled and produced a
                            ' nonzero dose. Zero doses are left out so that a disabled or empty
                            ' pathway can never be picked as one of the two largest.
                            If mmSoilDose <> 0 Then
                                mmPathwayList.Add(mmSoilDose, "SOIL")
                            End If
                            If mmDermalDose <> 0 Then
                                mmPathwayList.Add(mmDermalDose, "DERMAL")
                            End If
                            If mmWaterDose <> 0 Then
                                mmPathwayList.Add(mmWaterDose, "WATER")
                            End If
                            If mmFishDose <> 0 Then
                                mmPathwayList.Add(mmFishDose, "FISH")
                            End If
                            If mmCropDose <> 0 Then
                                mmPathwayList.Add(mmCropDose, "CROP")
                            End If
                            If mmBeefDose <> 0 Then
                                mmPathwayList.Add(mmBeefDose, "BEEF")
                            End If
                            If mmDairyDose <> 0 Then
                                mmPathwayList.Add(mmDairyDose, "DAIRY")
                            End If
                            If mmPorkDose <> 0 Then
                                mmPathwayList.Add(mmPorkDose, "PIG")
                            End If
                            If mmPoultryDose <> 0 Then
                                mmPathwayList.Add(mmPoultryDose, "CHICKEN")
                            End If
                            If mmEggsDose <> 0 Then
                                mmPathwayList.Add(mmEggsDose, "EGG")
                            End If
                            ' With n entries the largest sits at index n - 1 and the next at n -
                            ' 2. For example, soil 2e-5, fish 9e-5 and crop 4e-5 sort as SOIL,
                            ' CROP, FISH, so firstmultimedia is FISH and secmultimedia is CROP.
                            ' With one entry secmultimedia stays empty; with none, both do.
                            numOfMMItem = mmPathwayList.Keys.Count
                            If numOfMMItem <> 0 Then
                                firstmultimedia = mmPathwayList.GetByIndex(numOfMMItem - 1).ToString
                            End If
                            If numOfMMItem > 1 Then
                                secmultimedia = mmPathwayList.GetByIndex(numOfMMItem - 2).ToString
                            End If

                            ' Whenever this branch runs, MM.Inh is HighEnd, and each oral MM
                            ' percentile is HighEnd only for the two pathways found above. Empty
                            ' strings match no pathway name, so a missing second pathway leaves
                            ' every other field at Mean.
                            With MM
                                .Inh = "HighEnd"
                                .Soil = "Mean"
                                .Derm = "Mean"
                                .Water = "Mean"
                                .Fish = "Mean"
                                .Crop = "Mean"
                                .Beef = "Mean"
                                .Dairy = "Mean"
                                .Pig = "Mean"
                                .Chick = "Mean"
                                .Egg = "Mean"

                                'find output for multimedia result
                                If firstmultimedia = "SOIL" Or secmultimedia = "SOIL" Then
                                    .Soil = "HighEnd"
                                End If
                                If firstmultimedia = "DERMAL" Or secmultimedia = "DERMAL" Then
                                    .Derm = "HighEnd"
                                End If
                                If firstmultimedia = "WATER" Or secmultimedia = "WATER" Then
                                    .Water = "HighEnd"
                                End If
                                If firstmultimedia = "FISH" Or secmultimedia = "FISH" Then
                                    .Fish = "HighEnd"
                                End If
                                If firstmultimedia = "CROP" Or secmultimedia = "CROP" Then
                                    .Crop = "HighEnd"
                                End If
                                If firstmultimedia = "BEEF" Or secmultimedia = "BEEF" Then
                                    .Beef = "HighEnd"
                                End If
                                If firstmultimedia = "DAIRY" Or secmultimedia = "DAIRY" Then
                                    .Dairy = "HighEnd"
                                End If
                                If firstmultimedia = "PIG" Or secmultimedia = "PIG" Then
                                    .Pig = "HighEnd"
                                End If
                                If firstmultimedia = "CHICKEN" Or secmultimedia = "CHICKEN" Then
                                    .Chick = "HighEnd"
                                End If
                                If firstmultimedia = "EGG" Or secmultimedia = "EGG" Then
                                    .Egg = "HighEnd"
                                End If

                            End With

                            're-calculate Inhalation and multipathway doses for mother's milk

                            If FlagInh Then
                                ' These calls keep IntakePercentile as each pathway's own
                                ' percentile and pass the MM percentile chosen above. Only
                                ' MMChronicDose is kept, so the first-pass ChronicDose values and
                                ' hazard sums are untouched here.
                                mmInhDose = InhalationCalc(FlagTier2, AERMODconc, GLCAdjFactor,
                                   Val(rectArrayPol(j + 2, 3)), RecType, CalcMethod,
                                   WorkerEF, DBRType1, IntakePercentile, MM.Inh, FlagFAH3rdTrito16, FlagFAH16to70).MMChronicDose
                            End If

                            If FlagSoil Then
                                ' Only the soil MM dose is replaced; mlcSoil keeps its first-pass
                                ' value for the ranking that follows.
                                mmSoilDose = SoilCalc(FlagTier2, AERMODconc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod,
                                              WorkerEF, SoilMixingRate, Deposition, IntakePercentile, MM.Soil,
                                              Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75))).MMChronicDose
                            End If

                            If FlagDermal Then
                                mmDermalDose = DermalCalc(FlagTier2, AERMODconc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod,
                                             SoilMixingRate, Deposition, IntakePercentile, MM.Derm,
                                             Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 78)), DermalClimate).MMChronicDose
                            End If

                            If FlagWater Then
                                mmWaterDose = WaterCalc(FlagTier2, mlWaterConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, MM.Water,
                                         HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction).MMChronicDose
                            End If

                            If FlagFish Then
                                mmFishDose = FishCalc(FlagTier2, mlFishConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, MM.Fish,
                                             FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(j + 2, 76))).MMChronicDose
                            End If

                            If FlagCrop Then
                                ' All four crop parts share the single MM.Crop percentile, so the
                                ' crop contribution to mother's milk moves between Mean and
                                ' HighEnd as a whole.
                                Dim cropExposed As ExposedRisk = ExposedCalc(FlagTier2, AERMODconc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MM.Crop,
                                            Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 66)), HExposed)
                                Dim cropLeafy As LeafyRisk = LeafyCalc(FlagTier2, AERMODconc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MM.Crop,
                                            Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 65)), HLeafy)
                                Dim cropRoot As RootRisk = RootCalc(FlagTier2, AERMODconc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MM.Crop,
                                            Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 68)), HRoot)
                                Dim cropProtected As ProtectedRisk = ProtectedCalc(FlagTier2, AERMODconc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MM.Crop,
                                             Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 67)), HProtected)

                                mmCropDose = cropExposed.MMChronicDose + cropLeafy.MMChronicDose + cropRoot.MMChronicDose + cropProtected.MMChronicDose
                            End If
                            If FlagBeef Then
                                ' Beef and dairy keep the same vegetation and water inputs as the
                                ' first pass; only the MM percentile changes.
                                mmBeefDose = BeefCalc(FlagTier2, mlVegConc, mlWaterConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MM.Beef,
                                               Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)),
                                        BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, BGrazingFraction,
                                               HBeef, Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 72))).MMChronicDose
                            End If
                            If FlagDairy Then
                                mmDairyDose = DairyCalc(FlagTier2, mlVegConc, mlWaterConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MM.Dairy,
                                               Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)),
                                               BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, DGrazingFraction,
                                               HDairy, Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 69))).MMChronicDose
                            End If

                            If FlagPig Then
                                mmPorkDose = PorkCalc(FlagTier2, AERMODconc, mlWaterConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MM.Pig,
                                              Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)),
                                              PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround,
                                              HPork, Val(rectArrayPol(j + 2, 73)), Val(rectArrayPol(j + 2, 65)),
                                              Val(rectArrayPol(j + 2, 66)), Val(rectArrayPol(j + 2, 67)), Val(rectArrayPol(j + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot).MMChronicDose
                            End If

                            If FlagChicken Then
                                mmPoultryDose = PoultryCalc(FlagTier2, AERMODconc, mlWaterConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF,
                                                0.15, Deposition, IntakePercentile, MM.Chick, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)),
                                                PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(j + 2, 71)),
                                                Val(rectArrayPol(j + 2, 65)),
                                                Val(rectArrayPol(j + 2, 66)), Val(rectArrayPol(j + 2, 67)), Val(rectArrayPol(j + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot).MMChronicDose
                            End If

                            If FlagEgg Then
                                mmEggsDose = EggsCalc(FlagTier2, AERMODconc, mlWaterConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MM.Egg,
                                              Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)),
                                              PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(j + 2, 70)), Val(rectArrayPol(j + 2, 65)),
                                              Val(rectArrayPol(j + 2, 66)), Val(rectArrayPol(j + 2, 67)), Val(rectArrayPol(j + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot).MMChronicDose
                            End If

                            ' mlcMMother is recomputed from the new MM doses before the pathway
                            ' ranking below. The MMILK entry is therefore ranked with its adjusted
                            ' value, while every other entry keeps its first-pass HighEnd dose.
                            If FlagMMother Then
                                mmOralDose = mmSoilDose + mmDermalDose + mmWaterDose + mmFishDose + mmCropDose + mmBeefDose + mmDairyDose + mmPorkDose + mmPoultryDose + mmEggsDose
                                mlcMMother = MMotherChronicCalc(CalcMethod, IntakePercentile, Val(rectArrayPol(j + 2, 94)), Val(rectArrayPol(j + 2, 95)), mmInhDose, mmOralDose)
                            End If

                        Else
                            ' MM is still filled here because the final pass passes its fields to
                            ' every pathway call. In this branch all of them are Mean, inhalation
                            ' included.
                            With MM
                                .Inh = "Mean"
                                .Soil = "Mean"
                                .Derm = "Mean"
                                .Water = "Mean"
                                .Fish = "Mean"
                                .Crop = "Mean"
                                .Beef = "Mean"
                                .Dairy = "Mean"
                                .Pig = "Mean"
                                .Chick = "Mean"
                                .Egg = "Mean"
                            End With
                        End If

                        'start calculate risk summary for each pollutant

                        If mlcSoil <> 0 Then
                            ' Only nonzero doses enter the ranking, so a pathway that is switched
                            ' off or gives zero is never named as a driver. Inhalation is not
                            ' entered: it is written as the first driver in every row, and
                            ' DIntake.Inh is HighEnd regardless.
                            pathwayList.Add(mlcSoil, "SOIL")
                        End If
                        If mlcDermal <> 0 Then
                            pathwayList.Add(mlcDermal, "DERMAL")
                        End If
                        ' The mother's-milk dose competes with the other pathways under the name
                        ' MMILK, so it can become a driver and raise DIntake.MMilk to HighEnd.
                        If mlcMMother <> 0 Then
                            pathwayList.Add(mlcMMother, "MMILK")
                        End If

                        If mlcWater <> 0 Then
                            pathwayList.Add(mlcWater, "WATER")
                        End If

                        If mlcFish <> 0 Then

                            pathwayList.Add(mlcFish, "FISH")

                        End If

                        If mlcCrop <> 0 Then

                            pathwayList.Add(mlcCrop, "CROP")

                        End If

                        If mlcBeef <> 0 Then

                            pathwayList.Add(mlcBeef, "BEEF")
                        End If

                        If mlcDairy <> 0 Then

                            pathwayList.Add(mlcDairy, "DAIRY")

                        End If

                        If mlcPork <> 0 Then

                            pathwayList.Add(mlcPork, "PIG")

                        End If

                        If mlcPoultry <> 0 Then

                            pathwayList.Add(mlcPoultry, "CHICKEN")

                        End If

                        If mlcEggs <> 0 Then

                            pathwayList.Add(mlcEggs, "EGG")

                        End If

                        'get two pathway with highest risks

                        Dim numOfItem As Integer
                        ' For example, soil 0.003, MMILK 0.001, water 0.01 and crop 0.005 sort as
                        ' MMILK, SOIL, CROP, WATER, so firstDriver is WATER and secDriver is CROP.
                        ' With a single nonzero pathway secDriver stays empty and matches none of
                        ' the names below.
                        numOfItem = pathwayList.Keys.Count

                        If numOfItem <> 0 Then
                            firstDriver = pathwayList.GetByIndex(numOfItem - 1).ToString
                        End If

                        If numOfItem > 1 Then
                            secDriver = pathwayList.GetByIndex(numOfItem - 2).ToString
                        End If

                        'select percentiles for FirstDriver and SecDriver pathways
                        fDriver = firstDriver
                        ' These are the names printed in the driver columns after INHALATION; an
                        ' empty driver prints as an empty field.
                        sDriver = secDriver

                        ' DIntake holds the percentile used for each pathway's own chronic dose in
                        ' the final pass. Inhalation is always HighEnd, the two drivers are
                        ' HighEnd, and everything else is Mean. DIntake.MMilk is used only by the
                        ' mother's-milk call at the end.
                        With DIntake

                            .Inh = "HighEnd"
                            .Soil = "Mean"
                            .Derm = "Mean"
                            .Water = "Mean"
                            .Fish = "Mean"
                            .Crop = "Mean"
                            .Beef = "Mean"
                            .Dairy = "Mean"
                            .Pig = "Mean"
                            .Chick = "Mean"
                            .Egg = "Mean"
                            .MMilk = "Mean"

                            'find output for the pathway drivers
                            If firstDriver = "SOIL" Or secDriver = "SOIL" Then
                                .Soil = "HighEnd"
                            End If
                            If firstDriver = "DERMAL" Or secDriver = "DERMAL" Then
                                .Derm = "HighEnd"
                            End If
                            If firstDriver = "WATER" Or secDriver = "WATER" Then
                                .Water = "HighEnd"
                            End If
                            If firstDriver = "FISH" Or secDriver = "FISH" Then
                                .Fish = "HighEnd"
                            End If
                            If firstDriver = "CROP" Or secDriver = "CROP" Then
                                .Crop = "HighEnd"
                            End If
                            If firstDriver = "BEEF" Or secDriver = "BEEF" Then
                                .Beef = "HighEnd"
                            End If
                            If firstDriver = "DAIRY" Or secDriver = "DAIRY" Then
                                .Dairy = "HighEnd"
                            End If
                            If firstDriver = "PIG" Or secDriver = "PIG" Then
                                .Pig = "HighEnd"
                            End If
                            If firstDriver = "CHICKEN" Or secDriver = "CHICKEN" Then
                                .Chick = "HighEnd"
                            End If
                            If firstDriver = "EGG" Or secDriver = "EGG" Then
                                .Egg = "HighEnd"
                            End If
                            If firstDriver = "MMILK" Or secDriver = "MMILK" Then
                                .MMilk = "HighEnd"
                            End If

                        End With

                        'initialize HI calculation for each pollutant on each receptor

                        ppHI.CV = 0
                        ' The sums are cleared again because the final pass rebuilds every
                        ' endpoint. Without this reset the first-pass values would be added a
                        ' second time on top of the recomputed ones.
                        ppHI.CNS = 0
                        ppHI.IMMUN = 0
                        ppHI.KIDNEY = 0
                        ppHI.GILV = 0
                        ppHI.REPRODEVEL = 0
                        ppHI.RESP = 0
                        ppHI.SKIN = 0
                        ppHI.EYE = 0
                        ppHI.BONETEETH = 0
                        ppHI.ENDO = 0
                        ppHI.BLOOD = 0
                        ppHI.ODOR = 0
                        ppHI.GENERAL = 0

                        If FlagInh Then

                            ' The inhalation hazard quotient comes from the raw concentration, not
                            ' from this call. The call is made only to refresh mmInhDose,
                            ' which is an input to the mother's-milk dose at the end of this pass.
                            mmInhDose = InhalationCalc(FlagTier2, AERMODconc, GLCAdjFactor,
                                               Val(rectArrayPol(j + 2, 3)), RecType, CalcMethod,
                                               WorkerEF, DBRType1, DIntake.Inh, MM.Inh, FlagFAH3rdTrito16, FlagFAH16to70).MMChronicDose
                            If hltppnc.CV Then ppHI.CV = AERMODconc / ChronicREL
                            If hltppnc.CNS Then ppHI.CNS = AERMODconc / ChronicREL
                            If hltppnc.IMMUN Then ppHI.IMMUN = AERMODconc / ChronicREL
                            If hltppnc.KIDNEY Then ppHI.KIDNEY = AERMODconc / ChronicREL
                            If hltppnc.GILV Then ppHI.GILV = AERMODconc / ChronicREL
                            If hltppnc.REPRODEVEL Then ppHI.REPRODEVEL = AERMODconc / ChronicREL
                            If hltppnc.RESP Then ppHI.RESP = AERMODconc / ChronicREL
                            If hltppnc.SKIN Then ppHI.SKIN = AERMODconc / ChronicREL
                            If hltppnc.EYE Then ppHI.EYE = AERMODconc / ChronicREL
                            If hltppnc.BONETEETH Then ppHI.BONETEETH = AERMODconc / ChronicREL
                            If hltppnc.ENDO Then ppHI.ENDO = AERMODconc / ChronicREL
                            If hltppnc.BLOOD Then ppHI.BLOOD = AERMODconc / ChronicREL
                            If hltppnc.ODOR Then ppHI.ODOR = AERMODconc / ChronicREL
                            If hltppnc.GENERAL Then ppHI.GENERAL = AERMODconc / ChronicREL
                        End If


                        ' Each pathway call now gets its DIntake percentile for its own dose and
                        ' its MM percentile for its mother's-milk share, and both the mlc and mm
                        ' values are replaced. The doses written to the row are therefore this
                        ' final pass's, with Mean for pathways that are not drivers.
                        If FlagSoil Then
                            With SoilCalc(FlagTier2, AERMODconc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod,
                                          WorkerEF, SoilMixingRate, Deposition, DIntake.Soil, MM.Soil,
                                          Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)))
                                mlcSoil = .ChronicDose
                                mmSoilDose = .MMChronicDose
                            End With
                            If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcSoil / Noehx
                            If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcSoil / Noehx
                            If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcSoil / Noehx
                            If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcSoil / Noehx
                            If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcSoil / Noehx
                            If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcSoil / Noehx
                            If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcSoil / Noehx
                            If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcSoil / Noehx
                            If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcSoil / Noehx
                            If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcSoil / Noehx
                            If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcSoil / Noehx
                            If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcSoil / Noehx
                            If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcSoil / Noehx
                            If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcSoil / Noehx
                        End If

                        If FlagDermal Then
                            'start Dermal calculations
                            With DermalCalc(FlagTier2, AERMODconc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod,
                                         SoilMixingRate, Deposition, DIntake.Derm, MM.Derm,
                                         Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 78)), DermalClimate)
                                mlcDermal = .ChronicDose
                                mmDermalDose = .MMChronicDose
                            End With
                            If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcDermal / Noehx
                            If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcDermal / Noehx
                            If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcDermal / Noehx
                            If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcDermal / Noehx
                            If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcDermal / Noehx
                            If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcDermal / Noehx
                            If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcDermal / Noehx
                            If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcDermal / Noehx
                            If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcDermal / Noehx
                            If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcDermal / Noehx
                            If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcDermal / Noehx
                            If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcDermal / Noehx
                            If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcDermal / Noehx
                            If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcDermal / Noehx
                        End If

                        If FlagWater Then
                            ' The water dose is recomputed at the chosen percentile; in the
                            ' Derived run only a top-two ranking lifts it to HighEnd.
                            With WaterCalc(FlagTier2, mlWaterConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, DIntake.Water, MM.Water,
                                     HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction)
                                mlcWater = .ChronicDose
                                mmWaterDose = .MMChronicDose
                            End With

                            If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcWater / Noehx
                            If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcWater / Noehx
                            If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcWater / Noehx
                            If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcWater / Noehx
                            If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcWater / Noehx
                            If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcWater / Noehx
                            If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcWater / Noehx
                            If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcWater / Noehx
                            If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcWater / Noehx
                            If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcWater / Noehx
                            If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcWater / Noehx
                            If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcWater / Noehx
                            If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcWater / Noehx
                            If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcWater / Noehx
                        End If

                        If FlagFish Then
                            With FishCalc(FlagTier2, mlFishConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, DIntake.Fish, MM.Fish,
                                         FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(j + 2, 76)))
                                mlcFish = .ChronicDose
                                mmFishDose = .MMChronicDose
                            End With
                            If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcFish / Noehx
                            If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcFish / Noehx
                            If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcFish / Noehx
                            If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcFish / Noehx
                            If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcFish / Noehx
                            If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcFish / Noehx
                            If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcFish / Noehx
                            If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcFish / Noehx
                            If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcFish / Noehx
                            If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcFish / Noehx
                            If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcFish / Noehx
                            If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcFish / Noehx
                            If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcFish / Noehx
                            If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcFish / Noehx
                        End If

                        If FlagCrop Then
                            ' All four crop parts take DIntake.Crop, so the crop is lifted as a
                            ' whole and never one part alone.
                            Dim cropExposed As ExposedRisk = ExposedCalc(FlagTier2, AERMODconc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Crop, MM.Crop,
                                        Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 66)), HExposed)
                            Dim cropLeafy As LeafyRisk = LeafyCalc(FlagTier2, AERMODconc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Crop, MM.Crop,
                                        Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 65)), HLeafy)
                            Dim cropRoot As RootRisk = RootCalc(FlagTier2, AERMODconc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Crop, MM.Crop,
                                        Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 68)), HRoot)
                            Dim cropProtected As ProtectedRisk = ProtectedCalc(FlagTier2, AERMODconc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Crop, MM.Crop,
                                        Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)), Val(rectArrayPol(j + 2, 67)), HProtected)

                            mlcCrop = cropExposed.ChronicDose + cropLeafy.ChronicDose + cropRoot.ChronicDose + cropProtected.ChronicDose
                            mmCropDose = cropExposed.MMChronicDose + cropLeafy.MMChronicDose + cropRoot.MMChronicDose + cropProtected.MMChronicDose
                            If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcCrop / Noehx
                            If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcCrop / Noehx
                            If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcCrop / Noehx
                            If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcCrop / Noehx
                            If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcCrop / Noehx
                            If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcCrop / Noehx
                            If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcCrop / Noehx
                            If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcCrop / Noehx
                            If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcCrop / Noehx
                            If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcCrop / Noehx
                            If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcCrop / Noehx
                            If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcCrop / Noehx
                            If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcCrop / Noehx
                            If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcCrop / Noehx
                        End If
                        If FlagBeef Then
                            ' Beef and dairy again use the vegetation and water concentrations,
                            ' now with their DIntake and MM percentiles.
                            With BeefCalc(FlagTier2, mlVegConc, mlWaterConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Beef, MM.Beef,
                                           Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)),
                                    BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, BGrazingFraction,
                                           HBeef, Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 72)))
                                mlcBeef = .ChronicDose
                                mmBeefDose = .MMChronicDose
                            End With

                            If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcBeef / Noehx
                            If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcBeef / Noehx
                            If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcBeef / Noehx
                            If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcBeef / Noehx
                            If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcBeef / Noehx
                            If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcBeef / Noehx
                            If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcBeef / Noehx
                            If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcBeef / Noehx
                            If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcBeef / Noehx
                            If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcBeef / Noehx
                            If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcBeef / Noehx
                            If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcBeef / Noehx
                            If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcBeef / Noehx
                            If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcBeef / Noehx
                        End If
                        If FlagDairy Then
                            With DairyCalc(FlagTier2, mlVegConc, mlWaterConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF,
                                                   0.15, Deposition, DIntake.Dairy, MM.Dairy, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)),
                                                   BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, DGrazingFraction, HDairy, Val(rectArrayPol(j + 2, 65)), Val(rectArrayPol(j + 2, 69)))
                                mlcDairy = .ChronicDose
                                mmDairyDose = .MMChronicDose
                            End With
                            If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcDairy / Noehx
                            If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcDairy / Noehx
                            If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcDairy / Noehx
                            If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcDairy / Noehx
                            If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcDairy / Noehx
                            If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcDairy / Noehx
                            If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcDairy / Noehx
                            If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcDairy / Noehx
                            If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcDairy / Noehx
                            If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcDairy / Noehx
                            If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcDairy / Noehx
                            If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcDairy / Noehx
                            If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcDairy / Noehx
                            If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcDairy / Noehx
                        End If

                        If FlagPig Then
                            ' Pig, chicken and egg are recomputed the same way, each with its own
                            ' DIntake and MM percentile.
                            With PorkCalc(FlagTier2, AERMODconc, mlWaterConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Pig, MM.Pig,
                                          Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)),
                                          PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround,
                                          HPork, Val(rectArrayPol(j + 2, 73)), Val(rectArrayPol(j + 2, 65)),
                                          Val(rectArrayPol(j + 2, 66)), Val(rectArrayPol(j + 2, 67)), Val(rectArrayPol(j + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                                mlcPork = .ChronicDose
                                mmPorkDose = .MMChronicDose
                            End With
                            If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcPork / Noehx
                            If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcPork / Noehx
                            If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcPork / Noehx
                            If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcPork / Noehx
                            If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcPork / Noehx
                            If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcPork / Noehx
                            If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcPork / Noehx
                            If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcPork / Noehx
                            If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcPork / Noehx
                            If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcPork / Noehx
                            If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcPork / Noehx
                            If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcPork / Noehx
                            If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcPork / Noehx
                            If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcPork / Noehx
                        End If

                        If FlagChicken Then
                            With PoultryCalc(FlagTier2, AERMODconc, mlWaterConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF,
                                                    0.15, Deposition, DIntake.Chick, MM.Chick, Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)),
                                                    PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(j + 2, 71)),
                                                    Val(rectArrayPol(j + 2, 65)),
                                                    Val(rectArrayPol(j + 2, 66)), Val(rectArrayPol(j + 2, 67)), Val(rectArrayPol(j + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                                mlcPoultry = .ChronicDose
                                mmPoultryDose = .MMChronicDose
                            End With

                            If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcPoultry / Noehx
                            If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcPoultry / Noehx
                            If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcPoultry / Noehx
                            If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcPoultry / Noehx
                            If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcPoultry / Noehx
                            If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcPoultry / Noehx
                            If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcPoultry / Noehx
                            If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcPoultry / Noehx
                            If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcPoultry / Noehx
                            If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcPoultry / Noehx
                            If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcPoultry / Noehx
                            If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcPoultry / Noehx
                            If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcPoultry / Noehx
                            If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcPoultry / Noehx
                        End If

                        If FlagEgg Then
                            With EggsCalc(FlagTier2, AERMODconc, mlWaterConc, Val(rectArrayPol(j + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Egg, MM.Egg,
                                          Val(rectArrayPol(j + 2, 74)), Val(rectArrayPol(j + 2, 75)),
                                          PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(j + 2, 70)), Val(rectArrayPol(j + 2, 65)),
                                          Val(rectArrayPol(j + 2, 66)), Val(rectArrayPol(j + 2, 67)), Val(rectArrayPol(j + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                                mlcEggs = .ChronicDose
                                mmEggsDose = .MMChronicDose
                            End With
                            If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcEggs / Noehx
                            If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcEggs / Noehx
                            If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcEggs / Noehx
                            If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcEggs / Noehx
                            If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcEggs / Noehx
                            If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcEggs / Noehx
                            If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcEggs / Noehx
                            If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcEggs / Noehx
                            If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcEggs / Noehx
                            If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcEggs / Noehx
                            If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcEggs / Noehx
                            If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcEggs / Noehx
                            If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcEggs / Noehx
                            If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcEggs / Noehx
                        End If

                        If FlagMMother Then
                            ' The MM doses summed here are the final-pass values, computed with
                            ' the MM percentiles. mmInhDose comes from the final inhalation call
                            ' above.
                            mmOralDose = mmSoilDose + mmDermalDose + mmWaterDose + mmFishDose + mmCropDose + mmBeefDose + mmDairyDose + mmPorkDose + mmPoultryDose + mmEggsDose

                            ' Unlike the earlier passes, this call uses DIntake.MMilk instead of
                            ' IntakePercentile. Mother's milk therefore gets HighEnd only when it
                            ' was itself one of the two drivers.
                            mlcMMother = MMotherChronicCalc(CalcMethod, DIntake.MMilk, Val(rectArrayPol(j + 2, 94)), Val(rectArrayPol(j + 2, 95)), mmInhDose, mmOralDose)
                            If hltpdnc.CV Then ppHI.CV = ppHI.CV + mlcMMother / Noehx
                            If hltpdnc.CNS Then ppHI.CNS = ppHI.CNS + mlcMMother / Noehx
                            If hltpdnc.IMMUN Then ppHI.IMMUN = ppHI.IMMUN + mlcMMother / Noehx
                            If hltpdnc.KIDNEY Then ppHI.KIDNEY = ppHI.KIDNEY + mlcMMother / Noehx
                            If hltpdnc.GILV Then ppHI.GILV = ppHI.GILV + mlcMMother / Noehx
                            If hltpdnc.REPRODEVEL Then ppHI.REPRODEVEL = ppHI.REPRODEVEL + mlcMMother / Noehx
                            If hltpdnc.RESP Then ppHI.RESP = ppHI.RESP + mlcMMother / Noehx
                            If hltpdnc.SKIN Then ppHI.SKIN = ppHI.SKIN + mlcMMother / Noehx
                            If hltpdnc.EYE Then ppHI.EYE = ppHI.EYE + mlcMMother / Noehx
                            If hltpdnc.BONETEETH Then ppHI.BONETEETH = ppHI.BONETEETH + mlcMMother / Noehx
                            If hltpdnc.ENDO Then ppHI.ENDO = ppHI.ENDO + mlcMMother / Noehx
                            If hltpdnc.BLOOD Then ppHI.BLOOD = ppHI.BLOOD + mlcMMother / Noehx
                            If hltpdnc.ODOR Then ppHI.ODOR = ppHI.ODOR + mlcMMother / Noehx
                            If hltpdnc.GENERAL Then ppHI.GENERAL = ppHI.GENERAL + mlcMMother / Noehx
                        End If

                    Else
                        'when calculation method is not derived, use user provide calculation percentile as the driver and call PP as result
                        fDriver = "NA"
                        ' Under HighEnd or Mean every pathway used the same percentile, so there
                        ' is no driver ranking and both driver columns print NA.
                        sDriver = "NA"
                    End If

                    ' CalcMethod, ScenarioInfo and ScenarioUD are appended with no separator. A
                    ' comma inside any of them would split the SCENARIO field of the CSV. The same
                    ' text is also stored in column 5 of TotalMediChronic.
                    mlsScenario = "NonCancerChronic" & CalcMethod & ScenarioInfo & ScenarioUD

                    mlsLineStr = mlsLineStr & mlsScenario & mlsTempStr
                    ' Format with 0.0###e+00 prints one leading digit, one to four decimals and a
                    ' signed two-digit exponent. For example, 0.25 becomes 2.5e-01, 0.000123456
                    ' becomes 1.2346e-04 and zero becomes 0.0e+00. The endpoint order here has to
                    ' match the header.
                    mlsLineStr = mlsLineStr + Format(ppHI.CV, "0.0###e+00").ToString + mlsTempStr _
                                    + Format(ppHI.CNS, "0.0###e+00").ToString + mlsTempStr _
                                    + Format(ppHI.IMMUN, "0.0###e+00").ToString + mlsTempStr _
                                    + Format(ppHI.KIDNEY, "0.0###e+00").ToString + mlsTempStr
                    mlsLineStr = mlsLineStr + Format(ppHI.GILV, "0.0###e+00").ToString + mlsTempStr _
                                  + Format(ppHI.REPRODEVEL, "0.0###e+00").ToString + mlsTempStr _
                                  + Format(ppHI.RESP, "0.0###e+00").ToString + mlsTempStr
                    mlsLineStr = mlsLineStr + Format(ppHI.SKIN, "0.0###e+00").ToString + mlsTempStr _
                                 + Format(ppHI.EYE, "0.0###e+00").ToString + mlsTempStr _
                                 + Format(ppHI.BONETEETH, "0.0###e+00").ToString + mlsTempStr
                    mlsLineStr = mlsLineStr + Format(ppHI.ENDO, "0.0###e+00").ToString + mlsTempStr _
                                 + Format(ppHI.BLOOD, "0.0###e+00").ToString + mlsTempStr _
                                 + Format(ppHI.ODOR, "0.0###e+00").ToString + mlsTempStr _
                                 + Format(ppHI.GENERAL, "0.0###e+00").ToString + mlsTempStr

                    ' DETAILS is always '*', and the three driver columns are INHALATION followed
                    ' by fDriver and sDriver. In a Derived run the doses printed are final-pass
                    ' values; in other runs they come from the single pass at IntakePercentile.
                    mlsLineStr = mlsLineStr + "*" + mlsTempStr _
                        + Format(AERMODconc, "0.0###e+00") + mlsTempStr _
                         + Format(mlcSoil, "0.0###e+00").ToString + mlsTempStr _
                         + Format(mlcDermal, "0.0###e+00").ToString + mlsTempStr _
                         + Format(mlcMMother, "0.0###e+00").ToString + mlsTempStr _
                         + Format(mlcWater, "0.0###e+00").ToString + mlsTempStr _
                         + Format(mlcFish, "0.0###e+00").ToString + mlsTempStr _
                         + Format(mlcCrop, "0.0###e+00").ToString + mlsTempStr _
                         + Format(mlcBeef, "0.0###e+00").ToString + mlsTempStr _
                         + Format(mlcDairy, "0.0###e+00").ToString + mlsTempStr _
                         + Format(mlcPork, "0.0###e+00").ToString + mlsTempStr _
                         + Format(mlcPoultry, "0.0###e+00").ToString + mlsTempStr _
                         + Format(mlcEggs, "0.0###e+00").ToString + mlsTempStr _
                         + "INHALATION" + mlsTempStr _
                         + fDriver + mlsTempStr _
                         + sDriver

                    ' A RecInd of -1 writes every receptor; any other value writes only the record
                    ' whose one-based number equals it. The totals below are stored either way, so
                    ' the summary loop still sees every receptor.
                    If RecInd = -1 Then
                        swCSV.WriteLine(mlsLineStr)

                    ElseIf RecInd = mlRecNum Then
                        swCSV.WriteLine(mlsLineStr)
                    End If           'Check if current row contains receptor of interest

                    'store all results for each receptor and each media and each pollutant to array TotalMediChronic()
                    TotalMediChronic(mlRecNum - 1, 0) = mlRecNum.ToString
                    TotalMediChronic(mlRecNum - 1, 1) = mlsGroupID
                    TotalMediChronic(mlRecNum - 1, 2) = mlsNetID
                    TotalMediChronic(mlRecNum - 1, 3) = mlCenX.ToString
                    TotalMediChronic(mlRecNum - 1, 4) = mlCenY.ToString
                    TotalMediChronic(mlRecNum - 1, 5) = mlsScenario
                    ' The endpoint cells start as Nothing, which late-bound addition under Option
                    ' Strict Off treats as zero on the first add. After all pollutants each cell
                    ' holds the sum. For example, CV 0.25 from one pollutant and 0.1 from another
                    ' give 0.35.
                    TotalMediChronic(mlRecNum - 1, 6) += ppHI.CV
                    TotalMediChronic(mlRecNum - 1, 7) += ppHI.CNS
                    TotalMediChronic(mlRecNum - 1, 8) += ppHI.IMMUN
                    TotalMediChronic(mlRecNum - 1, 9) += ppHI.KIDNEY
                    TotalMediChronic(mlRecNum - 1, 10) += ppHI.GILV
                    TotalMediChronic(mlRecNum - 1, 11) += ppHI.REPRODEVEL
                    TotalMediChronic(mlRecNum - 1, 12) += ppHI.RESP
                    TotalMediChronic(mlRecNum - 1, 13) += ppHI.SKIN
                    TotalMediChronic(mlRecNum - 1, 14) += ppHI.EYE
                    TotalMediChronic(mlRecNum - 1, 15) += ppHI.BONETEETH
                    TotalMediChronic(mlRecNum - 1, 16) += ppHI.ENDO
                    TotalMediChronic(mlRecNum - 1, 17) += ppHI.BLOOD
                    TotalMediChronic(mlRecNum - 1, 18) += ppHI.ODOR
                    TotalMediChronic(mlRecNum - 1, 19) += ppHI.GENERAL

                End If
            End While 'End of looping through lines of AERMOD chronic file

            'Close file for each pollutant
            srTemp.Close()
        Next 'Pollutant j

        ' Closed only after the last pollutant, so the detail file holds every pollutant's rows.
        swCSV.Close()

        '****************************************
        ' Save condensed CSV output file         *
        '****************************************

        'create a separate output for chemical risk sum by receptor, max(hi) and sum of all media

        If SrcName <> "All" Then
            ' Named like the detail file but with the SumByRec suffix. For example, SrcName S1 and
            ' Title Run give S1.RunNCChronicRiskSumByRec.csv.
            mlsCSVFileName2 = OutputPath & "\" & SrcName & "." & Title & "NCChronicRiskSumByRec.csv"
        Else
            mlsCSVFileName2 = OutputPath & "\" & Title & "NCChronicRiskSumByRec.csv"
        End If
        Dim swCSV2 As New StreamWriter(mlsCSVFileName2)
        ' The by-source file name has no source prefix, so runs for different sources share it,
        ' and TAppend decides whether this run appends to it or overwrites it. It is opened even
        ' when SrcName is All; in that case it gets no rows and is deleted at the end.
        Dim swBySrc As New StreamWriter(OutputPath & "\" & Title & "NCChronicRiskSumByRecBySrc.csv", TAppend)


        mlsTempStr = ","
        mlsHeadString = "*HARP - HRACalc v" & version & " " & currdate & " - Chronic Risk -" & FileInputName
        swCSV2.WriteLine(mlsHeadString)

        ' The summary columns are the six text columns of TotalMediChronic, the fourteen endpoint
        ' totals in the same order as the detail file, and MAXHI.
        mlsHeadString = "REC,GRP,NETID,X,Y,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL,MAXHI"
        swCSV2.WriteLine(mlsHeadString)

        'create a separate output for chemical risk sum by src and receptor with max(HI)
        If TAppend = False Then

            ' Headers go to the by-source file only when it is started fresh with TAppend False.
            ' Later appending runs add data rows under the header written by the first run. For
            ' SrcName All nothing is written, since the file is removed afterwards.
            mlsHeadString = "*HARP - HRACalc v" & version & " " & currdate & " - Chronic Risk by Receptor and Source -" & FileInputName
            If SrcName <> "All" Then
                swBySrc.WriteLine(mlsHeadString)
            End If
            mlsHeadString = "SRC,REC,GRP,NETID,X,Y,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL,MAXHI"
            If SrcName <> "All" Then
                swBySrc.WriteLine(mlsHeadString)
            End If
        End If
        'loop to manipulate array TotalMediChronic(,), and find max(HI) and sum of all media for each rec and each pollutant
        For m As Integer = 0 To TotalRec - 1

            ' Under Option Strict Off, + binds before &, so each step first joins the text column
            ' to the running string and then adds the comma. Every operand here is a string, so +
            ' concatenates.
            Dim mlsSumStr As String = TotalMediChronic(m, 0) & mlsTempStr
            mlsSumStr = mlsSumStr + TotalMediChronic(m, 1) & mlsTempStr
            mlsSumStr = mlsSumStr + TotalMediChronic(m, 2) & mlsTempStr
            mlsSumStr = mlsSumStr + TotalMediChronic(m, 3) & mlsTempStr
            mlsSumStr = mlsSumStr + TotalMediChronic(m, 4) & mlsTempStr
            mlsSumStr = mlsSumStr + TotalMediChronic(m, 5) & mlsTempStr

            ' The endpoint totals are Objects holding Doubles. They are formatted with the same
            ' pattern as the detail file, so both files show the same precision.
            mlsSumStr = mlsSumStr + Format(TotalMediChronic(m, 6), "0.0###e+00").ToString + mlsTempStr
            mlsSumStr = mlsSumStr + Format(TotalMediChronic(m, 7), "0.0###e+00").ToString + mlsTempStr
            mlsSumStr = mlsSumStr + Format(TotalMediChronic(m, 8), "0.0###e+00").ToString + mlsTempStr
            mlsSumStr = mlsSumStr + Format(TotalMediChronic(m, 9), "0.0###e+00").ToString + mlsTempStr
            mlsSumStr = mlsSumStr + Format(TotalMediChronic(m, 10), "0.0###e+00").ToString + mlsTempStr
            mlsSumStr = mlsSumStr + Format(TotalMediChronic(m, 11), "0.0###e+00").ToString + mlsTempStr
            mlsSumStr = mlsSumStr + Format(TotalMediChronic(m, 12), "0.0###e+00").ToString + mlsTempStr
            mlsSumStr = mlsSumStr + Format(TotalMediChronic(m, 13), "0.0###e+00").ToString + mlsTempStr
            mlsSumStr = mlsSumStr + Format(TotalMediChronic(m, 14), "0.0###e+00").ToString + mlsTempStr
            mlsSumStr = mlsSumStr + Format(TotalMediChronic(m, 15), "0.0###e+00").ToString + mlsTempStr
            mlsSumStr = mlsSumStr + Format(TotalMediChronic(m, 16), "0.0###e+00").ToString + mlsTempStr
            mlsSumStr = mlsSumStr + Format(TotalMediChronic(m, 17), "0.0###e+00").ToString + mlsTempStr
            mlsSumStr = mlsSumStr + Format(TotalMediChronic(m, 18), "0.0###e+00").ToString + mlsTempStr
            mlsSumStr = mlsSumStr + Format(TotalMediChronic(m, 19), "0.0###e+00").ToString + mlsTempStr

            'find the maxHQ for each receptor and each pollutant
            maxRisk = TotalMediChronic(m, 6)
            ' Starting from CV, each later column replaces maxRisk only when it is strictly
            ' larger. Because each column is already summed over pollutants, MAXHI is the largest
            ' summed endpoint. For example, pollutant A with CV 0.4 and pollutant B with CV 0.5
            ' and RESP 0.6 give CV 0.9, RESP 0.6 and a MAXHI of 0.9.
            If maxRisk < TotalMediChronic(m, 7) Then maxRisk = TotalMediChronic(m, 7)
            If maxRisk < TotalMediChronic(m, 8) Then maxRisk = TotalMediChronic(m, 8)
            If maxRisk < TotalMediChronic(m, 9) Then maxRisk = TotalMediChronic(m, 9)
            If maxRisk < TotalMediChronic(m, 10) Then maxRisk = TotalMediChronic(m, 10)
            If maxRisk < TotalMediChronic(m, 11) Then maxRisk = TotalMediChronic(m, 11)
            If maxRisk < TotalMediChronic(m, 12) Then maxRisk = TotalMediChronic(m, 12)
            If maxRisk < TotalMediChronic(m, 13) Then maxRisk = TotalMediChronic(m, 13)
            If maxRisk < TotalMediChronic(m, 14) Then maxRisk = TotalMediChronic(m, 14)
            If maxRisk < TotalMediChronic(m, 15) Then maxRisk = TotalMediChronic(m, 15)
            If maxRisk < TotalMediChronic(m, 16) Then maxRisk = TotalMediChronic(m, 16)
            If maxRisk < TotalMediChronic(m, 17) Then maxRisk = TotalMediChronic(m, 17)
            If maxRisk < TotalMediChronic(m, 18) Then maxRisk = TotalMediChronic(m, 18)
            If maxRisk < TotalMediChronic(m, 19) Then maxRisk = TotalMediChronic(m, 19)

            ' MAXHI is the last field and has no trailing comma, matching the header's final
            ' column.
            mlsSumStr = mlsSumStr + Format(maxRisk, "0.0###e+00").ToString

            ' RecInd is compared with m + 1 because rows are zero-based and receptor numbers are
            ' one-based. The by-source row is the summary row prefixed by SrcName and a comma,
            ' matching the SRC column of its header.
            If RecInd = -1 Then
                swCSV2.WriteLine(mlsSumStr)
                If SrcName <> "All" Then swBySrc.WriteLine(SrcName & mlsTempStr & mlsSumStr)
            ElseIf RecInd = m + 1 Then
                swCSV2.WriteLine(mlsSumStr)
                If SrcName <> "All" Then swBySrc.WriteLine(SrcName & mlsTempStr & mlsSumStr)
            End If

        Next

        swCSV2.Close()
        swBySrc.Close()
        sboutlog.AppendLine("Chronic risk breakdown by pollutant and receptor saved to: " & OutputPath & "\" & Title & "NCChronicRisk.csv")
        sboutlog.AppendLine("Chronic risk total by receptor saved to: " & OutputPath & "\" & Title & "NCChronicRiskSumByRec.csv")

        If SrcName <> "All" Then sboutlog.AppendLine("Chronic risk total by receptor and source saved to: " & OutputPath & "\" & Title & "NCChronicRiskSumByRecBySrc.csv")
        ' For SrcName All, the by-source file opened above is removed. This happens whatever
        ' TAppend was, so rows appended to it by earlier runs are removed as well.
        If SrcName = "All" Then
            IO.File.Delete(OutputPath & "\" & Title & "NCChronicRiskSumByRecBySrc.csv")
        End If

    End Sub
End Module
