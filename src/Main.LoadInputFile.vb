' Turns one XML scenario file into the module-wide settings and tables that the risk routines
' read, then starts those routines. Each section is fetched once with GetElementsByTagName, and
' later code always takes the first match. Comma-separated tables are copied into the shared
' string arrays rectArrayGLCs, rectArrayPol and rectArrayPathway. Every pathway parameter is
' copied into a global, and the settings are echoed into the sboutlog builder as a readable
' report. The AMode flag picks between two families of calculation routines, and those routines
' run only after all globals and arrays are filled.
Imports System.IO
Imports System.Xml
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.FileIO

Partial Module Main

#Region "Public & Global Variables"
    'Defined Variables
    'Booleans for input file
    'Booleans for Pathways Entered
    'Booleans for the inhalation pathway
    'Counters
    Public Len_Polnames As Integer 'length (size) of pollutant cell
    Public Len_Hlthdata As Integer 'length (size) of cancer risk .IA* file
    Public SrcGrpIndex As Integer 'sources group index or count
    Public TotalRecPeriod As Integer 'total number of receptors based on pathway receptor file
    Public AdjustDBFile As Integer
    Public AdjustSize As Integer
    Public EndofPOL As Integer
    'Input file decoding variables
    Public PostFile8Name As String
    'Risk calc variables
    Public USEADJ As String
    'Risk calc integers & floats
    Public idxSC1CA As Integer 'index of excess lifetime cancer inhalation
    Public idxSC1NCC1 As Integer 'index of the noncancer inhalation rates 
    Public idxSC2CA As Integer 'index of excess lifetime cancer of the scenario for all other pathways
    Public idxSC2NCC1 As Integer 'index of the all other noncancer exposure rates for all other pathways than inhalation
    Public idxSC3CA As Integer 'index of the all cancer report
    Public idxSC3NCC1 As Integer 'index of all noncancer chronic report
    Public EDBin() As Single

    'Reading String
#End Region

    ''' <summary>
    ''' Reads the scenario file named by Filename into the module's globals, loads the GLC,
    ''' pollutant and pathway tables, writes the settings to sboutlog, and then runs the
    ''' calculations chosen by Scenario and AMode. A failed table read logs "Error Reading Input
    ''' File", sets Err1 and returns without calculating. A missing XML element or an
    ''' unconvertible number throws to the caller.
    ''' </summary>
    Public Sub LoadInputFile(Filename As String)
        'Initialize Variables
        ScenarioFAH = ""
        ScenarioInfo = ""
        ScenarioUD = ""
        'Load File
        Dim IoDoc As New XmlDocument()
        ' XmlDocument.Load throws on a missing file or malformed XML. That happens before any
        ' other global is touched, so only the three cleared suffixes differ from their earlier
        ' values.
        IoDoc.Load(Filename)
        'Attempting to change to xmlDocument
        xmlTitle = IoDoc.GetElementsByTagName("Title")
        xmlMode = IoDoc.GetElementsByTagName("AERMODMode")
        xmlGLCList = IoDoc.GetElementsByTagName("GLCList")
        xmlPollutantList = IoDoc.GetElementsByTagName("PollutantList")
        xmlPollutantNum = IoDoc.GetElementsByTagName("PollutantNum")
        xmlPathwayRecConc = IoDoc.GetElementsByTagName("PathwayRecConc")
        xmlOutput = IoDoc.GetElementsByTagName("Output")
        xmlRiskScenario = IoDoc.GetElementsByTagName("RiskScenario")
        xmlPathways = IoDoc.GetElementsByTagName("Pathways")
        xmlTier2 = IoDoc.GetElementsByTagName("Tier2")
        xmlVersion = IoDoc.GetElementsByTagName("HRAVERSION")
        Dim version As Integer
        ' Val reads only the leading numeric part of the text, so "16100abc" gives 16100. Text
        ' with no leading digits gives 0, which sends an AERMOD-mode file down the older-file
        ' branch below.
        version = Val(xmlVersion(0).InnerText)


        Title = xmlTitle(0).InnerText
        AMode = False 'define False as default
        ' The match is exact and case-sensitive, so "y" or " Y" leaves AMode False. AMode chooses
        ' whether the GLC and pathway tables are loaded and which family of calculation routines
        ' runs at the end.
        If xmlMode(0).InnerText = "Y" Then 'if it is read "Y"
            AMode = True 'change to True
        End If

        If AMode = True Then
            ' Files at or below this version number take the Else branch. That branch sets only
            ' RecInd and TAppend; SrcName keeps whatever value it had before this call.
            If version > 16056 Then 'This version is the break point 16056 denotes 16055 on via .txt file (use Val() from text)
                xmlAppend = IoDoc.GetElementsByTagName("Append")
                xmlReceptor = IoDoc.GetElementsByTagName("ReceptorIndex")
                xmlSource = IoDoc.GetElementsByTagName("SourceName")

                ' Only the exact text "N" turns appending off. Any other value, including "n",
                ' sets TAppend to True.
                If xmlAppend(0).InnerText = "N" Then
                    TAppend = False
                Else
                    TAppend = True
                End If

                ' "NA" becomes the sentinel -1. Any other text goes through Val, so "12" gives 12
                ' and non-numeric text gives 0.
                If xmlReceptor(0).InnerText = "NA" Then
                    RecInd = -1
                Else
                    RecInd = Val(xmlReceptor(0).InnerText)
                End If

                If xmlSource(0).InnerText = "NA" Then
                    SrcName = "All"
                Else
                    SrcName = xmlSource(0).InnerText
                End If
            Else 'Importing old files where these features didn't exist
                RecInd = -1
                TAppend = False
            End If
        End If



        'GLCList Into Array
        GLCList = xmlGLCList(0).InnerText

        ' The GLC table is read only in AERMOD mode. Otherwise rectArrayGLCs is left as it was and
        ' the success line below is still logged.
        If AMode = True Then
            Try
                If IO.File.Exists(GLCList) Then

                    ' This local hides the module field of the same name, so the public EndofPOL
                    ' is not changed by this load. The value is the last row index: with
                    ' PollutantNum "3" it is 2, giving rows 0 to 2.
                    Dim EndofPOL As Integer
                    EndofPOL = CDbl(xmlPollutantNum(0).InnerText) - 1
                    ' ReDim Preserve keeps old contents but can resize only the last dimension of
                    ' an existing array. A later load with a different pollutant count therefore
                    ' throws here, and the Catch below reports it as a read failure.
                    ReDim Preserve rectArrayGLCs(EndofPOL, 4)
                    ' Using File Stream to read each line and then do so with the split comma

                    Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(GLCList)
                        ' Each line is split on commas into a string array. Only fields 0 to 4 are
                        ' copied, so extra columns are ignored, while a line with fewer than five
                        ' fields throws IndexOutOfRange into the Catch.
                        MyReader.TextFieldType = FileIO.FieldType.Delimited
                        MyReader.Delimiters = New String() {","}
                        Dim currentRow As String()

                        'Loop through differnt lines in file 
                        While Not MyReader.EndOfData
                            For currentRowIndex = 0 To EndofPOL
                                currentRow = MyReader.ReadFields()
                                For currentFieldIndex = 0 To 4
                                    rectArrayGLCs(currentRowIndex, currentFieldIndex) = currentRow(currentFieldIndex)
                                Next

                            Next
                        End While
                    End Using
                End If
            Catch ex As Exception
                ' The console line names the table that failed. The log line is the same generic
                ' text for all three tables.
                Console.WriteLine("Reading GLC/Receptor List Failed")
                outlog = "Error Reading Input File"
                sboutlog.AppendLine(outlog)
                Err1 = True
                ' Leaving here skips every later step: OutputPath, the pathway globals and the
                ' calculations all keep their earlier values.
                Exit Sub
            End Try
        End If
        ' This line is reached whenever the Try finishes without an exception, including when the
        ' path does not exist and nothing was read.
        outlog = "GLCs loaded successfully"
        sboutlog.AppendLine(outlog)


        'PollutantList Into Array
        PollutantList = xmlPollutantList(0).InnerText

        ' Unlike the GLC list, the pollutant table is loaded in both modes, because this block is
        ' not gated on AMode.
        Try
            If IO.File.Exists(PollutantList) Then

                Dim EndofPOL As Integer
                ' Here the last row index is PollutantNum+1, two rows more than the GLC table.
                ' With PollutantNum "3", rows 0 to 4 are filled, and each row has 97 columns (0 to
                ' 96). CDbl's result is converted implicitly to Integer on assignment.
                EndofPOL = CDbl(xmlPollutantNum(0).InnerText) + 1
                ReDim Preserve rectArrayPol(EndofPOL, 96)
                Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(PollutantList)
                    MyReader.TextFieldType = FileIO.FieldType.Delimited
                    MyReader.Delimiters = New String() {","}
                    Dim currentRow As String()

                    While Not MyReader.EndOfData
                        For currentRowIndex = 0 To EndofPOL
                            currentRow = MyReader.ReadFields()
                            For currentFieldIndex = 0 To 96
                                rectArrayPol(currentRowIndex, currentFieldIndex) = currentRow(currentFieldIndex)
                            Next
                        Next
                    End While
                End Using

            End If
        Catch ex As Exception
            Console.WriteLine("Reading Pollutant List Failed")
            outlog = "Error Reading Input File"
            sboutlog.AppendLine(outlog)
            Err1 = True
            Exit Sub
        End Try
        outlog = "Pollutants loaded successfully"
        sboutlog.AppendLine(outlog)

        'Pathways List
        If AMode = True Then
            PathwayRec = xmlPathwayRecConc(0).InnerText
            ' "NA" is matched exactly. Any other value is treated as a file path, and a path that
            ' does not exist leaves rectArrayPathway unchanged while still logging success.
            If PathwayRec <> "NA" Then
                Try
                    If IO.File.Exists(PathwayRec) Then
                        Dim Popnum As Integer
                        Popnum = CDbl(xmlPollutantNum(0).InnerText) + 1

                        ' The sizing matches the pollutant table (PollutantNum+1 as last row
                        ' index, five columns), so row i of both arrays lines up.
                        ReDim Preserve rectArrayPathway(Popnum, 4)

                        Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(PathwayRec)
                            MyReader.TextFieldType = FileIO.FieldType.Delimited
                            MyReader.Delimiters = New String() {","}
                            Dim currentRow As String()

                            While Not MyReader.EndOfData
                                ' The same wrap-around rule as the GLC reader applies: passes
                                ' repeat while lines remain, each restarting at row 0, and a short
                                ' file throws into the Catch.
                                For currentRowIndex = 0 To Popnum
                                    currentRow = MyReader.ReadFields()
                                    For currentFieldIndex = 0 To 4
                                        rectArrayPathway(currentRowIndex, currentFieldIndex) = currentRow(currentFieldIndex)
                                    Next
                                Next
                            End While
                        End Using

                    End If
                Catch ex As Exception
                    Console.WriteLine("Reading Pathway Receptor List Failed")
                    outlog = "Error Reading Input File"
                    sboutlog.AppendLine(outlog)
                    Err1 = True
                    Exit Sub
                End Try
                outlog = "Pathway receptors loaded successfully"
                sboutlog.AppendLine(outlog)

            Else
                ' With no pathway file, the array is still sized exactly as the file branch sizes
                ' it. The calculation routines can then read every row and column without a
                ' separate check for the missing file.
                Dim Popnum As Integer
                Popnum = CDbl(xmlPollutantNum(0).InnerText) + 1

                ReDim Preserve rectArrayPathway(Popnum, 4)
                ' Every row gets the five text values "0", produced by splitting the fixed row
                ' string on commas. For PollutantNum 3 that is rows 0 to 4, each holding
                ' "0","0","0","0","0".
                For q = 0 To Popnum
                    Dim currentRow As String
                    currentRow = "0,0,0,0,0"
                    Dim fields As New List(Of String)(currentRow.Split(","c))
                    For currentFieldIndex = 0 To 4
                        rectArrayPathway(q, currentFieldIndex) = fields(currentFieldIndex)
                    Next
                Next
                outlog = "Pathway receptors set to 0"
                sboutlog.AppendLine(outlog)
            End If
        End If
        'Output Path
        OutputPath = xmlOutput(0).InnerText

        'RiskScenario Settings
        sboutlog.AppendLine("**********************************")
        sboutlog.AppendLine("RISK SCENARIO SETTINGS")
        sboutlog.AppendLine("")
        'Receptor Type
        RecType = xmlRiskScenario(0)("ReceptorType").InnerText
        outlog = "Receptor Type: " & RecType
        sboutlog.AppendLine(outlog)
        'Scenario
        Scenario = xmlRiskScenario(0)("Scenario").InnerText
        outlog = "Scenario: " & Scenario
        sboutlog.AppendLine(outlog)
        'Calc Method 50th or 90th percentile
        CalcMethod = xmlRiskScenario(0)("IntakeRatePercentile").InnerText
        outlog = "Calculation Method: " & CalcMethod
        sboutlog.AppendLine(outlog)
        sboutlog.AppendLine("")


        'Flags
        'Tier2
        FlagTier2 = False
        ' Only "Y" turns Tier 2 reporting on. FlagTier2 is reset to False first, so a value left
        ' over from an earlier call cannot carry through.
        If xmlRiskScenario(0)("Tier2On").InnerText = "Y" Then
            FlagTier2 = True
        End If
        Tier2WWC = xmlTier2(0)("WhatWasChanged").InnerText
        ' Left returns the whole string when it is shorter than 34 characters, so shorter text
        ' never matches. UDDB is only ever set to True here and is not cleared when the text
        ' differs.
        If Left(Tier2WWC, 34) = "NOT USING OFFICIAL HEALTH DATABASE" Then
            UDDB = True
            outlog = "*!!!Health information was not supplied by the official health database!!!*"
            sboutlog.AppendLine(outlog)
            sboutlog.AppendLine("")
            ScenarioUD = "_NotOfficialHDB"
        End If
        'EDBin distributions
        Dim DBStartAge As Single
        Dim DBEndAge As Single

        ' The element text is converted implicitly to Single, so non-numeric text throws
        ' InvalidCastException rather than becoming 0 as the Val-based reads below would.
        DBStartAge = xmlRiskScenario(0)("StartAge").InnerText
        DBEndAge = xmlRiskScenario(0)("ExposureDuration").InnerText
        ' The duration is kept as text, formatted from the Single, so "30" stays "30" and "30.50"
        ' becomes "30.5".
        ExposureD = CStr(DBEndAge)
        ' This call receives the ages only after both have been read and converted, so both values
        ' are available to it together.
        EDBinDistributions(DBStartAge, DBEndAge)

        'Flags (make sure they're all outside of DIMS and at the beginning)
        FlagInh = False 'inhalation pathway
        FlagSoil = False 'soil ingest pathway
        FlagDermal = False 'dermal pathway
        FlagMMother = False 'mother's milk pathway
        FlagWater = False 'human drinking water pathway
        FlagFish = False 'fish consumption pathway
        FlagCrop = False 'homegrown crop pathway
        FlagBeef = False 'beef pathway
        FlagDairy = False 'dairy pathway
        FlagPig = False 'pig pathway
        FlagChicken = False 'chicken pathway
        FlagEgg = False 'eggs pathway

        ScenarioInfo = ""
        ' The suffix is built in the fixed order of these checks. Inhalation, Soil and Fish on
        ' gives "_InhSoilFish"; with inhalation off there is no leading underscore, so Soil alone
        ' gives "Soil".
        If xmlPathways(0)("PathwaysEnabled")("Inhalation").InnerText = "Y" Then
            FlagInh = True
            ScenarioInfo = "_Inh"
        End If
        If xmlPathways(0)("PathwaysEnabled")("Soil").InnerText = "Y" Then
            FlagSoil = True
            ScenarioInfo = ScenarioInfo & "Soil"
        End If
        If xmlPathways(0)("PathwaysEnabled")("Dermal").InnerText = "Y" Then
            FlagDermal = True
            ScenarioInfo = ScenarioInfo & "Derm"
        End If
        If xmlPathways(0)("PathwaysEnabled")("MothersMilk").InnerText = "Y" Then
            FlagMMother = True
            ScenarioInfo = ScenarioInfo & "MMilk"
        End If
        If xmlPathways(0)("PathwaysEnabled")("Water").InnerText = "Y" Then
            FlagWater = True
            ScenarioInfo = ScenarioInfo & "Water"
        End If
        If xmlPathways(0)("PathwaysEnabled")("Fish").InnerText = "Y" Then
            FlagFish = True
            ScenarioInfo = ScenarioInfo & "Fish"
        End If
        If xmlPathways(0)("PathwaysEnabled")("HomegrownCrop").InnerText = "Y" Then
            FlagCrop = True
            ScenarioInfo = ScenarioInfo & "Crops"
        End If
        If xmlPathways(0)("PathwaysEnabled")("Beef").InnerText = "Y" Then
            FlagBeef = True
            ScenarioInfo = ScenarioInfo & "Beef"
        End If
        If xmlPathways(0)("PathwaysEnabled")("Dairy").InnerText = "Y" Then
            FlagDairy = True
            ScenarioInfo = ScenarioInfo & "Dairy"
        End If
        If xmlPathways(0)("PathwaysEnabled")("Pig").InnerText = "Y" Then
            FlagPig = True
            ScenarioInfo = ScenarioInfo & "Pig"
        End If
        If xmlPathways(0)("PathwaysEnabled")("Chicken").InnerText = "Y" Then
            FlagChicken = True
            ScenarioInfo = ScenarioInfo & "Chicken"
        End If
        If xmlPathways(0)("PathwaysEnabled")("Egg").InnerText = "Y" Then
            FlagEgg = True
            ScenarioInfo = ScenarioInfo & "Egg"
        End If
        sboutlog.AppendLine("**********************************")
        sboutlog.AppendLine("PATHWAYS ENABLED")
        sboutlog.AppendLine("")
        ' This note is written whatever the flags say, including when the Inhalation element is
        ' not "Y".
        sboutlog.AppendLine("NOTE: Inhalation is always enabled and used for all assessments.  The remaining pathways are only used for cancer and noncancer chronic assessments.")
        sboutlog.AppendLine("")
        sboutlog.AppendLine("Inhalation: " & FlagInh.ToString)
        sboutlog.AppendLine("Soil: " & FlagSoil.ToString)
        sboutlog.AppendLine("Dermal: " & FlagDermal.ToString)
        sboutlog.AppendLine("Mother's milk: " & FlagMMother.ToString)
        sboutlog.AppendLine("Water: " & FlagWater.ToString)
        sboutlog.AppendLine("Fish: " & FlagFish.ToString)
        sboutlog.AppendLine("Homegrown crops: " & FlagCrop.ToString)
        sboutlog.AppendLine("Beef: " & FlagBeef.ToString)
        sboutlog.AppendLine("Dairy: " & FlagDairy.ToString)
        sboutlog.AppendLine("Pig: " & FlagPig.ToString)
        sboutlog.AppendLine("Chicken: " & FlagChicken.ToString)
        sboutlog.AppendLine("Egg: " & FlagEgg.ToString)
        sboutlog.AppendLine("")

        'Inhalation
        sboutlog.AppendLine("**********************************")
        sboutlog.AppendLine("INHALATION")
        sboutlog.AppendLine("")
        'DBR Type
        DBRType1 = xmlPathways(0)("Inhalation")("DBRType").InnerText
        sboutlog.AppendLine("Daily breathing rate: " & DBRType1)
        sboutlog.AppendLine("")
        'GLC adj factor
        If xmlPathways(0)("Inhalation")("UseAdj").InnerText = "Y" Then
            ' Val turns non-numeric text such as "abc" into 0 instead of throwing. With UseAdj not
            ' "Y", the factor is fixed at 1, which leaves values unchanged wherever they are
            ' multiplied by it.
            GLCAdjFactor = CSng(Val(xmlPathways(0)("Inhalation")("GLCAdjustmentFactor").InnerText))
        Else
            GLCAdjFactor = 1
        End If
        ' WorkerEF uses CSng directly, not Val, so non-numeric text throws here. It is read
        ' whether or not worker adjustments are enabled.
        WorkerEF = CSng(xmlRiskScenario(0)("WorkerExposureFrequency").InnerText)
        WorkerNote = xmlRiskScenario(0)("WorkerNote").InnerText

        'adjustment factors
        sboutlog.AppendLine("**Worker Adjustment Factors**")
        ' Only the exact text "Acute" takes the first branch. Any other scenario text falls
        ' through to the UseAdj test.
        If Scenario = "Acute" Then
            sboutlog.AppendLine("NOTE: Worker adjustment factors are not used in acute assessments.")
        ElseIf xmlPathways(0)("Inhalation")("UseAdj").InnerText = "Y" Then
            sboutlog.AppendLine("NOTE: The worker adjustment factors below are only used for cancer assessments.  However, the GLC adjustment factor is also applied to 8-hr noncancer chronic assessments.")
            sboutlog.AppendLine("Worker adjustments factors enabled: YES")
            sboutlog.AppendLine("GLC adjustment factor: " & GLCAdjFactor.ToString)
            sboutlog.AppendLine("Exposure frequency: " & WorkerEF.ToString)
        Else
            sboutlog.AppendLine("Worker adjustment factors enabled: NO")
        End If
        sboutlog.AppendLine("")

        'FAH Ages Considered in Inhalation
        FlagFAH16to70 = False
        FlagFAH3rdTrito16 = False
        ' Both FAH flags are reset and then set only on "Y". They feed the ScenarioFAH suffix
        ' below.
        If xmlPathways(0)("Inhalation")("FAH3rdTrito16").InnerText = "Y" Then
            FlagFAH3rdTrito16 = True
        End If
        If xmlPathways(0)("Inhalation")("FAH16to70").InnerText = "Y" Then
            FlagFAH16to70 = True
        End If

        'Postfiles
        If xmlPathways(0)("Inhalation")("USEPOSTFILE8REL").InnerText = "Y" Then
            POSTFILE8 = True
        End If

        If xmlPathways(0)("Inhalation")("USEPOSTFILECAN").InnerText = "Y" Then
            POSTFILECAN = True
        End If


        sboutlog.AppendLine("**Fraction at time at home**")

        ' The FAH lines and suffix are written only for "Cancer" and "All". The three noncancer
        ' names get a note instead, and any other scenario text writes nothing in this section.
        Select Case Scenario
            Case "Cancer", "All"
                If FlagFAH3rdTrito16 Then
                    sboutlog.AppendLine("3rd Trimester to 16 years: ON")
                Else
                    sboutlog.AppendLine("3rd Trimester to 16 years: OFF")

                End If
                If FlagFAH16to70 Then
                    sboutlog.AppendLine("16 years to 70 years: ON")
                Else
                    sboutlog.AppendLine("16 years to 70 years: OFF")
                End If
                ' The two flags map to one suffix. 3rd-trimester only gives "_FAH3to16", 16-to-70
                ' only gives "_FAH16to70", and both give "_FAH3to70". Since ScenarioFAH was
                ' cleared at the top, it holds at most one of these.
                If FlagFAH16to70 Or FlagFAH3rdTrito16 Then
                    If FlagFAH3rdTrito16 = True And FlagFAH16to70 = False Then
                        ScenarioFAH = ScenarioFAH & "_FAH3to16"
                    ElseIf FlagFAH3rdTrito16 = False And FlagFAH16to70 = True Then
                        ScenarioFAH = ScenarioFAH & "_FAH16to70"
                    Else
                        ScenarioFAH = ScenarioFAH & "_FAH3to70"
                    End If
                End If

            Case "NCChronic", "NCChronic8HR", "NCAcute"
                sboutlog.AppendLine("NOTE: Exposure duration (i.e., start age, end age, ED, & FAH) are only adjusted for cancer assessments.")
        End Select
        sboutlog.AppendLine("")


        ' These report lines depend only on the flags, so they also appear for scenarios that do
        ' not use the refined files.
        If POSTFILE8 = True Then
            sboutlog.AppendLine("Refined daily 8-hour average files were used for the 8-hour noncancer chronic assessment.")
        End If
        If POSTFILECAN = True Then
            sboutlog.AppendLine("Refined worker average files were used to assess the cancer inhalation pathway.")
        End If

        'Deposition and soil mixing rate
        Deposition = CSng(Val(xmlPathways(0)("Deposition").InnerText))
        SoilMixingRate = CSng(Val(xmlPathways(0)("SoilMixingRate").InnerText))
        DermalClimate = xmlPathways(0)("DermalClimate").InnerText
        If FlagSoil Or FlagDermal Then
            sboutlog.AppendLine("**********************************")

            sboutlog.AppendLine("SOIL & DERMAL PATHWAY SETTINGS")
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Deposition rate (m/s): " & Deposition.ToString)
            sboutlog.AppendLine("Soil mixing depth (m): " & SoilMixingRate.ToString)
            sboutlog.AppendLine("Dermal climate: " & DermalClimate)
            sboutlog.AppendLine("")

        End If


        ' The four water settings go through Val and CSng, so non-numeric text becomes 0 instead
        ' of failing.
        HWaterSA = CSng(Val(xmlPathways(0)("HumanWater")("SurfaceArea").InnerText))
        HWaterVolume = CSng(Val(xmlPathways(0)("HumanWater")("WaterVolume").InnerText))
        HWaterVolYear = CSng(Val(xmlPathways(0)("HumanWater")("VolumeChangesPerYear").InnerText))
        HWaterFraction = CSng(Val(xmlPathways(0)("HumanWater")("FractionFromContamSource").InnerText))
        FlagHWaterHotClimate = False
        ' The hot-climate flag is set from the input but does not appear in the water report
        ' below.
        If xmlPathways(0)("HumanWater")("RecPhysicallyActiveLivesWorkHotClimates").InnerText = "Y" Then
            FlagHWaterHotClimate = True
        End If
        If FlagWater Then
            sboutlog.AppendLine("**********************************")
            sboutlog.AppendLine("WATER PATHWAY SETTINGS")
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Surface area (m^2): " & HWaterSA.ToString)
            sboutlog.AppendLine("Volume (kg): " & HWaterVolume.ToString)
            sboutlog.AppendLine("Volume changes per year: " & HWaterVolYear.ToString)
            sboutlog.AppendLine("Fraction from contaminated source: " & HWaterFraction.ToString)
            sboutlog.AppendLine("")
        End If


        'homegrown crop

        HHomegrownCrop = xmlPathways(0)("Homegrown")("HouseholdType").InnerText
        ' The crop fractions are read unconditionally, like the other pathway inputs; FlagCrop
        ' only controls whether they are logged.
        HLeafy = CSng(Val(xmlPathways(0)("Homegrown")("Leafy").InnerText))
        HExposed = CSng(Val(xmlPathways(0)("Homegrown")("Exposed").InnerText))
        HProtected = CSng(Val(xmlPathways(0)("Homegrown")("Protected").InnerText))
        HRoot = CSng(Val(xmlPathways(0)("Homegrown")("Root").InnerText))

        If FlagCrop Then
            sboutlog.AppendLine("**********************************")
            sboutlog.AppendLine("HOMEGROWN CROP PATHWAY SETTINGS")
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Household type: " & HHomegrownCrop)
            sboutlog.AppendLine("Fraction leafy: " & HLeafy.ToString)
            sboutlog.AppendLine("Fraction exposed: " & HExposed.ToString)
            sboutlog.AppendLine("Fraction protected: " & HProtected.ToString)
            sboutlog.AppendLine("Fraction root: " & HRoot.ToString)
            sboutlog.AppendLine("")
        End If


        'fish

        FWaterSA = CSng(Val(xmlPathways(0)("Fish")("SurfaceArea").InnerText))
        FWaterVolume = CSng(Val(xmlPathways(0)("Fish")("WaterVolume").InnerText))
        FWaterVolYear = CSng(Val(xmlPathways(0)("Fish")("VolumeChangesPerYear").InnerText))
        FWaterFraction = CSng(Val(xmlPathways(0)("Fish")("FractionFromContamSource").InnerText))
        ' The fish water body has its own surface area, volume and turnover, separate from the
        ' human drinking-water values read above.
        If FlagFish Then
            sboutlog.AppendLine("**********************************")
            sboutlog.AppendLine("FISH PATHWAY SETTINGS")
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Surface area (m^2): " & FWaterSA.ToString)
            sboutlog.AppendLine("Volume (kg): " & FWaterVolume.ToString)
            sboutlog.AppendLine("Volume changes per year: " & FWaterVolYear.ToString)
            sboutlog.AppendLine("Fraction from contaminated source: " & FWaterFraction.ToString)
            sboutlog.AppendLine("")
        End If

        'beef/dairy/meat pathway
        HAnimalBD = Val(xmlPathways(0)("AnimalFractions")("HouseholdTypeBD").InnerText)
        ' These two household types are assigned straight from Val, with no CSng, unlike the
        ' fractions that follow.
        HAnimalPCE = Val(xmlPathways(0)("AnimalFractions")("HouseholdTypePCE").InnerText)
        HBeef = CSng(Val(xmlPathways(0)("AnimalFractions")("Beef").InnerText))
        HPork = CSng(Val(xmlPathways(0)("AnimalFractions")("Pork").InnerText))
        HPoultry = CSng(Val(xmlPathways(0)("AnimalFractions")("Poultry").InnerText))
        HEggs = CSng(Val(xmlPathways(0)("AnimalFractions")("Eggs").InnerText))
        HDairy = CSng(Val(xmlPathways(0)("AnimalFractions")("Dairy").InnerText))

        ' One shared water body feeds both beef and dairy, but each animal has its own
        ' contaminated-water fraction.
        BDWaterSA = CSng(Val(xmlPathways(0)("BeefDairyWater")("SurfaceArea").InnerText))
        BDWaterVolume = CSng(Val(xmlPathways(0)("BeefDairyWater")("WaterVolume").InnerText))
        BDWaterVolYear = CSng(Val(xmlPathways(0)("BeefDairyWater")("VolumeChangesPerYear").InnerText))
        BWaterFraction = CSng(Val(xmlPathways(0)("BeefDairyWater")("FractionFromContamSourceBeef").InnerText))
        DWaterFraction = CSng(Val(xmlPathways(0)("BeefDairyWater")("FractionFromContamSourceDairy").InnerText))
        ' The grazing fractions sit directly under Pathways rather than inside BeefDairyWater.
        BGrazingFraction = CSng(Val(xmlPathways(0)("BeefFractionFromGrazing").InnerText))
        DGrazingFraction = CSng(Val(xmlPathways(0)("DairyFractionFromGrazing").InnerText))
        If FlagBeef Or FlagDairy Then
            sboutlog.AppendLine("**********************************")
            sboutlog.AppendLine("BEEF & DAIRY PATHWAY SETTINGS")
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Surface area (m^2): " & BDWaterSA.ToString)
            sboutlog.AppendLine("Volume (kg): " & BDWaterVolume.ToString)
            sboutlog.AppendLine("Volume changes per year: " & BDWaterVolYear.ToString)
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Beef")
            sboutlog.AppendLine("Fraction consumed from contaminated water source: " & BWaterFraction.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated grazing: " & BGrazingFraction.ToString)
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Dairy")
            sboutlog.AppendLine("Fraction consumed from contaminated water source: " & DWaterFraction.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated grazing: " & DGrazingFraction.ToString)
            sboutlog.AppendLine("")
        End If

        'pig/chicken/egg pathway
        PCWaterSA = CSng(Val(xmlPathways(0)("PigChickenEggsWater")("SurfaceArea").InnerText))
        PCWaterVolume = CSng(Val(xmlPathways(0)("PigChickenEggsWater")("WaterVolume").InnerText))
        PCWaterVolYear = CSng(Val(xmlPathways(0)("PigChickenEggsWater")("VolumeChangesPerYear").InnerText))

        ' Pig, chicken and egg share one water body's size and turnover, each with its own
        ' contaminated-water fraction.
        PWaterFraction = CSng(Val(xmlPathways(0)("PigChickenEggsWater")("FractionFromContamSourcePig").InnerText))
        CWaterFraction = CSng(Val(xmlPathways(0)("PigChickenEggsWater")("FractionFromContamSourceChicken").InnerText))
        EWaterFraction = CSng(Val(xmlPathways(0)("PigChickenEggsWater")("FractionFromContamSourceEggs").InnerText))

        ' Each of the three animals has six feed settings read in the same order: ground, onsite
        ' feed, and then the four crop types.
        PFGround = CSng(Val(xmlPathways(0)("Pig")("FractionEatenOffGround").InnerText))
        PFOnsiteFeed = CSng(Val(xmlPathways(0)("Pig")("FractionFeedOnsiteContaminated").InnerText))
        PFLeafy = CSng(Val(xmlPathways(0)("Pig")("Leafy").InnerText))
        PFExposed = CSng(Val(xmlPathways(0)("Pig")("Exposed").InnerText))
        PFProtected = CSng(Val(xmlPathways(0)("Pig")("Protected").InnerText))
        PFRoot = CSng(Val(xmlPathways(0)("Pig")("Root").InnerText))

        CFGround = CSng(Val(xmlPathways(0)("Chicken")("FractionEatenOffGround").InnerText))
        CFOnsiteFeed = CSng(Val(xmlPathways(0)("Chicken")("FractionFeedOnsiteContaminated").InnerText))
        CFLeafy = CSng(Val(xmlPathways(0)("Chicken")("Leafy").InnerText))
        CFExposed = CSng(Val(xmlPathways(0)("Chicken")("Exposed").InnerText))
        CFProtected = CSng(Val(xmlPathways(0)("Chicken")("Protected").InnerText))
        CFRoot = CSng(Val(xmlPathways(0)("Chicken")("Root").InnerText))

        EFGround = CSng(Val(xmlPathways(0)("Egg")("FractionEatenOffGround").InnerText))
        EFOnsiteFeed = CSng(Val(xmlPathways(0)("Egg")("FractionFeedOnsiteContaminated").InnerText))
        EFLeafy = CSng(Val(xmlPathways(0)("Egg")("Leafy").InnerText))
        EFExposed = CSng(Val(xmlPathways(0)("Egg")("Exposed").InnerText))
        EFProtected = CSng(Val(xmlPathways(0)("Egg")("Protected").InnerText))
        EFRoot = CSng(Val(xmlPathways(0)("Egg")("Root").InnerText))

        ' The report lists the water fraction and the four crop fractions per animal. The ground
        ' and onsite-feed fractions read above are not printed.
        If FlagPig Or FlagChicken Or FlagEgg Then
            sboutlog.AppendLine("**********************************")
            sboutlog.AppendLine("PIG, CHICKEN, & EGG PATHWAY SETTINGS")
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Surface area (m^2): " & PCWaterSA.ToString)
            sboutlog.AppendLine("Volume (kg): " & PCWaterVolume.ToString)
            sboutlog.AppendLine("Volume changes per year: " & PCWaterVolYear.ToString)
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Pig")
            sboutlog.AppendLine("Fraction consumed from contaminated water source: " & PWaterFraction.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated leafy crop: " & PFLeafy.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated exposed crop: " & PFExposed.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated protected crop: " & PFProtected.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated root crop: " & PFRoot.ToString)
            sboutlog.AppendLine("")

            sboutlog.AppendLine("Chicken")
            sboutlog.AppendLine("Fraction consumed from contaminated water source: " & CWaterFraction.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated leafy crop: " & CFLeafy.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated exposed crop: " & CFExposed.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated protected crop: " & CFProtected.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated root crop: " & CFRoot.ToString)
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Egg")
            sboutlog.AppendLine("Fraction consumed from contaminated water source: " & EWaterFraction.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated leafy crop: " & EFLeafy.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated exposed crop: " & EFExposed.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated protected crop: " & EFProtected.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated root crop: " & EFRoot.ToString)
            sboutlog.AppendLine("")
        End If

        'Tier II settings
        If FlagTier2 Then
            ' The Tier 2 header is written in both branches so the report always has this section.
            ' Only the not-used branch appends the closing separator line.
            sboutlog.AppendLine("**********************************")
            sboutlog.AppendLine("TIER 2 SETTINGS")
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Tier2 adjustments were used in this assessment.  Please see the input file for details.")
            sboutlog.AppendLine("Tier2 - What was changed: " & Tier2WWC)
        Else
            sboutlog.AppendLine("**********************************")
            sboutlog.AppendLine("TIER 2 SETTINGS")
            sboutlog.AppendLine("Tier2 not used.")
            sboutlog.AppendLine("")
            sboutlog.AppendLine("**********************************")
            sboutlog.AppendLine("")
        End If

        'Continue with both loops
        If AMode = True Then
            ' TotalRec is filled before any AERMOD-mode routine starts. It is not set in the other
            ' mode.
            TotalRec = GetTotalNoReceptor()

            ' "All" runs cancer, chronic and acute, in that order, but not the 8-hour chronic
            ' routine. Scenario text matching no case runs nothing.
            Select Case Scenario
                Case "Cancer"
                    outlog = "Calculating cancer risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Cancer Risk... Please wait")
                    CancerCalculateRiskAERMOD()

                Case "NCChronic"
                    outlog = "Calculating chronic risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Chronic Risk... Please wait")
                    NCChronicCalculateRiskAERMOD()

                Case "NCChronic8HR"
                    outlog = "Calculating chronic 8hr risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Chronic 8Hr Risk... Please wait")
                    NCChronic8HrCalculateRiskAERMOD()

                Case "NCAcute"
                    outlog = "Calculating acute risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Acute Risk... Please wait")
                    NCAcuteCalculateRiskAERMOD()

                ' The three routines run one after another on the same globals and arrays loaded
                ' above.
                Case "All"
                    outlog = "Calculating cancer risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Cancer Risk... Please wait")
                    CancerCalculateRiskAERMOD()

                    outlog = "Calculating chronic risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Chronic Risk... Please wait")
                    NCChronicCalculateRiskAERMOD()

                    outlog = "Calculating acute risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Acute Risk... Please wait")
                    NCAcuteCalculateRiskAERMOD()
            End Select

        Else
            ' This mode uses the non-AERMOD routines with the same scenario names and the same
            ' order for "All".
            Select Case Scenario
                Case "Cancer"
                    outlog = "Calculating cancer risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Cancer Risk... Please wait")
                    CancerCalculateRisk()

                Case "NCChronic"
                    outlog = "Calculating chronic risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Chronic Risk... Please wait")
                    NCChronicCalculateRisk()

                Case "NCChronic8HR"
                    outlog = "Calculating chronic 8hr risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Chronic 8Hr Risk... Please wait")
                    NCChronic8HrCalculateRisk()

                Case "NCAcute"
                    outlog = "Calculating acute risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Acute Risk... Please wait")
                    NCAcuteCalculateRisk()

                Case "All"
                    outlog = "Calculating cancer risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Cancer Risk... Please wait")
                    CancerCalculateRisk()

                    outlog = "Calculating chronic risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Chronic Risk... Please wait")
                    NCChronicCalculateRisk()

                    outlog = "Calculating acute risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Acute Risk... Please wait")
                    NCAcuteCalculateRisk()
            End Select
        End If
        ' This line prints after the Select even when no case matched, so it also appears when no
        ' calculation ran.
        Console.WriteLine("All Risk Calculated")

    End Sub

End Module
