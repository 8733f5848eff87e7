Imports System.IO

Partial Module Main
#Region "Convert External Data - Input Files to Arrays"
    ''' <summary>
    ''' Every run goes through GetCommandLineParam, whose catch stops errors from escaping Main; a
    ''' failed run shows in the console text, the log file and an exit code of 1.
    ''' </summary>
    Public Sub Main()
        GetCommandLineParam()
    End Sub
    'Main Variables
    Dim version As String = "22118"
    ''' <summary>
    ''' This is read once when the module is first used, in the current culture's format, so the log
    ''' header shows when the run started, not when it ended.
    ''' </summary>
    Dim currdate As String = Now.ToString
    Private Err1 As Boolean = False 'Declare error marker
    ''' <summary>
    ''' The whole log is built in memory and written only at the end of GetCommandLineParam, so
    ''' nothing reaches disk if the process ends before that write.
    ''' </summary>
    Dim sboutlog As New System.Text.StringBuilder
    Dim FileInputName As String = ""

    'Diagnostic Pollutant Parameters
    Private ScenarioInfo As String 'Store information of what each scenario consists of
    Private ScenarioFAH As String 'Information about FAH method
    Dim POSTFILE8 As Boolean = False 'Post 2009 Ingestion Factors, not currently used.
    Dim POSTFILECAN As Boolean = False 'Post 2009 Ingestion Factors with Canadian North, not currently used.
    Dim UDDB As Boolean = False 'Uncertainty Database Files, not currently used.

#Region "GetCommandLineParam"
    ''' <summary>
    ''' This builds the log header, loads the one input file named on the command line, and writes
    ''' the log to OutputPath under Title.
    ''' </summary>
    Sub GetCommandLineParam()
        'If starting via the command line, this sub will run the open library file sub.
        outlog = "HARP2 - HRACalc (dated " & version & ") " & currdate & " - Output Log"
        sboutlog.AppendLine(outlog)
        sboutlog.AppendLine("")
        Dim args As String()
        'If Starting from Command Prompt
        args = System.Environment.GetCommandLineArgs()
        Try
            ' UBound equal to 1 means exactly one argument after the executable. With no argument
            ' or with several, nothing is loaded, and the log is written without success.
            If UBound(args) = 1 Then
                Dim InputFile As String = args(1)
                ' This keeps the label with a leading space, ready to add to a log line.
                FileInputName = " Input File: " & InputFile
                Console.WriteLine("READING INPUT FILE")
                LoadInputFile(InputFile)
            Else
                Console.WriteLine("No file found")
                Err1 = True
            End If
            'If HRACalc has completed, write log
            If Err1 = False Then
                outlog = "HRA ran successfully"
                sboutlog.AppendLine(outlog)
            Else
                Environment.ExitCode = 1
            End If
            ' OutputPath and Title are not set here. If they are still Nothing, VB's & treats them
            ' as empty strings, and the path becomes "\Output.txt".
            Using sw As New StreamWriter(OutputPath & "\" & Title & "Output.txt")
                ' StreamWriter(path) replaces any log of the same name instead of appending to it,
                ' so each run keeps only its own log.
                sw.Write(sboutlog.ToString)
            End Using
            'If HRACalc causes a fatal error, write log
        Catch ex As Exception
            Console.WriteLine("Error Reading Input File")
            outlog = "Error Reading Input File"
            sboutlog.AppendLine(outlog)
            sboutlog.AppendLine(ex.Message)
            Environment.ExitCode = 1
            ' This writes to the same path as the try block, so the failure log replaces an
            ' earlier log with that title. When the log itself can't be written, for example to a
            ' missing output folder, the console gets the reasons instead.
            Try
                Using sw As New StreamWriter(OutputPath & "\" & Title & "Output.txt")
                    sw.Write(sboutlog.ToString)
                End Using
            Catch logError As Exception
                Console.WriteLine(ex.Message)
                Console.WriteLine(logError.Message)
            End Try
            Exit Sub
        End Try
    End Sub
#End Region
#End Region

    'Exposure Factors and Ingestion Food Data
    Private FlagInh As Boolean
    Private FlagSoil As Boolean
    Private FlagDermal As Boolean
    Private FlagMMother As Boolean
    Private FlagWater As Boolean
    Private FlagFish As Boolean
    Private FlagCrop As Boolean
    Private FlagBeef As Boolean
    Private FlagDairy As Boolean
    Private FlagPig As Boolean
    Private FlagChicken As Boolean
    Private FlagEgg As Boolean
    Private FlagFAH3rdTrito16 As Boolean 'Flag used to turn on Third Trimester Food Ingestion Rate for age groups 1 to 2 and 2 to 16 years when ScenarioFAH is set to INTRM
    Private FlagFAH16to70 As Boolean 'Flag used to turn on Ages 16 to <70 Food Ingestion Rates when ScenarioFAH is set to INTRM (includes ages 16-18, 18-65, and 65-70).
    Private FlagHWaterHotClimate As Boolean
    Private FlagTier2 As Boolean

    'General Input Database Information
    Private RecType As String
    Private ExposureD As String 'Determination of which routes of exposure are included in calculation.
    Private Scenario As String 'Maximum Individual Risk (CANCER/NONCANCER) -or- Acute (ACUTE)
    Private DBRType1 As String 'Database type
    Private CalcMethod As String
    Private IntakePercentile As String
    Private WorkerNote As String 'Added for worker references
    Private Activity8Hr As String 'Activity Based on 8 Hour Work Day (Time)
    Private DermalClimate As String 'Dermal Climate Determination
    Private HHomegrownCrop As String 'Homegrown Crop Determination
    Private HAnimalBD As String 'Homegrown Animal Backyard
    Private HAnimalPCE As String 'Homegrown Animal Periurban Community Enclosure
    Private WorkerEF As Single 'Occupancy/Activity Factor for Workers (EF)
    Private GLCAdjFactor As Single 'Age Specific Adjustment Factor for GLC Breast Cancer
    Private Deposition As Single 'Deposition Rate (all)(cm/sec)
    Private SoilMixingRate As Single 'Soil Mixing Rate (all)(unitless)

    'Fish and Surface Water Information (applicable to database type 2,4,5)
    Private HWaterSA As Single 'Average Freshwater Surface Area used by a Person for Swimming (Adult) (cm2)
    Private HWaterVolume As Single 'Average Freshwater Volume of Water Ingested while Swimming (Adult) (L)
    Private HWaterVolYear As Single 'Average Freshwater Volume of Water Ingested per Year by an Adult Recreator (L)
    Private HWaterFraction As Single 'Fraction of Fresh Water from Contaminated Source (Water)
    Private FWaterSA As Single 'Average Freshwater Surface Area used by a Subsistence Fisher for Fishing (Adult) (cm2)
    Private FWaterVolume As Single 'Average Freshwater Volume of Water Ingested per Event by a Subsistence Fisher (Adult) (L)
    Private FWaterVolYear As Single 'Average Freshwater Volume of Water Ingested per Year by a Subsistence Fisher (Adult (L)
    Private FWaterFraction As Single 'Fraction of Fresh Water from Contaminated Source Subsistence Fisher

    'Terrestrial Food and Water Intake (applicable to database type 3)
    Private HLeafy As Single 'Adult Intake Rate of Leafy Crop or Exposed Fruit (kg/kg-day)
    Private HExposed As Single 'Adult Intake Rate of Exposed Fruit (kg/kg-day)
    Private HProtected As Single 'Adult Intake Rate of Protected Fruit (kg/kg-day)
    Private HRoot As Single 'Adult Intake Rate of Root Crop (kg/kg-day)
    Private HBeef As Single 'Adult Intake Rate of Beef (kg/kg-day)
    Private HPork As Single 'Adult Intake Rate of Pork (kg/kg-day)
    Private HPoultry As Single 'Adult Intake Rate of Poultry (kg/kg-day)
    Private HEggs As Single 'Adult Intake Rate of Eggs (kg/kg-day)
    Private HDairy As Single 'Adult Intake Rate of Dairy Products (kg/kg-day)
    Private BDWaterSA As Single 'Backyard Surface Area for Freshwater (Child (cm2))
    Private BDWaterVolume As Single 'Backyard Freshwater Volume Ingested per Event (Child) (L)
    Private BDWaterVolYear As Single 'Backyard Freshwater Volume Ingested per Year (Child) (L)
    Private BWaterFraction As Single 'Fraction of Backyard Water from Contaminated Source(Child)
    Private DWaterFraction As Single 'Fraction of Drinking Water from Contaminated Source (Adult)
    Private BGrazingFraction As Single 'Fraction of Food from Backyard from Source (Child)
    Private DGrazingFraction As Single 'Fraction of Food from Backyard from Source (Adult)
    Private PCWaterSA As Single 'Surface Area for Freshwater Exposure (Child) (cm2)
    Private PCWaterVolume As Single 'Freshwater Volume Ingested per Event (Child) (cm2)
    Private PCWaterVolYear As Single 'Freshwater Volume Ingested per Year (Child) (cm2)
    Private PWaterFraction As Single 'Periurban Community Fraction of Water from Contaminated Source(Child)
    Private CWaterFraction As Single 'Commercial Fraction of Water from Contaminated Source(Child)
    Private EWaterFraction As Single 'Enclosure Fraction of Water from Contaminated Source(Child)
    Private PFGround As Single 'Periurban Soil Fraction from Source (Child)
    Private PFOnsiteFeed As Single 'Periurban Fraction of Onsite Feed from Contaminated Source (Child)
    Private PFLeafy As Single 'Periurban Leafy/Exposed Fruit Fraction from Source (Child)
    Private PFExposed As Single 'Periurban Exposed Fruit Fraction from Source (Child)
    Private PFProtected As Single 'Periurban Protected Fruit Fraction from Source (Child)
    Private PFRoot As Single 'Periurban Root Crop Fraction from Source (Child)
    Private CFGround As Single 'Commercial Soil Fraction from Source (Child)
    Private CFOnsiteFeed As Single 'Commercial Fraction of Onsite Feed from Contaminated Source (Child)
    Private CFLeafy As Single 'Commercial Leafy/Exposed Fruit Fraction from Source (Child)
    Private CFExposed As Single 'Commercial Exposed Fruit Fraction from Source (Child)
    Private CFProtected As Single 'Commercial Protected Fruit Fraction from Source (Child)
    Private CFRoot As Single 'Commercial Root Crop Fraction from Source (Child)
    Private EFGround As Single 'Enclosure Soil Fraction from Source (Child)
    Private EFOnsiteFeed As Single 'Enclosure Fraction of Onsite Feed from Contaminated Source (Child)
    Private EFLeafy As Single 'Enclosure Leafy/Exposed Fruit Fraction from Source (Child)
    Private EFExposed As Single 'Enclosure Exposed Fruit Fraction from Source (Child)
    Private EFProtected As Single 'Enclosure Protected Fruit Fraction from Source (Child)
    Private EFRoot As Single 'Enclosure Root Crop Fraction from Source (Child)

    Private PollutantList As String 'Contains a list of analyzed pollutants
    Private PathwayRec As String 'Contains a list of exposure pathways for all pollutants
    Private AMode As Boolean 'Determined whether the "A" criterion pertains to a date before or after 7/1/1997
    'Arrays and GLC Process File Reading
    Private rectArrayPathway(,) As String 'Initiate the array that will hold the pathway list
    Private outlog As String

    ''' <summary>
    ''' Sets the [Global].ged values: the years of exposure that fall in each age bin. A negative
    ''' StartAge adds the third trimester (0.25 years); the 2-9 and 16-30 bins are used when the
    ''' exposure ends by age 9 and 30, the 2-16 and 16-70 bins otherwise.
    ''' </summary>
    Public Sub EDBinDistributions(StartAge As Single, ExposureDuration As Single)
        Dim a As Single = Math.Max(StartAge, 0)
        Dim e As Single = a + ExposureDuration
        ged3rdTrimester = If(StartAge < 0, 0.25, 0)
        ged0to2 = Overlap(a, e, 0, 2)
        ged2to9 = If(e <= 9, Overlap(a, e, 2, 9), 0)
        ged2to16 = If(e <= 9, 0, Overlap(a, e, 2, 16))
        ged16to30 = If(e <= 30, Overlap(a, e, 16, 30), 0)
        ged16to70 = If(e <= 30, 0, Overlap(a, e, 16, 70))
    End Sub

    'Length of the overlap of [a, e) with [low, high)
    Private Function Overlap(a As Single, e As Single, low As Single, high As Single) As Single
        Return Math.Max(0, Math.Min(e, high) - Math.Max(a, low))
    End Function

    ''' <summary>
    ''' Key order of the Derived ranking lists: ascending, with a key equal to one already in the
    ''' list placed next to it, so two pathways with the same dose or risk are both ranked instead
    ''' of making Add throw.
    ''' </summary>
    Private ReadOnly RankOrder As IComparer = Comparer(Of Object).Create(Function(x, y) If(Comparer.Default.Compare(x, y) < 0, -1, 1))

    ''' <summary>
    ''' Counts the receptor records, the lines not starting with "*", in the first pollutant's plot
    ''' file.
    ''' </summary>
    Public Function GetTotalNoReceptor() As Long
        Dim count As Long = 0
        For Each line As String In File.ReadLines(rectArrayGLCs(0, 0))
            If Left(line, 1) <> "*" Then count = count + 1
        Next
        Return count
    End Function

End Module
