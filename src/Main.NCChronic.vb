Imports System.IO
Imports Microsoft.VisualBasic.FileIO

Partial Module Main

    ''' <summary>
    ''' For every record in GLCList, this builds per-organ totals from inhalation and every enabled
    ''' pathway and writes one CSV line. It reads module-level settings, flags and rectArrayPol, and
    ''' sets IntakePercentile as a side effect. In the Derived method it ranks the pathways and
    ''' repeats the calculation with the two largest contributors raised to "HighEnd".
    ''' </summary>
    Public Sub NCChronicCalculateRisk()

        'Non Cancer Chronic Risk

        'Declare local variables
        Dim i As Integer = 0
        ' The same Delimiter splits the input records and joins the output fields.
        Dim Line, Heading As String
        Dim Delimiter As String
        ' The column-name line written before the loop types its commas as literal text instead of
        ' using Delimiter. Changing this value alone would split GLCList records and join the data
        ' fields with the new character while the column-name line kept commas, so the heading and
        ' the data lines would no longer agree.
        Delimiter = ","
        ' StreamWriter given only a path creates the file or overwrites an existing one, so an
        ' earlier report with the same OutputPath and Title is replaced. Title is joined directly
        ' to NCChronicRisk.csv with no separator.
        Dim FileOutNCChronic As New StreamWriter(OutputPath & "\" & Title & "NCChronicRisk.csv")

        ' These pathway doses live for the whole method, not per record. A pathway whose flag
        ' stays off is never assigned and writes 0, while an enabled pathway overwrites its values
        ' in every record.
        Dim InhMeanDose As Double
        ' Each ...MeanDose or ...DoseMean variable holds the MMChronicDose field of one pathway
        ' result. These values are summed into TotalDose for the mother's milk call and, in the
        ' Derived method, ranked in sort2. None of them is written to the output file.
        Dim SoilMeanDose As Double
        Dim DermalMeanDose As Double
        Dim BeefDoseMean As Double
        Dim CropDoseMean As Double
        Dim DairyDoseMean As Double
        Dim EggDoseMean As Double
        Dim ChickenDoseMean As Double
        Dim PigDoseMean As Double
        Dim WaterMeanDose As Double
        Dim FishMeanDose As Double
        ' Each ...HEDose or ...DoseHE variable holds the ChronicDose field of one pathway result.
        ' These values are divided by SAFactor into the organ totals, written to the dose columns
        ' and, in the Derived method, ranked in sort to choose the drivers.
        Dim SoilHEDose As Double
        Dim DermalHEDose As Double
        ' MMilkHEDose is the only mother's milk variable, with no mean counterpart, because
        ' MMotherChronicCalc is assigned directly as one number. In a Derived record it can be
        ' assigned three times: the first estimate, the estimate after the mean-dose ranking and
        ' the final estimate. Only the last of these reaches MMILK_DOSE.
        Dim MMilkHEDose As Double
        Dim BeefDoseHE As Double
        Dim CropDoseHE As Double
        Dim DairyDoseHE As Double
        Dim EggDoseHE As Double
        Dim ChickenDoseHE As Double
        Dim PigDoseHE As Double
        Dim WaterHEDose As Double
        Dim FishHEDose As Double

        ' Declared once for the method. Both lists are replaced, and the four names cleared, at
        ' the start of each Derived record.
        Dim sort As SortedList
        ' sort2 ranks the mean doses that feed mother's milk, while sort ranks the high-end doses
        ' that name the drivers. Both are created only inside a Derived record, so outside that
        ' method neither is built or read.
        Dim sort2 As SortedList
        ' t1 and t2 receive the names of the largest and second-largest entries in sort. They
        ' become SecondDriver and ThirdDriver, and they decide which DIntake entries are raised to
        ' "HighEnd".
        Dim t1 As String = ""
        Dim t2 As String = ""
        ' s1 and s2 do the same for sort2: they decide which MMIntake entries are raised to
        ' "HighEnd". They are never written to the output.
        Dim s1 As String = ""
        Dim s2 As String = ""
        ' n is shared by both rankings. It first counts sort2 when the mean-dose ranking runs, and
        ' it is then overwritten with the count of sort before t1 and t2 are read.
        Dim n As Integer

        ' The first line starts with "*" and carries the run information; the second line holds
        ' the column names.
        Heading = "*HARP - HRACalc v" & version & " " & currdate & " - Chronic Risk -" & FileInputName
        ' Both heading lines are written before GLCList is opened, so an empty GLCList still
        ' leaves a file holding just these two lines.
        FileOutNCChronic.WriteLine(Heading)
        ' 40 column names. The data line built for each record must follow this order exactly.
        Heading = "INDEX,GRP1,GRP2,POLID,POLABBREV,CONC,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL,DETAILS,INH_CONC,SOIL_DOSE,DERMAL_DOSE,MMILK_DOSE,WATER_DOSE,FISH_DOSE,CROP_DOSE,BEEF_DOSE,DAIRY_DOSE,PIG_DOSE,CHICKEN_DOSE,EGG_DOSE,1ST_DRIVER,2ND_DRIVER,3RD_DRIVER,PASTURE_CONC,FISH_CONC,WATER_CONC"
        ' The names break down as six fields copied from the input record, SCENARIO, fourteen
        ' organ totals, DETAILS, INH_CONC, eleven dose columns, three driver columns and three
        ' concentrations. DETAILS always receives a literal "*", and INH_CONC receives AirConc.
        FileOutNCChronic.WriteLine(Heading)

        ' GLCList is read as comma-separated records; TextFieldParser skips blank lines and strips
        ' enclosing quotes. Through i, record k (counting from 0) is paired with row k + 2 of
        ' rectArrayPol, so the two sources must list pollutants in the same order. A record with
        ' fewer than 10 fields throws IndexOutOfRangeException when field 9 is read.
        Using parser As New TextFieldParser(GLCList)
            ' Delimiters takes effect only because TextFieldType is Delimited. A FixedWidth parser
            ' would ignore it and would need FieldWidths instead.
            parser.TextFieldType = FieldType.Delimited
            parser.Delimiters = New String() {Delimiter}
            ' Every record the parser returns is processed, including a first line of column names
            ' if GLCList has one. That line would be paired with row 2 of rectArrayPol and would
            ' push every later record onto the next row. Val would also turn its text fields into
            ' 0.
            While parser.EndOfData = False

                'Reset Line
                Line = ""

                ' Each ReadFields call replaces GLCArray. Fields 0 to 5 go to the output, and
                ' fields 5, 7, 8 and 9 feed the concentrations; field 6 is not read in this
                ' method.
                Dim GLCArray() As String
                ' ReadFields returns the next non-blank record and throws MalformedLineException
                ' on a line it cannot parse. The output line then starts with fields 0 to 5. Field
                ' 4 is wrapped in double quotes so a comma inside it stays in one field, and field
                ' 5 goes through Val, so non-numeric text is written as 0.
                GLCArray = parser.ReadFields()

                'Create basic information about GLC
                Line = GLCArray(0).ToString & Delimiter & GLCArray(1).ToString & Delimiter & GLCArray(2).ToString &
                       Delimiter & GLCArray(3).ToString & Delimiter &
                       Chr(34) & GLCArray(4).ToString & Chr(34) & Delimiter & Val(GLCArray(5)).ToString & Delimiter

                ' These locals are declared inside the loop and keep their values across
                ' iterations. Each is assigned before it is read within a record, so no value
                ' passes from one record to the next.
                Dim TotalDose As Double
                ' Both arms of the Derived test further down assign SecondDriver and ThirdDriver,
                ' so they always hold this record's values when the output line is built.
                Dim SecondDriver, ThirdDriver As String
                ' DIntake is filled only in the Derived branch, where every entry is set to "Mean"
                ' or "HighEnd" before any call reads it. Values kept from an earlier record are
                ' therefore never used.
                Dim DIntake As DIntakeP
                ' MMIntake is likewise set in full by one of the two arms inside the Derived
                ' branch before any recomputation reads it.
                Dim MMIntake As MDIntakeP
                ' The two flag structures decide which organs a route reaches. The Inh structure
                ' governs the air quotient, and the Derm structure governs every other pathway,
                ' mother's milk included. The CriEffect structure holds the totals from all routes
                ' together.
                Dim TotalDoseToHIHE_Pathway_NCC_Inh As TOHQinh
                Dim TotalDoseToHIHE_Pathway_NCC_Derm As TOHQoral
                Dim TotalDoseToHIHE_CriEffect_NCC_Inh As TOHIs
                ' AirConc feeds inhalation, soil, dermal, the four crop parts, pig, chicken and
                ' egg. PastureConc, FishConc and WaterConc each feed a narrower set of calls,
                ' listed where they are computed.
                Dim AirConc, PastureConc, FishConc, WaterConc As Double
                ' Narrowing to Single keeps about seven significant digits of the cell value. The
                ' divisions below widen it back to Double, because AirConc and every dose are
                ' Double.
                Dim ChronicREL As Single
                Dim SAFactor As Single
                ' NCCScenario joins its parts with no separator. With CalcMethod "Derived", for
                ' example, the text begins "NonCancerChronicDerived" and continues directly with
                ' ScenarioInfo and ScenarioUD.
                Dim NCCScenario As String

                'Concentrations for conditional analysis
                AirConc = Val(GLCArray(5)) * Val(rectArrayPol(i + 2, 77))
                ' All four concentrations use the same multiplier from column 77; input fields 5,
                ' 7, 8 and 9 hold the base values. Example: field 5 of 0.4 and column 77 of 2.5
                ' give 1.0. Val reads only the leading number of its text and returns 0 when there
                ' is none. A blank or non-numeric cell therefore gives 0 instead of an error.
                PastureConc = Val(GLCArray(7)) * Val(rectArrayPol(i + 2, 77))
                ' PastureConc, computed just above, reaches only the beef and dairy calls and the
                ' PASTURE_CONC column. FishConc reaches only the fish call and the FISH_CONC
                ' column.
                FishConc = Val(GLCArray(8)) * Val(rectArrayPol(i + 2, 77))
                ' WaterConc is the base for the water pathway. It is also passed after the pasture
                ' or air concentration to beef, dairy, pig, chicken and egg, and it is written as
                ' WATER_CONC.
                WaterConc = Val(GLCArray(9)) * Val(rectArrayPol(i + 2, 77))

                'Conditional to set default intake values based on input file.
                If CalcMethod = "HighEnd" Then
                    ' IntakePercentile is shared state outside this method. "Derived" starts from
                    ' "HighEnd", like the "HighEnd" method. A CalcMethod matching none of the
                    ' three names leaves whatever value IntakePercentile already had.
                    IntakePercentile = "HighEnd"
                ElseIf CalcMethod = "Mean" Then
                    ' With "Mean", both percentile arguments of every pathway call are "Mean", and
                    ' this single round of calls is the one whose results are written.
                    IntakePercentile = "Mean"
                ElseIf CalcMethod = "Derived" Then
                    ' In the Derived method this first round therefore computes every pathway at
                    ' "HighEnd". Those high-end doses are what the driver ranking later compares.
                    IntakePercentile = "HighEnd"
                End If

                ' In VB, a structure declared with Dim inside a loop keeps its field values from
                ' the previous iteration. Every flag is therefore cleared here, before columns 23
                ' to 50 set only the true ones.
                TotalDoseToHIHE_Pathway_NCC_Inh.CV = False
                TotalDoseToHIHE_Pathway_NCC_Inh.CNS = False
                TotalDoseToHIHE_Pathway_NCC_Inh.IMMUN = False
                TotalDoseToHIHE_Pathway_NCC_Inh.KIDNEY = False
                TotalDoseToHIHE_Pathway_NCC_Inh.GILV = False
                TotalDoseToHIHE_Pathway_NCC_Inh.REPRODEVEL = False
                TotalDoseToHIHE_Pathway_NCC_Inh.RESP = False
                TotalDoseToHIHE_Pathway_NCC_Inh.SKIN = False
                TotalDoseToHIHE_Pathway_NCC_Inh.EYE = False
                TotalDoseToHIHE_Pathway_NCC_Inh.BONETEETH = False
                TotalDoseToHIHE_Pathway_NCC_Inh.ENDO = False
                TotalDoseToHIHE_Pathway_NCC_Inh.BLOOD = False
                TotalDoseToHIHE_Pathway_NCC_Inh.ODOR = False
                TotalDoseToHIHE_Pathway_NCC_Inh.GENERAL = False
                ' The Derm set is cleared for the same fourteen organs as the Inh set. A flag left
                ' out of this reset would keep a true value from an earlier record and keep adding
                ' pathway doses to an organ this pollutant does not flag.
                TotalDoseToHIHE_Pathway_NCC_Derm.CV = False
                TotalDoseToHIHE_Pathway_NCC_Derm.CNS = False
                TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = False
                TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = False
                TotalDoseToHIHE_Pathway_NCC_Derm.GILV = False
                TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = False
                TotalDoseToHIHE_Pathway_NCC_Derm.RESP = False
                TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = False
                TotalDoseToHIHE_Pathway_NCC_Derm.EYE = False
                TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = False
                TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = False
                TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = False
                TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = False
                TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = False

                ' Each cell goes through VB's implicit Boolean conversion: nonzero numbers are
                ' true and zero is false. Columns 23 to 36 set the inhalation organ flags, in the
                ' same organ order as the output columns.
                If rectArrayPol(i + 2, 23) Then
                    TotalDoseToHIHE_Pathway_NCC_Inh.CV = True
                End If
                If rectArrayPol(i + 2, 24) Then
                    TotalDoseToHIHE_Pathway_NCC_Inh.CNS = True
                End If
                If rectArrayPol(i + 2, 25) Then
                    TotalDoseToHIHE_Pathway_NCC_Inh.IMMUN = True
                End If
                If rectArrayPol(i + 2, 26) Then
                    TotalDoseToHIHE_Pathway_NCC_Inh.KIDNEY = True
                End If
                If rectArrayPol(i + 2, 27) Then
                    TotalDoseToHIHE_Pathway_NCC_Inh.GILV = True
                End If
                If rectArrayPol(i + 2, 28) Then
                    TotalDoseToHIHE_Pathway_NCC_Inh.REPRODEVEL = True
                End If
                If rectArrayPol(i + 2, 29) Then
                    TotalDoseToHIHE_Pathway_NCC_Inh.RESP = True
                End If
                If rectArrayPol(i + 2, 30) Then
                    TotalDoseToHIHE_Pathway_NCC_Inh.SKIN = True
                End If
                If rectArrayPol(i + 2, 31) Then
                    TotalDoseToHIHE_Pathway_NCC_Inh.EYE = True
                End If
                If rectArrayPol(i + 2, 32) Then
                    TotalDoseToHIHE_Pathway_NCC_Inh.BONETEETH = True
                End If
                If rectArrayPol(i + 2, 33) Then
                    TotalDoseToHIHE_Pathway_NCC_Inh.ENDO = True
                End If
                If rectArrayPol(i + 2, 34) Then
                    TotalDoseToHIHE_Pathway_NCC_Inh.BLOOD = True
                End If
                If rectArrayPol(i + 2, 35) Then
                    TotalDoseToHIHE_Pathway_NCC_Inh.ODOR = True
                End If
                If rectArrayPol(i + 2, 36) Then
                    TotalDoseToHIHE_Pathway_NCC_Inh.GENERAL = True
                End If

                ' Columns 37 to 50 repeat the same 14 organs, offset by 14 from the inhalation
                ' columns (CV is 23 and 37, GENERAL is 36 and 50). These flags decide which organs
                ' receive every non-inhalation pathway, mother's milk included.
                If rectArrayPol(i + 2, 37) Then
                    ' An organ flagged here but not in columns 23 to 36 gets no inhalation term.
                    ' Its total is only the sum of the other pathways' quotients.
                    TotalDoseToHIHE_Pathway_NCC_Derm.CV = True
                End If
                If rectArrayPol(i + 2, 38) Then
                    TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True
                End If
                If rectArrayPol(i + 2, 39) Then
                    TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True
                End If
                If rectArrayPol(i + 2, 40) Then
                    TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True
                End If
                If rectArrayPol(i + 2, 41) Then
                    TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True
                End If
                If rectArrayPol(i + 2, 42) Then
                    TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True
                End If
                If rectArrayPol(i + 2, 43) Then
                    TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True
                End If
                If rectArrayPol(i + 2, 44) Then
                    TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True
                End If
                If rectArrayPol(i + 2, 45) Then
                    TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True
                End If
                If rectArrayPol(i + 2, 46) Then
                    TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True
                End If
                If rectArrayPol(i + 2, 47) Then
                    TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True
                End If
                If rectArrayPol(i + 2, 48) Then
                    TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True
                End If
                If rectArrayPol(i + 2, 49) Then
                    TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True
                End If
                If rectArrayPol(i + 2, 50) Then
                    TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True
                End If

                ' Cleared for the same reason as the flags. Every pathway below adds into these
                ' totals, and inhalation assigns only the organs it flags, so an organ flagged for
                ' neither route ends at 0.
                TotalDoseToHIHE_CriEffect_NCC_Inh.CV = 0
                ' In the Derived method the organ totals are zeroed again before the final
                ' recomputation. These zeros therefore matter there only for the first round,
                ' whose totals are then discarded.
                TotalDoseToHIHE_CriEffect_NCC_Inh.CNS = 0
                TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN = 0
                TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY = 0
                TotalDoseToHIHE_CriEffect_NCC_Inh.GILV = 0
                TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL = 0
                TotalDoseToHIHE_CriEffect_NCC_Inh.RESP = 0
                TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN = 0
                TotalDoseToHIHE_CriEffect_NCC_Inh.EYE = 0
                TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH = 0
                TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO = 0
                TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD = 0
                TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR = 0
                TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL = 0

                ' Val returns a Double that is narrowed to Single here. Both values are used only
                ' as divisors: ChronicREL divides the air concentration, and SAFactor divides
                ' every other pathway dose.
                ChronicREL = Val(rectArrayPol(i + 2, 6))
                ' Both values are read once per record and reused unchanged by the Derived
                ' recomputation. The inhalation quotient written there is therefore the same
                ' number as in the first round.
                SAFactor = Val(rectArrayPol(i + 2, 7))

                '********************************************************************************************************
                'Inhalation and deposition for conditional analysis
                FlagInh = True

                ' FlagInh is forced to True just above, so this branch always runs and InhMeanDose
                ' is always set before any milk calculation reads it.
                If FlagInh = True Then

                    'Get dose from the last pathway to be used by MMother module to add doses
                    InhMeanDose = Inhalation.InhalationCalc(FlagTier2, AirConc, GLCAdjFactor, Val(rectArrayPol(i + 2, 3)), RecType,
                                                            CalcMethod, WorkerEF, DBRType1, IntakePercentile, IntakePercentile, FlagFAH3rdTrito16, FlagFAH16to70).MMChronicDose

                    'Get dose from the last pathway to compare to Screening Levels for all percentiles
                    If TotalDoseToHIHE_Pathway_NCC_Inh.CV = True Then
                        ' This is an assignment, not an addition. The inhalation block must
                        ' therefore run before any other pathway adds into the organ totals;
                        ' placed later, it would overwrite their contributions. The value is the
                        ' air concentration divided by column 6 and does not depend on any intake
                        ' percentile. Example: AirConc 2.0 and ChronicREL 4.0 put 0.5
                        ' into each organ flagged in columns 23 to 36. A ChronicREL of 0, which
                        ' Val returns for a blank or non-numeric cell, gives positive infinity, or
                        ' NaN when the concentration is also 0, not an exception.
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CV = AirConc / ChronicREL
                    End If
                    ' Only AirConc and ChronicREL enter this quotient. InhMeanDose from the call
                    ' above is kept for the milk calculation and is never added to an organ total.
                    If TotalDoseToHIHE_Pathway_NCC_Inh.CNS = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CNS = AirConc / ChronicREL
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Inh.IMMUN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN = AirConc / ChronicREL
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Inh.KIDNEY = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY = AirConc / ChronicREL
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Inh.GILV = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GILV = AirConc / ChronicREL
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Inh.REPRODEVEL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL = AirConc / ChronicREL
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Inh.RESP = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.RESP = AirConc / ChronicREL
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Inh.SKIN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN = AirConc / ChronicREL
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Inh.EYE = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.EYE = AirConc / ChronicREL
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Inh.BONETEETH = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH = AirConc / ChronicREL
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Inh.ENDO = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO = AirConc / ChronicREL
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Inh.BLOOD = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD = AirConc / ChronicREL
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Inh.ODOR = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR = AirConc / ChronicREL
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Inh.GENERAL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL = AirConc / ChronicREL
                    End If

                End If

                '********************************************************************************************************
                'Soil and deposition for conditional analysis
                If FlagSoil = True Then

                    ' Soil starts from the air concentration with column 4 and columns 74 and 75.
                    ' Column 4 recurs in every non-inhalation call, while inhalation reads column
                    ' 3.
                    With Soil.SoilCalc(FlagTier2, AirConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF,
                                       SoilMixingRate, Deposition, IntakePercentile, IntakePercentile,
                                       Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)))
                        ' In this first round both percentile arguments are IntakePercentile.
                        ' ChronicDose feeds the organ totals and the output; MMChronicDose feeds
                        ' TotalDose for mother's milk and the mean-dose ranking.
                        SoilHEDose = .ChronicDose
                        ' Both fields come from the one SoilCalc call that the With block
                        ' evaluates, so the high-end and mean soil doses always share the same
                        ' inputs.
                        SoilMeanDose = .MMChronicDose
                    End With

                    'Get dose from the last pathway
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                        ' Every non-inhalation pathway adds its high-end dose divided by column 7.
                        ' It adds only into organs flagged in columns 37 to 50; the inhalation
                        ' flags play no part. Example: SoilHEDose 3.0e-4 and SAFactor 2.0e-2 add
                        ' 1.5e-2 to each flagged organ. A zero SAFactor turns each flagged total
                        ' into infinity, or NaN when the dose is also 0, and that value is written
                        ' out as is.
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CV += SoilHEDose / SAFactor
                    End If
                    ' Soil's quotient is added on top of whatever the inhalation block assigned to
                    ' the same organ, so an organ flagged in both column groups carries both
                    ' terms.
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += SoilHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += SoilHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += SoilHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += SoilHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += SoilHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += SoilHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += SoilHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += SoilHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += SoilHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += SoilHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += SoilHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += SoilHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += SoilHEDose / SAFactor
                    End If

                End If

                '************************************************************************************************************
                'Dermal and deposition for conditional analysis
                If FlagDermal = True Then
                    ' Dermal reads column 78 where soil reads 75, takes DermalClimate and receives
                    ' no WorkerEF argument. It still adds into the organs flagged in columns 37 to
                    ' 50, like every other non-inhalation pathway.
                    With Dermal.DermalCalc(FlagTier2, AirConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod,
                                           SoilMixingRate, Deposition, IntakePercentile, IntakePercentile,
                                           Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 78)), DermalClimate)
                        ' DermalHEDose fills DERMAL_DOSE and is ranked as DERMAL. DermalMeanDose
                        ' is one of the ten terms of TotalDose.
                        DermalHEDose = .ChronicDose
                        DermalMeanDose = .MMChronicDose
                    End With

                    'Get dose from the last pathway
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                        ' Dermal shares the SAFactor divisor with the other non-inhalation
                        ' pathways. This method has no separate divisor for it.
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CV += DermalHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += DermalHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += DermalHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += DermalHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += DermalHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += DermalHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += DermalHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += DermalHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += DermalHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += DermalHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += DermalHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += DermalHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += DermalHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += DermalHEDose / SAFactor
                    End If

                End If

                '********************************************************************************************************
                'Water and deposition for conditional analysis
                If FlagWater = True Then
                    ' Water starts from WaterConc (input field 9 times column 77) and uses the
                    ' HWater parameters. It reads no soil columns.
                    With Water.WaterCalc(FlagTier2, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF,
                                         Deposition, IntakePercentile, IntakePercentile,
                                         HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction)
                        ' WaterHEDose fills WATER_DOSE and is ranked as WATER. WaterMeanDose is
                        ' one of the ten terms of TotalDose.
                        WaterHEDose = .ChronicDose
                        WaterMeanDose = .MMChronicDose
                    End With

                    'Get dose from the last pathway
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                        ' Water adds to the same organ totals as soil and dermal. The order of
                        ' these additions changes only floating-point rounding, not which organs
                        ' receive a term.
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CV += WaterHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += WaterHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += WaterHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += WaterHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += WaterHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += WaterHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += WaterHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += WaterHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += WaterHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += WaterHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += WaterHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += WaterHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += WaterHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += WaterHEDose / SAFactor
                    End If

                End If

                '********************************************************************************************************
                'Fish and deposition for conditional analysis
                If FlagFish = True Then
                    ' Fish starts from FishConc (input field 8 times column 77) and uses the
                    ' FWater parameters and column 76.
                    With Fish.FishCalc(FlagTier2, FishConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF,
                                       Deposition, IntakePercentile, IntakePercentile,
                                       FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(i + 2, 76)))
                        ' FishHEDose fills FISH_DOSE and is ranked as FISH. FishMeanDose enters
                        ' TotalDose and the mean-dose ranking.
                        FishHEDose = .ChronicDose
                        FishMeanDose = .MMChronicDose
                    End With

                    'Get dose from the last pathway
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CV += FishHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += FishHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += FishHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += FishHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += FishHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += FishHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += FishHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += FishHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += FishHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += FishHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += FishHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += FishHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += FishHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += FishHEDose / SAFactor
                    End If

                End If

                '************************************************************************************************************
                'Crop and deposition for conditional analysis
                If FlagCrop = True Then

                    ' The crop dose is the sum of four calls, each with its own column and H
                    ' value: 66 for ExposedCalc, 65 for LeafyCalc, 68 for RootCalc and 67 for
                    ' ProtectedCalc. The literal 0.15 is passed unchanged to every crop and animal
                    ' call in this method.
                    Dim ExposedDose As ExposedRisk = Crops.ExposedCalc(FlagTier2, AirConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile,
                                       Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), Val(rectArrayPol(i + 2, 66)), HExposed)
                    ' Apart from column 65, HLeafy and its result type, LeafyCalc receives exactly
                    ' the arguments ExposedCalc does. The four crop parts therefore differ only in
                    ' their column and H value.
                    Dim LeafyDose As LeafyRisk = Crops.LeafyCalc(FlagTier2, AirConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile,
                                       Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), Val(rectArrayPol(i + 2, 65)), HLeafy)
                    ' Column 68 with HRoot selects the root part. As with the other three parts,
                    ' only the ChronicDose and MMChronicDose fields of the result are read.
                    Dim RootDose As RootRisk = Crops.RootCalc(FlagTier2, AirConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile,
                                       Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), Val(rectArrayPol(i + 2, 68)), HRoot)
                    ' ProtectedCalc reads column 67 with HProtected. The four part results are
                    ' local to this If block, and only the two sums below outlive it.
                    Dim ProtectedDose As ProtectedRisk = Crops.ProtectedCalc(FlagTier2, AirConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile,
                                       Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)), Val(rectArrayPol(i + 2, 67)), HProtected)

                    ' Both sums take the same four results. A fifth crop call would have to be
                    ' added to both lines, and also to the two recomputations further down, to
                    ' keep the high-end and mean crop doses built from the same parts.
                    CropDoseHE = ExposedDose.ChronicDose + LeafyDose.ChronicDose + RootDose.ChronicDose + ProtectedDose.ChronicDose

                    ' Both crop sums enter the rankings as a single CROP entry, so no crop part is
                    ' ever named a driver on its own.
                    CropDoseMean = ExposedDose.MMChronicDose + LeafyDose.MMChronicDose + RootDose.MMChronicDose +
                                   ProtectedDose.MMChronicDose

                    'Get dose from the last pathway
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                        ' The whole crop sum is divided once. Because all four parts share one
                        ' SAFactor, this equals adding the four parts' quotients, up to rounding.
                        ' Example: parts of 1.0e-4, 2.0e-4, 3.0e-4 and 4.0e-4 sum to 1.0e-3, and
                        ' with SAFactor 5.0e-2 they add 2.0e-2 to each flagged organ.
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CV += CropDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += CropDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += CropDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += CropDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += CropDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += CropDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += CropDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += CropDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += CropDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += CropDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += CropDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += CropDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += CropDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += CropDoseHE / SAFactor
                    End If

                End If

                '************************************************************************************************************
                'Beef and deposition for conditional analysis
                If FlagBeef = True Then
                    ' Beef and dairy take PastureConc with WaterConc, while pig, chicken and egg
                    ' take the air concentration with WaterConc. Beef reads column 72 and dairy
                    ' column 69 as their last column. Both share the BDWater parameters and
                    ' BWaterFraction, each with its own grazing fraction. The literal 0 before the
                    ' grazing fraction is passed the same way in every beef and dairy call.
                    With Beef.BeefCalc(FlagTier2, PastureConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF,
                                       0.15, Deposition, IntakePercentile, IntakePercentile,
                                       Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                       BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, BGrazingFraction,
                                       HBeef, Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 72)))
                        ' BeefDoseHE fills BEEF_DOSE and is ranked as BEEF. BeefDoseMean enters
                        ' TotalDose and the mean-dose ranking.
                        BeefDoseHE = .ChronicDose
                        BeefDoseMean = .MMChronicDose
                    End With

                    'Get dose from the last pathway
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CV += BeefDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += BeefDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += BeefDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += BeefDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += BeefDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += BeefDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += BeefDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += BeefDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += BeefDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += BeefDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += BeefDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += BeefDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += BeefDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += BeefDoseHE / SAFactor
                    End If

                End If

                '*************************************************************************************************************
                'Dairy and deposition for conditional analysis
                If FlagDairy = True Then
                    ' Besides its grazing fraction and last column, dairy differs from beef only
                    ' in its H value, HDairy. Column 65, passed just before the last column, is
                    ' the same one beef passes.
                    With Dairy.DairyCalc(FlagTier2, PastureConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType,
                                         CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile,
                                         IntakePercentile, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                         BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, DGrazingFraction,
                                         HDairy, Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 69)))
                        ' DairyDoseHE fills DAIRY_DOSE and is ranked as DAIRY. DairyDoseMean
                        ' enters TotalDose.
                        DairyDoseHE = .ChronicDose
                        DairyDoseMean = .MMChronicDose
                    End With

                    'Get dose from the last pathway
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CV += DairyDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += DairyDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += DairyDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += DairyDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += DairyDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += DairyDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += DairyDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += DairyDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += DairyDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += DairyDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += DairyDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += DairyDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += DairyDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += DairyDoseHE / SAFactor
                    End If

                End If

                '***********************************************************************************************************
                'Pig and deposition for conditional analysis
                If FlagPig = True Then
                    ' Pig, chicken and egg share the PCWater parameters and the PF crop fractions,
                    ' each with its own water fraction, feed fractions and H value. Pig reads
                    ' column 73, chicken 71 and egg 70, plus crop columns 65 to 68.
                    With Pork.PorkCalc(FlagTier2, AirConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF,
                                       0.15, Deposition, IntakePercentile, IntakePercentile,
                                       Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                       PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction,
                                       PFOnsiteFeed, PFGround, HPork, Val(rectArrayPol(i + 2, 73)),
                                       Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 66)),
                                       Val(rectArrayPol(i + 2, 67)), Val(rectArrayPol(i + 2, 68)),
                                       PFLeafy, PFExposed, PFProtected, PFRoot)
                        ' The crop columns 65, 66, 67 and 68 in the call above line up with
                        ' PFLeafy, PFExposed, PFProtected and PFRoot in that order. This is the
                        ' same column-to-part pairing the crop calls use: 65 leafy, 66 exposed, 67
                        ' protected and 68 root. Chicken and egg pass them identically.
                        PigDoseHE = .ChronicDose
                        ' PigDoseMean enters TotalDose and is ranked as PIG in the mean-dose list.
                        ' PigDoseHE fills PIG_DOSE.
                        PigDoseMean = .MMChronicDose
                    End With

                    'Get dose from the last pathway
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CV += PigDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += PigDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += PigDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += PigDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += PigDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += PigDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += PigDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += PigDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += PigDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += PigDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += PigDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += PigDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += PigDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += PigDoseHE / SAFactor
                    End If

                End If

                '*****************************************************************************************************
                'Chicken and deposition for conditional analysis
                If FlagChicken = True Then
                    ' The poultry result is ranked under the name CHICKEN, while the matching
                    ' MMIntake and DIntake entries are named Chick. A name change on one side must
                    ' be made on both.
                    With Poultry.PoultryCalc(FlagTier2, AirConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType,
                                             CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile,
                                             Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                             PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction,
                                             CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(i + 2, 71)),
                                             Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 66)),
                                             Val(rectArrayPol(i + 2, 67)), Val(rectArrayPol(i + 2, 68)),
                                             PFLeafy, PFExposed, PFProtected, PFRoot)
                        ' ChickenDoseHE fills CHICKEN_DOSE, and ChickenDoseMean enters TotalDose.
                        ChickenDoseHE = .ChronicDose
                        ChickenDoseMean = .MMChronicDose
                    End With

                    'Get dose from the last pathway
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CV += ChickenDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += ChickenDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += ChickenDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += ChickenDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += ChickenDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += ChickenDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += ChickenDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += ChickenDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += ChickenDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += ChickenDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += ChickenDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += ChickenDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += ChickenDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += ChickenDoseHE / SAFactor
                    End If

                End If

                '*********************************************************************************************************
                'Egg and deposition for conditional analysis
                If FlagEgg = True Then
                    ' Egg is the last pathway of the round before mother's milk. Its results rank
                    ' as EGG, and the matching MMIntake and DIntake entries are named Egg.
                    With Eggs.EggsCalc(FlagTier2, AirConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType,
                                       CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile,
                                       Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                       PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction,
                                       EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(i + 2, 70)),
                                       Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 66)),
                                       Val(rectArrayPol(i + 2, 67)), Val(rectArrayPol(i + 2, 68)),
                                       PFLeafy, PFExposed, PFProtected, PFRoot)
                        ' EggDoseHE fills EGG_DOSE, the last dose column before the driver names.
                        EggDoseHE = .ChronicDose
                        EggDoseMean = .MMChronicDose
                    End With

                    'Get dose from the last pathway
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CV += EggDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += EggDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += EggDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += EggDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += EggDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += EggDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += EggDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += EggDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += EggDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += EggDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += EggDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += EggDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += EggDoseHE / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += EggDoseHE / SAFactor
                    End If

                End If

                '************************************************************************************************************
                'Mother's milk and deposition for conditional analysis
                If FlagMMother = True Then

                    ' The milk calculation is fed the mean doses of the ten other pathways, not
                    ' their high-end doses. This block must therefore stay after the egg block;
                    ' moved earlier, it would sum values left over from the previous record. A
                    ' pathway whose flag stays off for the whole run is never assigned and adds 0.
                    ' The inhalation mean dose is passed separately as InhMeanDose.
                    TotalDose = SoilMeanDose +
                                DermalMeanDose +
                                WaterMeanDose +
                                FishMeanDose +
                                CropDoseMean +
                                BeefDoseMean +
                                DairyDoseMean +
                                PigDoseMean +
                                ChickenDoseMean +
                                EggDoseMean

                    ' First milk estimate, made with IntakePercentile and columns 94 and 95. In
                    ' the Derived method its being nonzero decides whether the mean-dose ranking
                    ' runs, and the ranking may replace it.
                    MMilkHEDose = MMother.MMotherChronicCalc(CalcMethod, IntakePercentile, Val(rectArrayPol(i + 2, 94)), Val(rectArrayPol(i + 2, 95)), InhMeanDose, TotalDose)

                    'Mother's Milk Screening level
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                        ' The milk dose is divided by SAFactor and added only to organs flagged in
                        ' columns 37 to 50, like the other non-inhalation pathways, even though
                        ' InhMeanDose is one of its inputs.
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CV += MMilkHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += MMilkHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += MMilkHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += MMilkHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += MMilkHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += MMilkHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += MMilkHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += MMilkHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += MMilkHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += MMilkHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += MMilkHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += MMilkHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += MMilkHEDose / SAFactor
                    End If
                    If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                        TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += MMilkHEDose / SAFactor
                    End If

                End If

                '**************************************************************************************************
                'Provide breakdown for derived contribution by pathways.
                If CalcMethod = "Derived" Then
                    ' New lists for every Derived record. Reusing them would keep earlier records'
                    ' doses as keys, mixing the rankings.
                    sort = New SortedList(RankOrder)
                    sort2 = New SortedList(RankOrder)

                    ' The names are cleared for every Derived record. Otherwise a pathway ranked
                    ' in an earlier record would carry over when this record ranks fewer pathways.
                    t1 = ""
                    t2 = ""
                    s1 = ""
                    s2 = ""

                    ' This ranking runs only in the Derived method, with mother's milk on and a
                    ' nonzero first milk dose. It ranks the ten non-inhalation pathways by their
                    ' mean doses and sets the top two to "HighEnd" in MMIntake. It then recomputes
                    ' every enabled mean dose with those settings and recomputes MMilkHEDose. Only
                    ' the mean doses and MMilkHEDose change in this block. The high-end dose
                    ' variables keep their values from the calls above, and those are the values
                    ' the high-end ranking below uses.
                    If FlagMMother = True And MMilkHEDose <> 0 Then

                        If SoilMeanDose <> 0 Then
                            ' The same SortedList rules as the high-end ranking apply here:
                            ' ascending by dose, zero doses skipped, and two equal nonzero mean
                            ' doses both ranked. Mother's milk and inhalation are not ranked in
                            ' this list.
                            sort2.Add(SoilMeanDose, "SOIL")
                        End If

                        If DermalMeanDose <> 0 Then
                            ' Each pathway enters the mean-dose list under the same name it gets
                            ' in the high-end list. The MMIntake tests below can therefore match
                            ' s1 and s2 against the same set of names that the DIntake tests use.
                            sort2.Add(DermalMeanDose, "DERMAL")
                        End If

                        If WaterMeanDose <> 0 Then
                            sort2.Add(WaterMeanDose, "WATER")
                        End If

                        If FishMeanDose <> 0 Then
                            sort2.Add(FishMeanDose, "FISH")
                        End If

                        If CropDoseMean <> 0 Then
                            sort2.Add(CropDoseMean, "CROP")
                        End If

                        If BeefDoseMean <> 0 Then
                            sort2.Add(BeefDoseMean, "BEEF")
                        End If

                        If DairyDoseMean <> 0 Then
                            sort2.Add(DairyDoseMean, "DAIRY")
                        End If

                        If PigDoseMean <> 0 Then
                            sort2.Add(PigDoseMean, "PIG")
                        End If

                        If ChickenDoseMean <> 0 Then
                            sort2.Add(ChickenDoseMean, "CHICKEN")
                        End If

                        ' Egg is the last name added. The ranking of distinct doses does not
                        ' depend on the order of these Add calls, because the list orders entries
                        ' by key through RankOrder.
                        If EggDoseMean <> 0 Then
                            sort2.Add(EggDoseMean, "EGG")
                        End If

                        ' n counts only the nonzero mean doses, so it is at most 10.
                        n = sort2.Keys.Count

                        If n <> 0 Then
                            ' The last index holds the largest mean dose, so s1 is the largest and
                            ' s2 the second. Example: FISH 4.0e-5, BEEF 9.0e-5 and EGG 1.0e-5 give
                            ' s1 BEEF and s2 FISH.
                            s1 = CStr(sort2.GetByIndex(n - 1))
                        End If

                        ' With exactly one nonzero mean dose, s2 stays empty, and only that one
                        ' pathway besides inhalation is raised in MMIntake. Example: only CROP
                        ' nonzero gives s1 CROP, s2 empty, and MMIntake.Crop "HighEnd".
                        If n > 1 Then
                            s2 = CStr(sort2.GetByIndex(n - 2))
                        End If

                        ' Inhalation never enters sort2, so it is raised here whichever pathways
                        ' rank highest.
                        MMIntake.Inh = "HighEnd"
                        ' Every ranked entry is reset to "Mean" for each record that reaches this
                        ' branch, so no "HighEnd" from an earlier record survives. s1 and s2 alone
                        ' decide which entries are raised.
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

                        ' An empty s1 or s2 matches no pathway name, so with fewer than two
                        ' nonzero mean doses fewer entries are raised.
                        If s1 = "SOIL" Or s2 = "SOIL" Then
                            ' Example: s1 BEEF and s2 FISH leave soil at "Mean" here and raise
                            ' only Beef and Fish in the tests below.
                            MMIntake.Soil = "HighEnd"
                        End If

                        If s1 = "DERMAL" Or s2 = "DERMAL" Then
                            MMIntake.Derm = "HighEnd"
                        End If

                        If s1 = "WATER" Or s2 = "WATER" Then
                            MMIntake.Water = "HighEnd"
                        End If

                        If s1 = "FISH" Or s2 = "FISH" Then
                            MMIntake.Fish = "HighEnd"
                        End If

                        If s1 = "CROP" Or s2 = "CROP" Then
                            MMIntake.Crop = "HighEnd"
                        End If

                        If s1 = "BEEF" Or s2 = "BEEF" Then
                            MMIntake.Beef = "HighEnd"
                        End If

                        If s1 = "DAIRY" Or s2 = "DAIRY" Then
                            MMIntake.Dairy = "HighEnd"
                        End If

                        If s1 = "PIG" Or s2 = "PIG" Then
                            MMIntake.Pig = "HighEnd"
                        End If

                        If s1 = "CHICKEN" Or s2 = "CHICKEN" Then
                            MMIntake.Chick = "HighEnd"
                        End If

                        If s1 = "EGG" Or s2 = "EGG" Then
                            MMIntake.Egg = "HighEnd"
                        End If

                        ' FlagInh was set to True at the start of this record, so this
                        ' recomputation always runs.
                        If FlagInh = True Then
                            ' In this recomputation only MMChronicDose is read. The first
                            ' percentile argument stays IntakePercentile and only the second takes
                            ' the MMIntake setting. The new InhMeanDose is used by the milk call at
                            ' the end of this block. The organ totals are not touched anywhere in
                            ' this block.
                            InhMeanDose =
                                Inhalation.InhalationCalc(FlagTier2, AirConc, GLCAdjFactor, Val(rectArrayPol(i + 2, 3)), RecType,
                                                          CalcMethod, WorkerEF, DBRType1, IntakePercentile, MMIntake.Inh, FlagFAH3rdTrito16, FlagFAH16to70).MMChronicDose
                        End If

                        If FlagSoil = True Then
                            ' The ChronicDose of this result is dropped, so SoilHEDose still holds
                            ' the first round's value. That first-round value is the one the
                            ' high-end ranking below compares.
                            SoilMeanDose =
                                Soil.SoilCalc(FlagTier2, AirConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF,
                                              SoilMixingRate, Deposition, IntakePercentile, MMIntake.Soil,
                                              Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75))).MMChronicDose
                        End If

                        If FlagDermal = True Then
                            ' Only DermalMeanDose is refreshed here, with MMIntake.Derm.
                            ' DermalHEDose keeps its first-round value for the ranking.
                            DermalMeanDose =
                                Dermal.DermalCalc(FlagTier2, AirConc, Val(rectArrayPol(i + 2, 4)), RecType,
                                                  CalcMethod, SoilMixingRate, Deposition, IntakePercentile, MMIntake.Derm,
                                                  Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 78)), DermalClimate).MMChronicDose
                        End If

                        If FlagWater = True Then
                            WaterMeanDose =
                                Water.WaterCalc(FlagTier2, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF,
                                                Deposition, IntakePercentile, MMIntake.Water,
                                                HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction).MMChronicDose
                        End If

                        If FlagFish = True Then
                            FishMeanDose =
                                Fish.FishCalc(FlagTier2, FishConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF,
                                              Deposition, IntakePercentile, MMIntake.Fish, FWaterSA,
                                              FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(i + 2, 76))).MMChronicDose
                        End If

                        ' All four crop parts take the single MMIntake.Crop setting, so they are
                        ' raised or kept together.
                        If FlagCrop = True Then
                            ' The four parts are summed directly from their MMChronicDose fields.
                            ' CropDoseHE is not recomputed here and still holds the first-round
                            ' sum.
                            CropDoseMean =
                                Crops.ExposedCalc(FlagTier2, AirConc, Val(rectArrayPol(i + 2, 4)), RecType,
                                                  CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Crop,
                                                  Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                                  Val(rectArrayPol(i + 2, 66)),
                                                  HExposed).MMChronicDose + Crops.LeafyCalc(FlagTier2, AirConc, Val(rectArrayPol(i + 2, 4)), RecType,
                                                  CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Crop,
                                                  Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                                  Val(rectArrayPol(i + 2, 65)),
                                                  HLeafy).MMChronicDose + Crops.RootCalc(FlagTier2, AirConc, Val(rectArrayPol(i + 2, 4)), RecType,
                                                  CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Crop,
                                                  Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                                  Val(rectArrayPol(i + 2, 68)),
                                                  HRoot).MMChronicDose + Crops.ProtectedCalc(FlagTier2, AirConc, Val(rectArrayPol(i + 2, 4)), RecType,
                                                  CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Crop,
                                                  Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                                  Val(rectArrayPol(i + 2, 67)),
                                                  HProtected).MMChronicDose
                        End If

                        If FlagBeef = True Then
                            BeefDoseMean =
                                Beef.BeefCalc(FlagTier2, PastureConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType,
                                              CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile,
                                              MMIntake.Beef, Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                              BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, BGrazingFraction,
                                              HBeef, Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 72))).MMChronicDose
                        End If

                        If FlagDairy = True Then
                            DairyDoseMean =
                                Dairy.DairyCalc(FlagTier2, PastureConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType,
                                                CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Dairy,
                                                Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                                BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, DGrazingFraction,
                                                HDairy, Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 69))).MMChronicDose
                        End If

                        If FlagPig = True Then
                            PigDoseMean =
                                Pork.PorkCalc(FlagTier2, AirConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType,
                                              CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Pig,
                                              Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                              PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed,
                                              PFGround, HPork, Val(rectArrayPol(i + 2, 73)), Val(rectArrayPol(i + 2, 65)),
                                              Val(rectArrayPol(i + 2, 66)),
                                              Val(rectArrayPol(i + 2, 67)), Val(rectArrayPol(i + 2, 68)),
                                              PFLeafy, PFExposed, PFProtected, PFRoot).MMChronicDose
                        End If

                        If FlagChicken = True Then
                            ChickenDoseMean =
                                Poultry.PoultryCalc(FlagTier2, AirConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType,
                                                    CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Chick,
                                                    Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                                    PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed,
                                                    CFGround, HPoultry, Val(rectArrayPol(i + 2, 71)), Val(rectArrayPol(i + 2, 65)),
                                                    Val(rectArrayPol(i + 2, 66)),
                                                    Val(rectArrayPol(i + 2, 67)), Val(rectArrayPol(i + 2, 68)),
                                                    PFLeafy, PFExposed, PFProtected, PFRoot).MMChronicDose
                        End If

                        ' EggDoseMean is the last mean dose refreshed before the second milk
                        ' estimate sums them all.
                        If FlagEgg = True Then
                            EggDoseMean =
                                Eggs.EggsCalc(FlagTier2, AirConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType,
                                              CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Egg,
                                              Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                              PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed,
                                              EFGround, HEggs, Val(rectArrayPol(i + 2, 70)), Val(rectArrayPol(i + 2, 65)),
                                              Val(rectArrayPol(i + 2, 66)),
                                              Val(rectArrayPol(i + 2, 67)), Val(rectArrayPol(i + 2, 68)),
                                              PFLeafy, PFExposed, PFProtected, PFRoot).MMChronicDose
                        End If

                        ' The enclosing If already requires FlagMMother, so this test is always
                        ' true here.
                        If FlagMMother = True Then

                            ' Same sum as before the ranking, now over the mean doses recomputed
                            ' with the MMIntake settings.
                            TotalDose = SoilMeanDose +
                                        DermalMeanDose +
                                        WaterMeanDose +
                                        FishMeanDose +
                                        CropDoseMean +
                                        BeefDoseMean +
                                        DairyDoseMean +
                                        PigDoseMean +
                                        ChickenDoseMean +
                                        EggDoseMean

                            ' Same arguments as the first milk call, but with the refreshed mean
                            ' doses. The value computed here is the one the high-end ranking sees
                            ' for MMILK.
                            MMilkHEDose = MMother.MMotherChronicCalc(CalcMethod, IntakePercentile, Val(rectArrayPol(i + 2, 94)), Val(rectArrayPol(i + 2, 95)), InhMeanDose, TotalDose)

                        End If

                    Else
                        ' Without the mean-dose ranking, every MMIntake entry is "Mean", inhalation
                        ' included, whereas the ranked branch sets MMIntake.Inh to "HighEnd". These
                        ' settings drive the mean doses of the final recomputation below, and
                        ' through them the TotalDose handed to the last milk call.
                        MMIntake.Inh = "Mean"
                        ' This branch runs when mother's milk is off or its first estimate is 0.
                        ' In both cases MMilkHEDose is 0, so MMILK is not ranked below. The mean
                        ' doses are also not refreshed before the final pass.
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

                    'Rank pathways by high end dose
                    If SoilHEDose <> 0 Then
                        ' SortedList uses each dose value as its key, kept in ascending order, and
                        ' stores the pathway name as the value. RankOrder keeps two pathways with
                        ' exactly equal nonzero high-end doses in one record. Zero doses are
                        ' left out, which keeps disabled or empty pathways from ever being named
                        ' a driver. MMILK is ranked by whatever MMilkHEDose holds now, which is
                        ' the recomputed value when the mean-dose ranking above ran.
                        sort.Add(SoilHEDose, "SOIL")
                    End If

                    If DermalHEDose <> 0 Then
                        sort.Add(DermalHEDose, "DERMAL")
                    End If

                    ' MMILK is ranked only in this high-end list, never in sort2. Its Add sits
                    ' between DERMAL and WATER, but for distinct doses that position has no
                    ' effect, because the list orders by key.
                    If MMilkHEDose <> 0 Then
                        sort.Add(MMilkHEDose, "MMILK")
                    End If

                    If WaterHEDose <> 0 Then
                        sort.Add(WaterHEDose, "WATER")
                    End If

                    If FishHEDose <> 0 Then
                        sort.Add(FishHEDose, "FISH")
                    End If

                    If CropDoseHE <> 0 Then
                        sort.Add(CropDoseHE, "CROP")
                    End If

                    If BeefDoseHE <> 0 Then
                        sort.Add(BeefDoseHE, "BEEF")
                    End If

                    If DairyDoseHE <> 0 Then
                        sort.Add(DairyDoseHE, "DAIRY")
                    End If

                    If PigDoseHE <> 0 Then
                        sort.Add(PigDoseHE, "PIG")
                    End If

                    If ChickenDoseHE <> 0 Then
                        sort.Add(ChickenDoseHE, "CHICKEN")
                    End If

                    If EggDoseHE <> 0 Then
                        sort.Add(EggDoseHE, "EGG")
                    End If

                    ' n counts only the nonzero high-end doses, so it is at most 11 with mother's
                    ' milk.
                    n = sort.Keys.Count

                    If n <> 0 Then
                        ' The list is ascending, so the largest dose is at the last index.
                        ' Example: SOIL 2.0e-3, WATER 1.0e-3 and CROP 5.0e-3 sort as WATER, SOIL,
                        ' CROP, so n is 3, t1 is CROP and t2 is SOIL. With one nonzero pathway
                        ' only t1 is set and t2 stays empty. With none, both stay empty.
                        t1 = CStr(sort.GetByIndex(n - 1))
                    End If

                    If n > 1 Then
                        t2 = CStr(sort.GetByIndex(n - 2))
                    End If

                    ' The largest and second-largest high-end contributors, written under
                    ' 2ND_DRIVER and 3RD_DRIVER.
                    SecondDriver = t1
                    ' Inhalation is never added to sort, so it can never be named here. It always
                    ' appears as 1ST_DRIVER instead.
                    ThirdDriver = t2

                    ' DIntake drives the high-end side of the final recomputation. Inhalation is
                    ' always "HighEnd", the pathways named by t1 and t2 are raised to "HighEnd",
                    ' and all others stay "Mean". An empty t1 or t2 matches no name, so with fewer
                    ' than two ranked pathways fewer entries are raised. MMilk has an entry here
                    ' but not in MMIntake.
                    DIntake.Inh = "HighEnd"
                    ' Example: t1 CROP and t2 SOIL make Crop and Soil "HighEnd" after the tests
                    ' below. Every other pathway, mother's milk included, stays "Mean".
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
                    ' DIntake.MMilk is read only by the final milk call, as its percentile
                    ' argument.
                    DIntake.MMilk = "Mean"

                    ' Each name is added to sort at most once, so t1 and t2 never name the same
                    ' pathway. At most two DIntake entries besides inhalation are raised.
                    If t1 = "SOIL" Or t2 = "SOIL" Then
                        DIntake.Soil = "HighEnd"
                    End If

                    If t1 = "DERMAL" Or t2 = "DERMAL" Then
                        DIntake.Derm = "HighEnd"
                    End If

                    If t1 = "WATER" Or t2 = "WATER" Then
                        DIntake.Water = "HighEnd"
                    End If

                    If t1 = "FISH" Or t2 = "FISH" Then
                        DIntake.Fish = "HighEnd"
                    End If

                    If t1 = "CROP" Or t2 = "CROP" Then
                        DIntake.Crop = "HighEnd"
                    End If

                    If t1 = "BEEF" Or t2 = "BEEF" Then
                        DIntake.Beef = "HighEnd"
                    End If

                    If t1 = "DAIRY" Or t2 = "DAIRY" Then
                        DIntake.Dairy = "HighEnd"
                    End If

                    If t1 = "PIG" Or t2 = "PIG" Then
                        DIntake.Pig = "HighEnd"
                    End If

                    If t1 = "CHICKEN" Or t2 = "CHICKEN" Then
                        DIntake.Chick = "HighEnd"
                    End If

                    If t1 = "EGG" Or t2 = "EGG" Then
                        DIntake.Egg = "HighEnd"
                    End If

                    ' When MMILK ranks in the top two, it takes one of the two "HighEnd" places,
                    ' so only one other pathway is raised.
                    If t1 = "MMILK" Or t2 = "MMILK" Then
                        DIntake.MMilk = "HighEnd"
                    End If

                    'Initialize sum variable for case where avaerage of cumulative number is greater than high end of cumulative number
                    TotalDoseToHIHE_CriEffect_NCC_Inh.CV = 0
                    ' Neither ranking reads these totals, so zeroing them only after both rankings
                    ' loses nothing the rankings need.
                    TotalDoseToHIHE_CriEffect_NCC_Inh.CNS = 0
                    TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN = 0
                    TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY = 0
                    TotalDoseToHIHE_CriEffect_NCC_Inh.GILV = 0
                    TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL = 0
                    TotalDoseToHIHE_CriEffect_NCC_Inh.RESP = 0
                    TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN = 0
                    TotalDoseToHIHE_CriEffect_NCC_Inh.EYE = 0
                    TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH = 0
                    TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO = 0
                    TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD = 0
                    TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR = 0
                    TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL = 0

                    'Inhalation recalculate for Average Intake
                    If FlagInh = True Then

                        ' The organ totals were zeroed just above. Everything from here on
                        ' rebuilds them with the DIntake and MMIntake settings, so the totals from the
                        ' calls before the ranking never reach the file in the Derived method.
                        ' Inhalation still assigns rather than adds, so it still has to run first.
                        ' InhMeanDose is refreshed here because the milk call at the end of this
                        ' pass reads it.
                        InhMeanDose =
                            Inhalation.InhalationCalc(FlagTier2, AirConc, GLCAdjFactor, Val(rectArrayPol(i + 2, 3)), RecType,
                                                      CalcMethod, WorkerEF, DBRType1, DIntake.Inh, MMIntake.Inh, FlagFAH3rdTrito16, FlagFAH16to70).MMChronicDose

                        ' The inhalation quotient is reassigned from the same AirConc and
                        ' ChronicREL. Every inhalation-flagged organ therefore starts this pass at
                        ' the same value it had in the first round.
                        If TotalDoseToHIHE_Pathway_NCC_Inh.CV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CV = AirConc / ChronicREL
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Inh.CNS = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CNS = AirConc / ChronicREL
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Inh.IMMUN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN = AirConc / ChronicREL
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Inh.KIDNEY = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY = AirConc / ChronicREL
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Inh.GILV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GILV = AirConc / ChronicREL
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Inh.REPRODEVEL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL = AirConc / ChronicREL
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Inh.RESP = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.RESP = AirConc / ChronicREL
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Inh.SKIN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN = AirConc / ChronicREL
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Inh.EYE = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.EYE = AirConc / ChronicREL
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Inh.BONETEETH = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH = AirConc / ChronicREL
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Inh.ENDO = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO = AirConc / ChronicREL
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Inh.BLOOD = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD = AirConc / ChronicREL
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Inh.ODOR = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR = AirConc / ChronicREL
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Inh.GENERAL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL = AirConc / ChronicREL
                        End If

                    End If

                    'Soil recalculate for Average Intake
                    If FlagSoil = True Then
                        ' From here on, each pathway call passes DIntake as its first percentile
                        ' argument and MMIntake as its second, and stores both results. In the
                        ' Derived method the dose columns of the output come from these calls: the
                        ' two top pathways set to "HighEnd" and the rest to "Mean".
                        With Soil.SoilCalc(FlagTier2, AirConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF,
                                           SoilMixingRate, Deposition, DIntake.Soil, MMIntake.Soil,
                                           Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)))
                            ' From here on, SOIL_DOSE and the soil share of the organ totals come
                            ' from this call, computed with DIntake.Soil instead of the first
                            ' round's "HighEnd" setting.
                            SoilHEDose = .ChronicDose
                            ' SoilMeanDose is overwritten again, replacing any value from the
                            ' mean-dose recomputation. This is the value that reaches the final
                            ' TotalDose.
                            SoilMeanDose = .MMChronicDose
                        End With

                        'Get dose from the last pathway
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CV += SoilHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += SoilHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += SoilHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += SoilHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += SoilHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += SoilHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += SoilHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += SoilHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += SoilHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += SoilHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += SoilHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += SoilHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += SoilHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += SoilHEDose / SAFactor
                        End If

                    End If

                    'Dermal recalculate for Average Intake
                    If FlagDermal = True Then
                        With Dermal.DermalCalc(FlagTier2, AirConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod,
                                               SoilMixingRate, Deposition, DIntake.Derm, MMIntake.Derm,
                                               Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 78)), DermalClimate)
                            ' DermalHEDose now follows DIntake.Derm, so DERMAL_DOSE shows the dose
                            ' at the setting the ranking chose.
                            DermalHEDose = .ChronicDose
                            DermalMeanDose = .MMChronicDose
                        End With

                        'Get dose from the last pathway
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CV += DermalHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += DermalHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += DermalHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += DermalHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += DermalHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += DermalHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += DermalHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += DermalHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += DermalHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += DermalHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += DermalHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += DermalHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += DermalHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += DermalHEDose / SAFactor
                        End If

                    End If

                    'Water recalculate for Average Intake
                    If FlagWater = True Then
                        With Water.WaterCalc(FlagTier2, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF,
                                             Deposition, DIntake.Water, MMIntake.Water,
                                             HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction)
                            ' Both water values are replaced here, before the milk call at the end
                            ' of this pass reads WaterMeanDose through TotalDose.
                            WaterHEDose = .ChronicDose
                            WaterMeanDose = .MMChronicDose
                        End With

                        'Get dose from the last pathway
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CV += WaterHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += WaterHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += WaterHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += WaterHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += WaterHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += WaterHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += WaterHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += WaterHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += WaterHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += WaterHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += WaterHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += WaterHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += WaterHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += WaterHEDose / SAFactor
                        End If

                    End If

                    'Fish recalculate for Average Intake
                    If FlagFish = True Then
                        With Fish.FishCalc(FlagTier2, FishConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF,
                                           Deposition, DIntake.Fish, MMIntake.Fish,
                                           FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(i + 2, 76)))
                            ' Fish keeps column 76 and the FWater parameters in this pass. Only
                            ' its two percentile arguments differ from its first-round call.
                            FishHEDose = .ChronicDose
                            FishMeanDose = .MMChronicDose
                        End With

                        'Get dose from the last pathway
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CV += FishHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += FishHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += FishHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += FishHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += FishHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += FishHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += FishHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += FishHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += FishHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += FishHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += FishHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += FishHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += FishHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += FishHEDose / SAFactor
                        End If

                    End If

                    'Crop recalculate for Average Intake
                    If FlagCrop = True Then

                        ' The same four crop calls as before, with DIntake.Crop and MMIntake.Crop
                        ' applied to all four parts.
                        Dim ExposedDose As ExposedRisk = Crops.ExposedCalc(FlagTier2, AirConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF,
                                                       0.15, Deposition, DIntake.Crop, MMIntake.Crop,
                                                       Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                                       Val(rectArrayPol(i + 2, 66)), HExposed)
                        ' LeafyCalc keeps column 65 and HLeafy. All four parts share DIntake.Crop
                        ' and MMIntake.Crop, so they are computed at the same settings.
                        Dim LeafyDose As LeafyRisk = Crops.LeafyCalc(FlagTier2, AirConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF,
                                                       0.15, Deposition, DIntake.Crop, MMIntake.Crop,
                                                       Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                                       Val(rectArrayPol(i + 2, 65)), HLeafy)
                        Dim RootDose As RootRisk = Crops.RootCalc(FlagTier2, AirConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF,
                                                       0.15, Deposition, DIntake.Crop, MMIntake.Crop,
                                                       Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                                       Val(rectArrayPol(i + 2, 68)), HRoot)
                        Dim ProtectedDose As ProtectedRisk = Crops.ProtectedCalc(FlagTier2, AirConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF,
                                                       0.15, Deposition, DIntake.Crop, MMIntake.Crop,
                                                       Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                                       Val(rectArrayPol(i + 2, 67)), HProtected)

                        ' Both crop sums are rebuilt in this pass. The high-end sum goes into the
                        ' organ totals and the output, and the mean sum goes into TotalDose for
                        ' mother's milk.
                        CropDoseHE = ExposedDose.ChronicDose + LeafyDose.ChronicDose + RootDose.ChronicDose + ProtectedDose.ChronicDose
                        ' This crop mean sum replaces both earlier ones before TotalDose is
                        ' rebuilt.
                        CropDoseMean = ExposedDose.MMChronicDose + LeafyDose.MMChronicDose + RootDose.MMChronicDose + ProtectedDose.MMChronicDose
                        'Get dose from the last pathway
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CV += CropDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += CropDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += CropDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += CropDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += CropDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += CropDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += CropDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += CropDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += CropDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += CropDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += CropDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += CropDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += CropDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += CropDoseHE / SAFactor
                        End If

                    End If

                    'Beef recalculate for Average Intake
                    If FlagBeef = True Then

                        ' Beef keeps PastureConc, the literal 0, BGrazingFraction and column 72 in
                        ' this pass. Only DIntake.Beef and MMIntake.Beef are new.
                        With Beef.BeefCalc(FlagTier2, PastureConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF,
                                           0.15, Deposition, DIntake.Beef, MMIntake.Beef,
                                           Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                           BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, BGrazingFraction,
                                           HBeef, Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 72)))
                            BeefDoseHE = .ChronicDose
                            BeefDoseMean = .MMChronicDose
                        End With

                        'Get dose from the last pathway
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CV += BeefDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += BeefDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += BeefDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += BeefDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += BeefDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += BeefDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += BeefDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += BeefDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += BeefDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += BeefDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += BeefDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += BeefDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += BeefDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += BeefDoseHE / SAFactor
                        End If

                    End If

                    'Dairy recalculate for Average Intake
                    If FlagDairy = True Then
                        ' Dairy's argument list matches its first-round call except for
                        ' DIntake.Dairy and MMIntake.Dairy.
                        With Dairy.DairyCalc(FlagTier2, PastureConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType,
                                             CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Dairy, MMIntake.Dairy,
                                             Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                             BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, DGrazingFraction,
                                             HDairy, Val(rectArrayPol(i + 2, 65)), Val(rectArrayPol(i + 2, 69)))
                            DairyDoseHE = .ChronicDose
                            DairyDoseMean = .MMChronicDose
                        End With

                        'Get dose from the last pathway
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CV += DairyDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += DairyDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += DairyDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += DairyDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += DairyDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += DairyDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += DairyDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += DairyDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += DairyDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += DairyDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += DairyDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += DairyDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += DairyDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += DairyDoseHE / SAFactor
                        End If

                    End If

                    'Pig recalculate for Average Intake
                    If FlagPig = True Then
                        ' Pig keeps the same crop columns and PF fractions as before. Only the two
                        ' percentile arguments change.
                        With Pork.PorkCalc(FlagTier2, AirConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType, CalcMethod, WorkerEF,
                                           0.15, Deposition, DIntake.Pig, MMIntake.Pig,
                                           Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                           PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction,
                                           PFOnsiteFeed, PFGround, HPork, Val(rectArrayPol(i + 2, 73)),
                                           Val(rectArrayPol(i + 2, 65)),
                                           Val(rectArrayPol(i + 2, 66)),
                                           Val(rectArrayPol(i + 2, 67)), Val(rectArrayPol(i + 2, 68)),
                                           PFLeafy, PFExposed, PFProtected, PFRoot)
                            PigDoseHE = .ChronicDose
                            PigDoseMean = .MMChronicDose
                        End With

                        'Get dose from the last pathway
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CV += PigDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += PigDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += PigDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += PigDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += PigDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += PigDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += PigDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += PigDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += PigDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += PigDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += PigDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += PigDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += PigDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += PigDoseHE / SAFactor
                        End If

                    End If

                    'Chicken recalculate for Average Intake
                    If FlagChicken = True Then
                        ' Chicken's settings are read from the entries named Chick, while its
                        ' ranking name is CHICKEN.
                        With Poultry.PoultryCalc(FlagTier2, AirConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType,
                                                 CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Chick, MMIntake.Chick,
                                                 Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                                 PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction,
                                                 CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(i + 2, 71)),
                                                 Val(rectArrayPol(i + 2, 65)),
                                                 Val(rectArrayPol(i + 2, 66)),
                                                 Val(rectArrayPol(i + 2, 67)), Val(rectArrayPol(i + 2, 68)),
                                                 PFLeafy, PFExposed, PFProtected, PFRoot)
                            ChickenDoseHE = .ChronicDose
                            ChickenDoseMean = .MMChronicDose
                        End With

                        'Get dose from the last pathway
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CV += ChickenDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += ChickenDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += ChickenDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += ChickenDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += ChickenDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += ChickenDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += ChickenDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += ChickenDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += ChickenDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += ChickenDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += ChickenDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += ChickenDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += ChickenDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += ChickenDoseHE / SAFactor
                        End If

                    End If

                    'Egg recalculate for Average Intake
                    If FlagEgg = True Then
                        ' Egg is the last pathway before mother's milk in this pass, so
                        ' EggDoseMean is updated before TotalDose is summed below.
                        With Eggs.EggsCalc(FlagTier2, AirConc, WaterConc, Val(rectArrayPol(i + 2, 4)), RecType,
                                           CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Egg, MMIntake.Egg,
                                           Val(rectArrayPol(i + 2, 74)), Val(rectArrayPol(i + 2, 75)),
                                           PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction,
                                           EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(i + 2, 70)),
                                           Val(rectArrayPol(i + 2, 65)),
                                           Val(rectArrayPol(i + 2, 66)),
                                           Val(rectArrayPol(i + 2, 67)), Val(rectArrayPol(i + 2, 68)),
                                           PFLeafy, PFExposed, PFProtected, PFRoot)
                            EggDoseHE = .ChronicDose
                            EggDoseMean = .MMChronicDose
                        End With

                        'Get dose from the last pathway
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CV += EggDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += EggDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += EggDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += EggDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += EggDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += EggDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += EggDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += EggDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += EggDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += EggDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += EggDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += EggDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += EggDoseHE / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += EggDoseHE / SAFactor
                        End If

                    End If

                    'Mother's milk recalculate for Average Intake
                    If FlagMMother = True Then

                        ' TotalDose is rebuilt from the mean doses of this final pass, so the
                        ' MMIntake settings are what reach the milk calculation. This block must
                        ' stay after every other pathway of the pass.
                        TotalDose = SoilMeanDose +
                                    DermalMeanDose +
                                    WaterMeanDose +
                                    FishMeanDose +
                                    CropDoseMean +
                                    BeefDoseMean +
                                    DairyDoseMean +
                                    PigDoseMean +
                                    ChickenDoseMean +
                                    EggDoseMean

                        ' The percentile argument here is DIntake.MMilk, which is "HighEnd" only
                        ' when MMILK ranked in the top two. The earlier milk calls pass
                        ' IntakePercentile instead.
                        MMilkHEDose = MMother.MMotherChronicCalc(CalcMethod, DIntake.MMilk, Val(rectArrayPol(i + 2, 94)), Val(rectArrayPol(i + 2, 95)), InhMeanDose, TotalDose)

                        'Get dose from the last pathway
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CV = True Then
                            ' In this final pass the same MMilkHEDose is both added to the organ
                            ' totals and written as MMILK_DOSE, so in the Derived method the
                            ' column and the totals use one milk value.
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CV += MMilkHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.CNS = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.CNS += MMilkHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.IMMUN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN += MMilkHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.KIDNEY = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY += MMilkHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GILV = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GILV += MMilkHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.REPRODEVEL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL += MMilkHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.RESP = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.RESP += MMilkHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.SKIN = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN += MMilkHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.EYE = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.EYE += MMilkHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BONETEETH = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH += MMilkHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ENDO = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO += MMilkHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.BLOOD = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD += MMilkHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.ODOR = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR += MMilkHEDose / SAFactor
                        End If
                        If TotalDoseToHIHE_Pathway_NCC_Derm.GENERAL = True Then
                            TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL += MMilkHEDose / SAFactor
                        End If

                    End If

                Else

                    ' Outside the Derived method there is no ranking and no recomputation. The
                    ' organ totals written are those from the single round of calls with
                    ' IntakePercentile.
                    SecondDriver = "NA"
                    ' Outside the Derived method the 2ND_DRIVER and 3RD_DRIVER columns hold "NA",
                    ' while 1ST_DRIVER still reads INHALATION.
                    ThirdDriver = "NA"

                End If

                '********************************************************************************************************
                'Output High end chronic information to data tables

                NCCScenario = "NonCancerChronic" + CalcMethod + ScenarioInfo + ScenarioUD

                ' The field order here must match the column names written before the loop: 40
                ' fields, including the six taken from the input record. The dose columns put
                ' MMILK third, between DERMAL and WATER, which is not the order the pathways are
                ' computed in. 1ST_DRIVER always reads INHALATION. The two ranked pathway names
                ' fill 2ND_DRIVER and 3RD_DRIVER, or "NA" outside the Derived method. The
                ' "0.0###e+00" pattern gives one to four decimals and a signed exponent of at
                ' least two digits: 0.000123456 prints as 1.2346e-04 and 5 as 5.0e+00.
                Line = Line & _
                    NCCScenario & Delimiter & _
                    Format(TotalDoseToHIHE_CriEffect_NCC_Inh.CV, "0.0###e+00").ToString & Delimiter & _
                    Format(TotalDoseToHIHE_CriEffect_NCC_Inh.CNS, "0.0###e+00").ToString & Delimiter & _
                    Format(TotalDoseToHIHE_CriEffect_NCC_Inh.IMMUN, "0.0###e+00").ToString & Delimiter & _
                    Format(TotalDoseToHIHE_CriEffect_NCC_Inh.KIDNEY, "0.0###e+00").ToString & Delimiter & _
                    Format(TotalDoseToHIHE_CriEffect_NCC_Inh.GILV, "0.0###e+00").ToString & Delimiter & _
                    Format(TotalDoseToHIHE_CriEffect_NCC_Inh.REPRODEVEL, "0.0###e+00").ToString & Delimiter & _
                    Format(TotalDoseToHIHE_CriEffect_NCC_Inh.RESP, "0.0###e+00").ToString & Delimiter & _
                    Format(TotalDoseToHIHE_CriEffect_NCC_Inh.SKIN, "0.0###e+00").ToString & Delimiter & _
                    Format(TotalDoseToHIHE_CriEffect_NCC_Inh.EYE, "0.0###e+00").ToString & Delimiter & _
                    Format(TotalDoseToHIHE_CriEffect_NCC_Inh.BONETEETH, "0.0###e+00").ToString & Delimiter & _
                    Format(TotalDoseToHIHE_CriEffect_NCC_Inh.ENDO, "0.0###e+00").ToString & Delimiter & _
                    Format(TotalDoseToHIHE_CriEffect_NCC_Inh.BLOOD, "0.0###e+00").ToString & Delimiter & _
                    Format(TotalDoseToHIHE_CriEffect_NCC_Inh.ODOR, "0.0###e+00").ToString & Delimiter & _
                    Format(TotalDoseToHIHE_CriEffect_NCC_Inh.GENERAL, "0.0###e+00").ToString & Delimiter & _
                    "*" & Delimiter & _
                    Format(AirConc, "0.0###e+00") & Delimiter & _
                    Format(SoilHEDose, "0.0###e+00").ToString & Delimiter & _
                    Format(DermalHEDose, "0.0###e+00").ToString & Delimiter & _
                    Format(MMilkHEDose, "0.0###e+00").ToString & Delimiter & _
                    Format(WaterHEDose, "0.0###e+00").ToString & Delimiter & _
                    Format(FishHEDose, "0.0###e+00").ToString & Delimiter & _
                    Format(CropDoseHE, "0.0###e+00").ToString & Delimiter & _
                    Format(BeefDoseHE, "0.0###e+00").ToString & Delimiter & _
                    Format(DairyDoseHE, "0.0###e+00").ToString & Delimiter & _
                    Format(PigDoseHE, "0.0###e+00").ToString & Delimiter & _
                    Format(ChickenDoseHE, "0.0###e+00").ToString & Delimiter & _
                    Format(EggDoseHE, "0.0###e+00").ToString & Delimiter & _
                    "INHALATION" & Delimiter & _
                    SecondDriver & Delimiter & _
                    ThirdDriver & Delimiter & _
                    Format(PastureConc, "0.0###e+00").ToString & Delimiter & _
                    Format(FishConc, "0.0###e+00").ToString & Delimiter & _
                    Format(WaterConc, "0.0###e+00").ToString

                ' One line per record, written in input order.
                FileOutNCChronic.WriteLine(Line)

                ' i advances once per record at the end of the loop body. Nothing skips this line,
                ' so each record stays paired with its rectArrayPol row.
                i = i + 1

            End While
        End Using

        'Close file
        FileOutNCChronic.Close()

        ' The logged path repeats the one the writer was opened with, and the line is appended
        ' after the file is closed.
        sboutlog.AppendLine("Chronic risk saved to: " + OutputPath + "\" + Title & "NCChronicRisk.csv")

    End Sub

End Module
