' Turns pollutant concentrations at receptors into acute non-cancer hazard indices (HIs) and
' writes them as CSV reports. Each HI is the concentration divided by the pollutant's acute REL,
' and it is placed only in the health-endpoint columns flagged for that pollutant.
' NCAcuteCalculateRiskAERMOD reads one fixed-width file per pollutant, writes a detail row per
' receptor and pollutant, and sums the HIs per receptor in memory for a summary file with a MAXHI
' column. It can also append those summaries to a shared by-source file. NCAcuteCalculateRisk
' reads a single comma-delimited list and writes only detail rows, pairing its k-th record with
' pollutant row k+2. Both rely on module state (paths, title, pollutant table, counts) being
' filled before they are called.
Imports System
Imports System.IO


Partial Module Main
#Region "  Declarations "

    ''' <summary>
    ''' Directory that holds every output CSV; file names are joined to it with a backslash.
    ''' </summary>
    Dim OutputPath As String
    ''' <summary>
    ''' Prefix put in front of each output file name, e.g. Title "Run" gives RunNCAcuteRisk.csv.
    ''' </summary>
    Dim Title As String

    ''' <summary>
    ''' Pollutant table used by both methods: pollutant rows start at index 2. Column 0 is the ID, 1
    ''' the abbreviation, 5 the acute REL and 9 through 22 the endpoint flags in header order (CV to
    ''' GENERAL). The list-based path also reads column 77.
    ''' </summary>
    Dim rectArrayPol(,) As String
    ''' <summary>
    ''' Column 1 of row j holds the path of the concentration file for pollutant j in the AERMOD
    ''' path.
    ''' </summary>
    Dim rectArrayGLCs(,) As String

    ''' <summary>
    ''' Receptor count; sizes RiskArray and bounds the summary loop, so no concentration file may
    ''' list more receptors than this.
    ''' </summary>
    Dim TotalRec As Long
    ''' <summary>
    ''' Appended to "NonCancerAcute" to form the SCENARIO column value.
    ''' </summary>
    Dim ScenarioUD As String

    ''' <summary>
    ''' Path of the comma-delimited concentration list read by NCAcuteCalculateRisk.
    ''' </summary>
    Dim GLCList As String
#End Region

    ''' <summary>
    ''' Makes one pass over every pollutant's concentration file. It writes the detail rows as it
    ''' goes and builds a per-receptor sum in RiskArray. After all files are read, it writes the
    ''' summary rows from that array. Receptors are matched across files only by their position, so
    ''' each file must list receptors in the same order.
    ''' </summary>
    Public Sub NCAcuteCalculateRiskAERMOD()

        '**************************************************************************
        ' Name:        NCAcuteCalculateRiskAERMOD
        '
        ' Task:        Write all the Receptor - Polluant combination output values to the single output csv file.
        '              This version is used for AERMOD input which includes X and Y coordinate on the source input file.
        '
        ' Purpose:     For each Receptor - Polluant combination in the concentration files
        '              calculate the appropriate Hazard Index 
        '              by dividing the concentration by the appropriate factor.
        '
        ' Parameters: None
        '
        '    Date     Reason
        ' 11/ 3/2015  Add code to get X and Y coordinates and write them to the GLC file NCAcuteRisk.csv.
        '**************************************************************************

        'DECLARATIONS

        'Write out all the Receptor - Polluant combination output values to the single output csv file.

        Dim n As Integer = 0 'Receptor - Polluant combination output file record counter
        Dim writestring As String
        Dim Comma As String
        Dim SummaryHeader As String
        Dim OutputFileName As String

        ' Names the file per source when a single source is run, e.g. SrcName "S1" and Title "Run"
        ' give OutputPath\S1.RunNCAcuteRisk.csv. With "All" there is no source prefix.
        If SrcName <> "All" Then
            OutputFileName = OutputPath + "\" + SrcName + "." + Title + "NCAcuteRisk.csv"
        Else
            OutputFileName = OutputPath + "\" + Title + "NCAcuteRisk.csv"
        End If

        ' A StreamWriter built from a path replaces any existing file of that name.
        Dim SWTargetFile As New System.IO.StreamWriter(OutputFileName)
        Comma = ","

        ' Header lines start with "*", the same marker the reader below treats as a header in the
        ' concentration files.
        SummaryHeader = "*HARP - HRACalc v" + version + " " + currdate + " - Acute Risk -" + FileInputName
        SWTargetFile.WriteLine(SummaryHeader)

        SummaryHeader = "REC,GRP,NETID,X,Y,CONC,POLID,POLABBREV,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL"
        SWTargetFile.WriteLine(SummaryHeader)

        ' Untyped, so each element is Object; rows are receptors 1..TotalRec at index n-1. Columns
        ' 0-5 hold identity text and 6-19 hold the running HI sums for the 14 endpoints. Elements
        ' start as Nothing, which the first late-bound addition treats as zero.
        Dim RiskArray(TotalRec - 1, 19) 'Receptor - Polluant combination output array of HIs
        Dim PollName As String
        Dim PlotLine As String
        Dim firstChar As String
        Dim NETID As String
        Dim GRP As String
        Dim x As Double
        Dim y As Double

        'array definitions
        Dim j As Integer

        Dim concarr As TOHQinh

        Dim buildStr As String

        Dim HIResults As TOHIs

        Dim concval As Double
        Dim AcuteREL As Single

        ' InnerText is a string, converted implicitly to the pollutant count; pollutant j uses
        ' table row j+2.
        For j = 0 To xmlPollutantNum(0).InnerText - 1

            'Open concentration file for read
            Dim SRGLCFile As StreamReader
            ' Each pollutant has its own file; it is closed after its last line before the next
            ' one opens.
            SRGLCFile = New StreamReader(rectArrayGLCs(j, 1))

            'Read first concentration record
            Do While SRGLCFile.Peek() >= 0 'loop through concentration file

                buildStr = ""
                PlotLine = SRGLCFile.ReadLine
                firstChar = Left(PlotLine, 1)
                ' A header line restarts receptor numbering, so the first data line after it is
                ' receptor 1 and maps to RiskArray row 0 in every file.
                If firstChar = "*" Then
                    n = 0
                End If

                If firstChar <> "*" Then
                    n = n + 1 'increment Receptor - Polluant combination record counter
                    ' Fixed-width fields, with Mid counting from 1: X is chars 1-14, Y 15-28,
                    ' concentration 29-42, NETID 80-87 and GRP 100-107. Implicit String-to-Double
                    ' conversion throws on a non-numeric field. The detail prefix then adds the
                    ' receptor number, IDs, coordinates, concentration, pollutant ID and quoted
                    ' abbreviation.
                    concval = Mid(PlotLine, 29, 14)
                    NETID = RTrim(Mid(PlotLine, 80, 8))
                    x = Left(PlotLine, 14)
                    y = Mid(PlotLine, 15, 14)
                    GRP = RTrim(Mid(PlotLine, 100, 8))

                    'concatinate common part of Receptor - Polluant combination output records 
                    buildStr = n.ToString & Comma & NETID & Comma & GRP & Comma & x.ToString & Comma & y.ToString & Comma & concval.ToString & Comma & rectArrayPol(j + 2, 0).ToString & Comma & """" & rectArrayPol(j + 2, 1).ToString & """" & Comma

                    ' concarr is reused for every record and pollutant, so all flags are cleared
                    ' first; otherwise a flag from the previous pollutant would carry over.
                    concarr.CV = False
                    concarr.CNS = False
                    concarr.IMMUN = False
                    concarr.KIDNEY = False
                    concarr.GILV = False
                    concarr.REPRODEVEL = False
                    concarr.RESP = False
                    concarr.SKIN = False
                    concarr.EYE = False
                    concarr.BONETEETH = False
                    concarr.ENDO = False
                    concarr.BLOOD = False
                    concarr.ODOR = False
                    concarr.GENERAL = False

                    ' Each table cell is a string converted to Boolean, so text such as "True" or
                    ' a nonzero number turns the endpoint on. Text that is neither throws.
                    If rectArrayPol(j + 2, 9) Then
                        concarr.CV = True
                    End If
                    If rectArrayPol(j + 2, 10) Then
                        concarr.CNS = True
                    End If
                    If rectArrayPol(j + 2, 11) Then
                        concarr.IMMUN = True
                    End If
                    If rectArrayPol(j + 2, 12) Then
                        concarr.KIDNEY = True
                    End If
                    If rectArrayPol(j + 2, 13) Then
                        concarr.GILV = True
                    End If
                    If rectArrayPol(j + 2, 14) Then
                        concarr.REPRODEVEL = True
                    End If
                    If rectArrayPol(j + 2, 15) Then
                        concarr.RESP = True
                    End If
                    If rectArrayPol(j + 2, 16) Then
                        concarr.SKIN = True
                    End If
                    If rectArrayPol(j + 2, 17) Then
                        concarr.EYE = True
                    End If
                    If rectArrayPol(j + 2, 18) Then
                        concarr.BONETEETH = True
                    End If
                    If rectArrayPol(j + 2, 19) Then
                        concarr.ENDO = True
                    End If
                    If rectArrayPol(j + 2, 20) Then
                        concarr.BLOOD = True
                    End If
                    If rectArrayPol(j + 2, 21) Then
                        concarr.ODOR = True
                    End If
                    If rectArrayPol(j + 2, 22) Then
                        concarr.GENERAL = True
                    End If

                    'reinitialize variables
                    HIResults.CV = 0
                    ' Cleared so that unflagged endpoints are written as 0 rather than keeping the
                    ' previous record's HI.
                    HIResults.CNS = 0
                    HIResults.IMMUN = 0
                    HIResults.KIDNEY = 0
                    HIResults.GILV = 0
                    HIResults.REPRODEVEL = 0
                    HIResults.RESP = 0
                    HIResults.SKIN = 0
                    HIResults.EYE = 0
                    HIResults.BONETEETH = 0
                    HIResults.ENDO = 0
                    HIResults.BLOOD = 0
                    HIResults.ODOR = 0
                    HIResults.GENERAL = 0

                    'calculate all 14 systemic effects for each Receptor - Polluant combination:

                    AcuteREL = Val(rectArrayPol(j + 2, 5))
                    ' Val reads the leading number of column 5 and gives 0 for blank text. Every
                    ' flagged endpoint gets the same ratio; e.g. concentration 2.0 with REL 4.0
                    ' gives 0.5 in each flagged column.
                    If concarr.CV Then
                        HIResults.CV = concval / AcuteREL
                    End If
                    If concarr.CNS Then
                        HIResults.CNS = concval / AcuteREL
                    End If
                    If concarr.IMMUN Then
                        HIResults.IMMUN = concval / AcuteREL
                    End If
                    If concarr.KIDNEY Then
                        HIResults.KIDNEY = concval / AcuteREL
                    End If
                    If concarr.GILV Then
                        HIResults.GILV = concval / AcuteREL
                    End If
                    If concarr.REPRODEVEL Then
                        HIResults.REPRODEVEL = concval / AcuteREL
                    End If
                    If concarr.RESP Then
                        HIResults.RESP = concval / AcuteREL
                    End If
                    If concarr.SKIN Then
                        HIResults.SKIN = concval / AcuteREL
                    End If
                    If concarr.EYE Then
                        HIResults.EYE = concval / AcuteREL
                    End If
                    If concarr.BONETEETH Then
                        HIResults.BONETEETH = concval / AcuteREL
                    End If
                    If concarr.ENDO Then
                        HIResults.ENDO = concval / AcuteREL
                    End If
                    If concarr.BLOOD Then
                        HIResults.BLOOD = concval / AcuteREL
                    End If
                    If concarr.ODOR Then
                        HIResults.ODOR = concval / AcuteREL
                    End If
                    If concarr.GENERAL Then
                        HIResults.GENERAL = concval / AcuteREL
                    End If

                    'append Receptor - Polluant combination output values to end of BuildStr
                    PollName = "NonCancerAcute" + ScenarioUD
                    ' The SCENARIO column holds the scenario label, not the pollutant; the
                    ' pollutant is already in POLID and POLABBREV.
                    writestring = buildStr + PollName + Comma

                    ' Scientific format with at least one decimal, e.g. 0.5 becomes "5.0e-01" and
                    ' 0 becomes "0.0e+00".
                    writestring = writestring + Format(HIResults.CV, "0.0###e+00").ToString & Comma & Format(HIResults.CNS, "0.0###e+00").ToString & Comma & Format(HIResults.IMMUN, "0.0###e+00").ToString & Comma & Format(HIResults.KIDNEY, "0.0###e+00").ToString & Comma
                    writestring = writestring + Format(HIResults.GILV, "0.0###e+00").ToString & Comma & Format(HIResults.REPRODEVEL, "0.0###e+00").ToString & Comma & Format(HIResults.RESP, "0.0###e+00").ToString & Comma
                    writestring = writestring + Format(HIResults.SKIN, "0.0###e+00").ToString & Comma & Format(HIResults.EYE, "0.0###e+00").ToString & Comma & Format(HIResults.BONETEETH, "0.0###e+00").ToString & Comma
                    writestring = writestring + Format(HIResults.ENDO, "0.0###e+00").ToString & Comma & Format(HIResults.BLOOD, "0.0###e+00").ToString & Comma & Format(HIResults.ODOR, "0.0###e+00").ToString & Comma & Format(HIResults.GENERAL, "0.0###e+00").ToString

                    ' RecInd -1 writes every receptor; any other value writes only the receptor
                    ' with that 1-based number in each file. The summing below still runs for all
                    ' receptors.
                    If RecInd = -1 Then
                        SWTargetFile.WriteLine(writestring)
                    Else
                        If RecInd = n Then
                            SWTargetFile.WriteLine(writestring)
                        End If
                    End If

                    'Create array to sum same receptor
                    RiskArray(n - 1, 0) = n.ToString
                    ' The identity columns are rewritten with the same values for each pollutant.
                    ' An n greater than TotalRec throws IndexOutOfRangeException.
                    RiskArray(n - 1, 1) = NETID
                    RiskArray(n - 1, 2) = GRP
                    RiskArray(n - 1, 3) = x.ToString
                    RiskArray(n - 1, 4) = y.ToString
                    RiskArray(n - 1, 5) = PollName

                    ' Sums across pollutants, e.g. receptor 3 with CV 0.5 from one pollutant and
                    ' 0.25 from another ends with 0.75.
                    RiskArray(n - 1, 6) = RiskArray(n - 1, 6) + HIResults.CV
                    RiskArray(n - 1, 7) = RiskArray(n - 1, 7) + HIResults.CNS
                    RiskArray(n - 1, 8) = RiskArray(n - 1, 8) + HIResults.IMMUN
                    RiskArray(n - 1, 9) = RiskArray(n - 1, 9) + HIResults.KIDNEY
                    RiskArray(n - 1, 10) = RiskArray(n - 1, 10) + HIResults.GILV
                    RiskArray(n - 1, 11) = RiskArray(n - 1, 11) + HIResults.REPRODEVEL
                    RiskArray(n - 1, 12) = RiskArray(n - 1, 12) + HIResults.RESP
                    RiskArray(n - 1, 13) = RiskArray(n - 1, 13) + HIResults.SKIN
                    RiskArray(n - 1, 14) = RiskArray(n - 1, 14) + HIResults.EYE
                    RiskArray(n - 1, 15) = RiskArray(n - 1, 15) + HIResults.BONETEETH
                    RiskArray(n - 1, 16) = RiskArray(n - 1, 16) + HIResults.ENDO
                    RiskArray(n - 1, 17) = RiskArray(n - 1, 17) + HIResults.BLOOD
                    RiskArray(n - 1, 18) = RiskArray(n - 1, 18) + HIResults.ODOR
                    RiskArray(n - 1, 19) = RiskArray(n - 1, 19) + HIResults.GENERAL
                End If

            Loop
            SRGLCFile.Close()

        Next j

        ' The detail file is complete here; the summary pass uses only RiskArray and reads no
        ' files.
        SWTargetFile.Close()

        'New code to replicate SortBy section for each receptor summary to file
        If SrcName <> "All" Then
            ' Same per-source naming rule as the detail file, with the SumByRec suffix.
            OutputFileName = OutputPath + "\" + SrcName + "." + Title + "NCAcuteRiskSumByRec.csv"
        Else
            OutputFileName = OutputPath + "\" + Title + "NCAcuteRiskSumByRec.csv"
        End If

        Dim SWTargetFilebyRec As New System.IO.StreamWriter(OutputFileName)
        ' Shared across runs: the name carries no source prefix, and when TAppend is True each run
        ' adds its rows to the existing file.
        Dim SWTargetFilebyRecSrc As New System.IO.StreamWriter(OutputPath + "\" + Title + "NCAcuteRiskSumByRecBySrc.csv", TAppend)
        Comma = ","

        SummaryHeader = "*HARP - HRACalc v" + version + " " + currdate + " - Acute Risk -" + FileInputName
        SWTargetFilebyRec.WriteLine(SummaryHeader)

        SummaryHeader = "REC,GRP,NETID,X,Y,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL,MAXHI"
        SWTargetFilebyRec.WriteLine(SummaryHeader)
        ' The by-source headers are written only when the file starts fresh and a single source is
        ' run, so appended runs don't repeat them.
        If TAppend = False Then
            SummaryHeader = "*HARP - HRACalc v" + version + " " + currdate + " - Acute Risk by Receptor and Source -" + FileInputName
            If SrcName <> "All" Then
                SWTargetFilebyRecSrc.WriteLine(SummaryHeader)
            End If

            SummaryHeader = "SRC,REC,GRP,NETID,X,Y,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL,MAXHI"
            If SrcName <> "All" Then
                SWTargetFilebyRecSrc.WriteLine(SummaryHeader)
            End If
        End If

        'Loop over each record in summary array
        For IndexNum As Integer = 0 To TotalRec - 1
            ' One row per receptor slot, 0 to TotalRec-1, including slots that no concentration
            ' line filled.
            writestring = RiskArray(IndexNum, 0) & Comma
            writestring = writestring + RiskArray(IndexNum, 1) & Comma
            writestring = writestring + RiskArray(IndexNum, 2) & Comma
            writestring = writestring + RiskArray(IndexNum, 3) & Comma
            writestring = writestring + RiskArray(IndexNum, 4) & Comma
            writestring = writestring + RiskArray(IndexNum, 5) & Comma
            writestring = writestring + Format(RiskArray(IndexNum, 6), "0.0###e+00").ToString & Comma
            writestring = writestring + Format(RiskArray(IndexNum, 7), "0.0###e+00").ToString & Comma
            writestring = writestring + Format(RiskArray(IndexNum, 8), "0.0###e+00").ToString & Comma
            writestring = writestring + Format(RiskArray(IndexNum, 9), "0.0###e+00").ToString & Comma
            writestring = writestring + Format(RiskArray(IndexNum, 10), "0.0###e+00").ToString & Comma
            writestring = writestring + Format(RiskArray(IndexNum, 11), "0.0###e+00").ToString & Comma
            writestring = writestring + Format(RiskArray(IndexNum, 12), "0.0###e+00").ToString & Comma
            writestring = writestring + Format(RiskArray(IndexNum, 13), "0.0###e+00").ToString & Comma
            writestring = writestring + Format(RiskArray(IndexNum, 14), "0.0###e+00").ToString & Comma
            writestring = writestring + Format(RiskArray(IndexNum, 15), "0.0###e+00").ToString & Comma
            writestring = writestring + Format(RiskArray(IndexNum, 16), "0.0###e+00").ToString & Comma
            writestring = writestring + Format(RiskArray(IndexNum, 17), "0.0###e+00").ToString & Comma
            writestring = writestring + Format(RiskArray(IndexNum, 18), "0.0###e+00").ToString & Comma
            writestring = writestring + Format(RiskArray(IndexNum, 19), "0.0###e+00").ToString & Comma

            'Sets HI value to the max value
            Dim HI As Double = RiskArray(IndexNum, 6)
            ' MAXHI is the largest of the 14 endpoint sums. E.g. CV 0.5, RESP 1.2 and the others 0
            ' give 1.2; if all are 0 it stays 0.
            If HI < RiskArray(IndexNum, 7) Then
                HI = RiskArray(IndexNum, 7)
            End If
            If HI < RiskArray(IndexNum, 8) Then
                HI = RiskArray(IndexNum, 8)
            End If
            If HI < RiskArray(IndexNum, 9) Then
                HI = RiskArray(IndexNum, 9)
            End If
            If HI < RiskArray(IndexNum, 10) Then
                HI = RiskArray(IndexNum, 10)
            End If
            If HI < RiskArray(IndexNum, 11) Then
                HI = RiskArray(IndexNum, 11)
            End If
            If HI < RiskArray(IndexNum, 12) Then
                HI = RiskArray(IndexNum, 12)
            End If
            If HI < RiskArray(IndexNum, 13) Then
                HI = RiskArray(IndexNum, 13)
            End If
            If HI < RiskArray(IndexNum, 14) Then
                HI = RiskArray(IndexNum, 14)
            End If
            If HI < RiskArray(IndexNum, 15) Then
                HI = RiskArray(IndexNum, 15)
            End If
            If HI < RiskArray(IndexNum, 16) Then
                HI = RiskArray(IndexNum, 16)
            End If
            If HI < RiskArray(IndexNum, 17) Then
                HI = RiskArray(IndexNum, 17)
            End If
            If HI < RiskArray(IndexNum, 18) Then
                HI = RiskArray(IndexNum, 18)
            End If
            If HI < RiskArray(IndexNum, 19) Then
                HI = RiskArray(IndexNum, 19)
            End If

            ' MAXHI is the last column and has no trailing comma.
            writestring = writestring + Format(HI, "0.0###e+00").ToString
            ' Same receptor filter as the detail file, but rows are 0-based here, so row IndexNum
            ' matches receptor IndexNum+1.
            If RecInd = -1 Then
                'write results
                SWTargetFilebyRec.WriteLine(writestring)
                If SrcName <> "All" Then
                    ' The by-source row is the summary row with the source name as its first
                    ' column.
                    SWTargetFilebyRecSrc.WriteLine(SrcName + Comma + writestring)
                End If
            Else
                If RecInd = IndexNum + 1 Then
                    'write results
                    SWTargetFilebyRec.WriteLine(writestring)
                    If SrcName <> "All" Then
                        SWTargetFilebyRecSrc.WriteLine(SrcName + Comma + writestring)
                    End If

                End If
            End If
        Next

        SWTargetFilebyRec.Close()
        SWTargetFilebyRecSrc.Close()

        ' These messages use the names without the source prefix.
        sboutlog.AppendLine("Acute risk breakdown by pollutant and receptor saved to: " + OutputPath + "\" + Title + "NCAcuteRisk.csv")
        sboutlog.AppendLine("Acute risk total by receptor saved to: " + OutputPath + "\" + Title + "NCAcuteRiskSumByRec.csv")
        If SrcName <> "All" Then
            sboutlog.AppendLine("Acute risk total by receptor and source saved to: " + OutputPath + "\" + Title + "NCAcuteRiskSumByRecBySrc.csv")
        Else
            ' For the combined run the by-source file gets no rows, and the file is deleted,
            ' including any content appended earlier.
            System.IO.File.Delete(OutputPath + "\" + Title + "NCAcuteRiskSumByRecBySrc.csv")
        End If
        Console.WriteLine("Writing acute results to file")

    End Sub

    ''' <summary>
    ''' Reads GLCList as comma-delimited records and writes one detail row per record. It writes no
    ''' per-receptor summary and applies no receptor filter. Record k is paired with pollutant row
    ''' k+2, so the list must follow the pollutant table's order.
    ''' </summary>
    Public Sub NCAcuteCalculateRisk()

    '**************************************************************************
    ' Name:        NCAcuteCalculateRisk
    '
    ' Task:        Write all the Receptor - Polluant combination output values to the single output csv file.
    '              This version is used for non AERMOD input.
    '
    ' Purpose:     For each Receptor - Polluant combination in the concentration files
    '              calculate the appropriate Hazard Index 
    '              by dividing the concentration by the appropriate factor.
    '
    ' Parameters: None
    '**************************************************************************

    'DECLARATIONS

        'Write out all the Receptor - Polluant combination output values to the single output csv file.

        Dim n As Integer = 0 'Receptor - Polluant combination output file record counter

        Dim writestring As String
        Dim Comma As String
        Dim SummaryHeader As String
        ' Fixed name, overwritten on each call; no source prefix is applied here.
        Dim SWTargetFile As New System.IO.StreamWriter(OutputPath + "\" + Title + "NCAcuteRisk.csv")
        Comma = ","

        SummaryHeader = "*HARP - HRACalc v" + version + " " + currdate + " - Acute Risk -" + FileInputName
        SWTargetFile.WriteLine(SummaryHeader)

        SummaryHeader = "INDEX,GRP1,GRP2,POLID,POLABBREV,CONC,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL"
        SWTargetFile.WriteLine(SummaryHeader)

    'Open concentration file for read
        Dim oReader As Microsoft.VisualBasic.FileIO.TextFieldParser
        ' The parser opens the file here, before the Try, so a missing file throws before the
        ' output file's cleanup is set up.
        oReader = New Microsoft.VisualBasic.FileIO.TextFieldParser(GLCList)

        Dim fields() As String
        Dim concarr As TOHQinh

        Dim HIResults As TOHIs

        Dim concval As Double
        Dim AcuteREL As Single
        Dim buildStr As String

        Try

            ' The fields are comma-split; the parser's default handling of quoted fields still
            ' applies.
            oReader.TextFieldType = FileIO.FieldType.Delimited
            oReader.Delimiters = New String() {","}
            While Not oReader.EndOfData

                'read concentration record
                buildStr = ""

                ' Fields 0-4 are copied, with field 4 re-wrapped in quotes, and field 6 is the
                ' concentration; field 5 is not used. A record with fewer than seven fields throws
                ' IndexOutOfRangeException. The CONC column shows the unscaled value.
                fields = oReader.ReadFields
                'concatinate common part of Receptor - Polluant combination output records 
                buildStr = fields(0).ToString & Comma & fields(1).ToString & Comma & fields(2).ToString & _
                    Comma & fields(3).ToString & Comma & Chr(34) & fields(4).ToString & Chr(34) & Comma & Val(fields(6)).ToString & Comma
                ' The concentration is scaled by column 77 of the matching pollutant row before
                ' the HI is taken; e.g. 2.0 × 0.5 = 1.0. A blank factor gives 0 through Val and so
                ' an HI of 0.
                concval = Val(fields(6)) * Val(rectArrayPol(n + 2, 77))
                ' Cleared per record because the structure is reused and each record can belong to
                ' a different pollutant.
                concarr.CV = False
                concarr.CNS = False
                concarr.IMMUN = False
                concarr.KIDNEY = False
                concarr.GILV = False
                concarr.REPRODEVEL = False
                concarr.RESP = False
                concarr.SKIN = False
                concarr.EYE = False
                concarr.BONETEETH = False
                concarr.ENDO = False
                concarr.BLOOD = False
                concarr.ODOR = False
                concarr.GENERAL = False

                ' Each flag cell is converted to Boolean as in the AERMOD path; text that is not
                ' Boolean or numeric throws.
                If rectArrayPol(n + 2, 9) Then
                    concarr.CV = True
                End If
                If rectArrayPol(n + 2, 10) Then
                    concarr.CNS = True
                End If
                If rectArrayPol(n + 2, 11) Then
                    concarr.IMMUN = True
                End If
                If rectArrayPol(n + 2, 12) Then
                    concarr.KIDNEY = True
                End If
                If rectArrayPol(n + 2, 13) Then
                    concarr.GILV = True
                End If
                If rectArrayPol(n + 2, 14) Then
                    concarr.REPRODEVEL = True
                End If
                If rectArrayPol(n + 2, 15) Then
                    concarr.RESP = True
                End If
                If rectArrayPol(n + 2, 16) Then
                    concarr.SKIN = True
                End If
                If rectArrayPol(n + 2, 17) Then
                    concarr.EYE = True
                End If
                If rectArrayPol(n + 2, 18) Then
                    concarr.BONETEETH = True
                End If
                If rectArrayPol(n + 2, 19) Then
                    concarr.ENDO = True
                End If
                If rectArrayPol(n + 2, 20) Then
                    concarr.BLOOD = True
                End If
                If rectArrayPol(n + 2, 21) Then
                    concarr.ODOR = True
                End If
                If rectArrayPol(n + 2, 22) Then
                    concarr.GENERAL = True
                End If

                'reinitialize variables
                HIResults.CV = 0
                ' Zeroed so that unflagged endpoints print 0 for this record.
                HIResults.CNS = 0
                HIResults.IMMUN = 0
                HIResults.KIDNEY = 0
                HIResults.GILV = 0
                HIResults.REPRODEVEL = 0
                HIResults.RESP = 0
                HIResults.SKIN = 0
                HIResults.EYE = 0
                HIResults.BONETEETH = 0
                HIResults.ENDO = 0
                HIResults.BLOOD = 0
                HIResults.ODOR = 0
                HIResults.GENERAL = 0

                'calculate all 14 systemic effects for each Receptor - Polluant combination:

                AcuteREL = Val(rectArrayPol(n + 2, 5))
                ' Val returns 0 for a blank REL. Each flagged endpoint gets the same ratio, e.g.
                ' scaled concentration 1.0 with REL 4.0 gives 0.25.
                If concarr.CV Then
                    HIResults.CV = concval / AcuteREL
                End If
                If concarr.CNS Then
                    HIResults.CNS = concval / AcuteREL
                End If
                If concarr.IMMUN Then
                    HIResults.IMMUN = concval / AcuteREL
                End If
                If concarr.KIDNEY Then
                    HIResults.KIDNEY = concval / AcuteREL
                End If
                If concarr.GILV Then
                    HIResults.GILV = concval / AcuteREL
                End If
                If concarr.REPRODEVEL Then
                    HIResults.REPRODEVEL = concval / AcuteREL
                End If
                If concarr.RESP Then
                    HIResults.RESP = concval / AcuteREL
                End If
                If concarr.SKIN Then
                    HIResults.SKIN = concval / AcuteREL
                End If
                If concarr.EYE Then
                    HIResults.EYE = concval / AcuteREL
                End If
                If concarr.BONETEETH Then
                    HIResults.BONETEETH = concval / AcuteREL
                End If
                If concarr.ENDO Then
                    HIResults.ENDO = concval / AcuteREL
                End If
                If concarr.BLOOD Then
                    HIResults.BLOOD = concval / AcuteREL
                End If
                If concarr.ODOR Then
                    HIResults.ODOR = concval / AcuteREL
                End If
                If concarr.GENERAL Then
                    HIResults.GENERAL = concval / AcuteREL
                End If
                'append Receptor - Polluant combination output values to end of BuildStr
                Dim PollName As String = "NonCancerAcute" + ScenarioUD
                ' As in the AERMOD path, this column carries the scenario label.
                writestring = buildStr + PollName + Comma
                writestring = writestring + Format(HIResults.CV, "0.0###e+00").ToString & Comma & Format(HIResults.CNS, "0.0###e+00").ToString & Comma & Format(HIResults.IMMUN, "0.0###e+00").ToString & Comma & Format(HIResults.KIDNEY, "0.0###e+00").ToString & Comma
                writestring = writestring + Format(HIResults.GILV, "0.0###e+00").ToString & Comma & Format(HIResults.REPRODEVEL, "0.0###e+00").ToString & Comma & Format(HIResults.RESP, "0.0###e+00").ToString & Comma
                writestring = writestring + Format(HIResults.SKIN, "0.0###e+00").ToString & Comma & Format(HIResults.EYE, "0.0###e+00").ToString & Comma & Format(HIResults.BONETEETH, "0.0###e+00").ToString & Comma
                writestring = writestring + Format(HIResults.ENDO, "0.0###e+00").ToString & Comma & Format(HIResults.BLOOD, "0.0###e+00").ToString & Comma & Format(HIResults.ODOR, "0.0###e+00").ToString & Comma & Format(HIResults.GENERAL, "0.0###e+00").ToString
                ' Every record is written, with no receptor filter.
                SWTargetFile.WriteLine(writestring)
                ' Advanced after the write, so record k (starting at 0) used pollutant row k+2.
                n = n + 1 'increment concentration record counter
            End While

        Finally
            ' The parser is disposed and the output file closed even when a record throws.
            If oReader IsNot Nothing Then
                oReader.Dispose()
            End If
            SWTargetFile.Close()
        End Try

        ' This log line names the file without a source prefix, matching the name used on
        ' creation.
        sboutlog.AppendLine("Acute risk saved to: " + OutputPath + "\" + Title + "NCAcuteRisk.csv")
        Console.WriteLine("Writing acute results to file")

    End Sub

End Module
