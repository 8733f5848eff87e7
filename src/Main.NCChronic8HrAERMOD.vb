' Computes 8-hour chronic noncancer hazard quotients for every receptor and pollutant and writes
' them to CSV files. For each pollutant it reads a fixed-width plot file of concentrations. It
' divides each receptor's concentration by the pollutant's 8-hour value from the shared pollutant
' table, and writes one row per receptor and pollutant across fourteen toxicity endpoints. The
' same pass adds each endpoint into a receptor-indexed array, so a second stage can write
' per-receptor totals across all pollutants, plus the largest endpoint total as MAXHI. It depends
' on module-level state set earlier (output path, title, source name, receptor count, receptor
' filter, pollutant and plot-file tables) and reports through the shared log and the Err1 flag.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic.Interaction
Imports VB = Microsoft.VisualBasic
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Imports System.Math
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Reflection

Partial Module Main

''' <summary>
''' Any exception raised in either stage lands in the single handler at the end, whether it comes
''' from a parse failure, an out-of-range receptor index or a file error.
''' </summary>
Public Sub NCChronic8HrCalculateRiskAERMOD()
        Try

            Dim b As Integer = 0 'the receptor id
            Dim csvout, csvout1 As String
            Dim delimStr As String = ","

            Dim OUTFILE, OUTFILE1 As String

            ' A specific source puts its name as a prefix on the file name, so runs for different
            ' sources write separate detail files; "All" leaves the prefix off.
            If SrcName <> "All" Then
                OUTFILE = OutputPath & "\" & SrcName & "." & Title & "NCChronic8HrRisk.csv"
            Else
                OUTFILE = OutputPath & "\" & Title & "NCChronic8HrRisk.csv"
            End If
            Dim fs As StreamWriter = New StreamWriter(OUTFILE)
            csvout = "*HARP - HRACalc v" & version & " " & currdate & " - 8-Hour Chronic Risk -" & FileInputName
            fs.WriteLine(csvout)
            csvout = "REC,GRP,NETID,X,Y,CONC,POLID,POLABBREV,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL"
            fs.WriteLine(csvout)

            'Set up arrays to hold 8-hr chronic risks for different user selected outputs
            Dim I As Integer
            ' Holds one row per receptor, indexed by receptor number minus one. Columns 0 to 5
            ' hold identifying values and 6 to 19 hold endpoint totals summed over pollutants.
            ' TotalRec must cover every data line in each plot file, or storing a row raises an
            ' out-of-range error.
            Dim arrOut(TotalRec - 1, 19) As Object

          ' The pollutant count is XML text, which Option Strict Off converts implicitly for the
          ' loop bound.
          For I = 0 To (xmlPollutantNum(0).InnerText - 1)

            Dim fileid As Integer = 0
            'if postfile8 then fileid is = 2 else fileid is = 0
            If POSTFILE8 = True Then
                fileid = 2
            Else
                fileid = 0
            End If
            Dim sr As StreamReader = New StreamReader(rectArrayGLCs(I, fileid))

                While sr.Peek >= 0

                    csvout = "" 'set up blank string
                    Dim PlotLine As String = sr.ReadLine()
                    ' Header lines begin with an asterisk and restart the receptor counter, so the
                    ' first data line after them is receptor 1. Receptor numbers are positions in
                    ' the file, not values read from it.
                    If Left(PlotLine, 1) = "*" Then
                        b = 0
                    End If
                    If Left(PlotLine, 1) <> "*" Then
                        b = b + 1
                        ' Fields are read by fixed character position: X from 1 to 14, Y from 15
                        ' to 28, concentration from 29 to 42, the NETID text from 80 to 87 and the
                        ' elevation text from 100 to 107. A blank or non-numeric field in a
                        ' numeric position makes CDbl throw.
                        Dim conc As Double = CDbl(Mid(PlotLine, 29, 14))   'concentration  
                        Dim ANETID As String = RTrim(Mid(PlotLine, 80, 8))
                        Dim Ax As Double = CDbl(Left(PlotLine, 14))       'xcoord
                        Dim Ay As Double = CDbl(Mid(PlotLine, 15, 14))       'ycoord
                        Dim AZELEV As String = RTrim(Mid(PlotLine, 100, 8))
                        ' The row starts with receptor number, the NETID text, the elevation text,
                        ' coordinates, concentration, pollutant id and abbreviation, in that
                        ' order. The abbreviation is wrapped in double quotes so that a comma
                        ' inside it does not split the field.
                        csvout = b.ToString & delimStr & ANETID & delimStr _
                    & AZELEV & delimStr & Ax.ToString & delimStr _
                    & Ay.ToString & delimStr & conc.ToString & delimStr _
                        & rectArrayPol(I + 2, 0).ToString & delimStr _
                        & """" & rectArrayPol(I + 2, 1).ToString & """" & delimStr

                        'put the chronic noncancer nonzero toxicity endpoints into array for writing
                        'rectArrayPol(I + 2, 80) to rectArrayPol(I + 2, 93) represent the pollutant 8-hr chronic nonzero toxicity endpoints
                        Dim HQ As TOHQinh
                        ' All fourteen flags start False, so an endpoint the pollutant does not
                        ' affect leaves its quotient at zero below.
                        HQ.CV = False
                        HQ.CNS = False
                        HQ.IMMUN = False
                        HQ.KIDNEY = False
                        HQ.GILV = False
                        HQ.REPRODEVEL = False
                        HQ.RESP = False
                        HQ.SKIN = False
                        HQ.EYE = False
                        HQ.BONETEETH = False
                        HQ.ENDO = False
                        HQ.BLOOD = False
                        HQ.ODOR = False
                        HQ.GENERAL = False

                        ' Columns 80 to 93 of the pollutant row are converted with CBool; a stored
                        ' value CBool cannot convert throws and ends the whole run in the handler.
                        If CBool(rectArrayPol(I + 2, 80)) = True Then HQ.CV = True
                        If CBool(rectArrayPol(I + 2, 81)) = True Then HQ.CNS = True
                        If CBool(rectArrayPol(I + 2, 82)) = True Then HQ.IMMUN = True
                        If CBool(rectArrayPol(I + 2, 83)) = True Then HQ.KIDNEY = True
                        If CBool(rectArrayPol(I + 2, 84)) = True Then HQ.GILV = True
                        If CBool(rectArrayPol(I + 2, 85)) = True Then HQ.REPRODEVEL = True
                        If CBool(rectArrayPol(I + 2, 86)) = True Then HQ.RESP = True
                        If CBool(rectArrayPol(I + 2, 87)) = True Then HQ.SKIN = True
                        If CBool(rectArrayPol(I + 2, 88)) = True Then HQ.EYE = True
                        If CBool(rectArrayPol(I + 2, 89)) = True Then HQ.BONETEETH = True
                        If CBool(rectArrayPol(I + 2, 90)) = True Then HQ.ENDO = True
                        If CBool(rectArrayPol(I + 2, 91)) = True Then HQ.BLOOD = True
                        If CBool(rectArrayPol(I + 2, 92)) = True Then HQ.ODOR = True
                        If CBool(rectArrayPol(I + 2, 93)) = True Then HQ.GENERAL = True
                        'calculate the chronic 8hr risk if there is a noncancer toxicity value associated with the risk endpoint.  If not, its zero, as risk is set to zero below
                        'calculate concentration/RFC to get chronic 8-hr risk  Equation found in guidance document and is concentration/RfC
                        Dim risk As TOHIs
                        ' Endpoints whose flag is off keep zero, which prints as 0.0e+00 and adds
                        ' nothing to the receptor totals.
                        risk.CV = 0
                        risk.CNS = 0
                        risk.IMMUN = 0
                        risk.KIDNEY = 0
                        risk.GILV = 0
                        risk.REPRODEVEL = 0
                        risk.RESP = 0
                        risk.SKIN = 0
                        risk.EYE = 0
                        risk.BONETEETH = 0
                        risk.ENDO = 0
                        risk.BLOOD = 0
                        risk.ODOR = 0
                        risk.GENERAL = 0

                        ' Column 79 holds the divisor for every endpoint. Val gives 0 for text it
                        ' cannot read, and Double division by zero gives Infinity or NaN rather
                        ' than an exception. Example: conc 2.0, REL8Hr 0.5, GLCAdjFactor 1 gives
                        ' 4.0, written as 4.0e+00.
                        Dim REL8Hr As Single = Val(rectArrayPol(I + 2, 79))

                        ' Every flagged endpoint gets the same quotient, because one 8-hour value
                        ' per pollutant serves all its endpoints; the flags only choose which
                        ' columns receive it. Example: with CV and RESP flagged and the numbers
                        ' from the comment above, both columns get 4.0 and the rest stay zero.
                        If HQ.CV Then risk.CV = conc / REL8Hr * GLCAdjFactor
                        If HQ.CNS Then risk.CNS = conc / REL8Hr * GLCAdjFactor
                        If HQ.IMMUN Then risk.IMMUN = conc / REL8Hr * GLCAdjFactor
                        If HQ.KIDNEY Then risk.KIDNEY = conc / REL8Hr * GLCAdjFactor
                        If HQ.GILV Then risk.GILV = conc / REL8Hr * GLCAdjFactor
                        If HQ.REPRODEVEL Then risk.REPRODEVEL = conc / REL8Hr * GLCAdjFactor
                        If HQ.RESP Then risk.RESP = conc / REL8Hr * GLCAdjFactor
                        If HQ.SKIN Then risk.SKIN = conc / REL8Hr * GLCAdjFactor
                        If HQ.EYE Then risk.EYE = conc / REL8Hr * GLCAdjFactor
                        If HQ.BONETEETH Then risk.BONETEETH = conc / REL8Hr * GLCAdjFactor
                        If HQ.ENDO Then risk.ENDO = conc / REL8Hr * GLCAdjFactor
                        If HQ.BLOOD Then risk.BLOOD = conc / REL8Hr * GLCAdjFactor
                        If HQ.ODOR Then risk.ODOR = conc / REL8Hr * GLCAdjFactor
                        If HQ.GENERAL Then risk.GENERAL = conc / REL8Hr * GLCAdjFactor

                        'put equation values into array for writing
                        Dim ScenarioLong As String = "NonCancer8HrChronic" & ScenarioUD
                        ' ScenarioLong fills the SCENARIO column, with ScenarioUD appended as it
                        ' stands.
                        csvout = csvout & ScenarioLong & delimStr
                        'CV,CNS,IMMUN,KIDNEY
                        csvout = csvout & Format(risk.CV, "0.0###e+00").ToString & delimStr _
                        & Format(risk.CNS, "0.0###e+00").ToString & delimStr _
                        & Format(risk.IMMUN, "0.0###e+00").ToString & delimStr _
                        & Format(risk.KIDNEY, "0.0###e+00").ToString & delimStr
                        'GILV,REPRO/DEVEL,RESP
                        csvout = csvout & Format(risk.GILV, "0.0###e+00").ToString & delimStr _
                        & Format(risk.REPRODEVEL, "0.0###e+00").ToString & delimStr _
                        & Format(risk.RESP, "0.0###e+00").ToString & delimStr
                        'SKIN,EYE,BONE/TEETH
                        csvout = csvout & Format(risk.SKIN, "0.0###e+00").ToString & delimStr _
                        & Format(risk.EYE, "0.0###e+00").ToString & delimStr _
                        & Format(risk.BONETEETH, "0.0###e+00").ToString & delimStr
                        'write final element of string

                        csvout = csvout & Format(risk.ENDO, "0.0###e+00").ToString & delimStr _
                        & Format(risk.BLOOD, "0.0###e+00").ToString & delimStr _
                        & Format(risk.ODOR, "0.0###e+00").ToString & delimStr _
                        & Format(risk.GENERAL, "0.0###e+00").ToString

                        'write reciever csvout output either all or individually depending on user selection
                        If RecInd = -1 Then
                            ' A RecInd of -1 writes every receptor; any other value writes only
                            ' the receptor whose position number equals it, while all receptors
                            ' are still summed below.
                            fs.WriteLine(csvout)
                        ElseIf RecInd = b Then
                            fs.WriteLine(csvout)
                        End If

                        'put HIs and identifying information into array for breakdown of the risks by pollutant and receptor
                        arrOut(b - 1, 0) = b.ToString
                        ' Each pollutant overwrites the identifying columns, so the values from
                        ' the last pollutant read remain. Totals only line up per receptor when
                        ' every plot file lists receptors in the same order.
                        arrOut(b - 1, 1) = ANETID
                        arrOut(b - 1, 2) = AZELEV
                        arrOut(b - 1, 3) = Ax.ToString
                        arrOut(b - 1, 4) = Ay.ToString
                        arrOut(b - 1, 5) = ScenarioLong
                        ' The += on an Object element starts from Nothing, which late binding
                        ' treats as zero, then sums across pollutants. Example: CV quotients of
                        ' 0.3 and 0.5 from two pollutants leave 0.8 in column 6.
                        arrOut(b - 1, 6) += risk.CV
                        arrOut(b - 1, 7) += risk.CNS
                        arrOut(b - 1, 8) += risk.IMMUN
                        arrOut(b - 1, 9) += risk.KIDNEY
                        arrOut(b - 1, 10) += risk.GILV
                        arrOut(b - 1, 11) += risk.REPRODEVEL
                        arrOut(b - 1, 12) += risk.RESP
                        arrOut(b - 1, 13) += risk.SKIN
                        arrOut(b - 1, 14) += risk.EYE
                        arrOut(b - 1, 15) += risk.BONETEETH
                        arrOut(b - 1, 16) += risk.ENDO
                        arrOut(b - 1, 17) += risk.BLOOD
                        arrOut(b - 1, 18) += risk.ODOR
                        arrOut(b - 1, 19) += risk.GENERAL
                    End If
                End While
                sr.Close()

            Next I
            ' The detail file is closed only after the pollutant loop, so it holds the rows of
            ' every pollutant in pollutant order.
            fs.Close()

            'write the 8hr chronic results out by receptor for each toxicity endpoint with maximum endpoint also included (writes the csvoutf file) 
            If SrcName <> "All" Then
                OUTFILE1 = OutputPath & "\" & SrcName & "." & Title & "NCChronic8HrRiskSumByRec.csv"
            Else
                OUTFILE1 = OutputPath & "\" & Title & "NCChronic8HrRiskSumByRec.csv"
            End If

            ' The sum file is created fresh on each run. The by-source file opened next uses
            ' append mode when TAppend is True, so several source runs collect into one file, and
            ' its name never carries a source prefix.
            Dim fs1 As StreamWriter = New StreamWriter(OUTFILE1)
            'put HI by receptor and source in the output directory
            Dim fs2 As StreamWriter = New StreamWriter(OutputPath & "\" & Title & "NCChronic8HrRiskSumByRecBySrc.csv", TAppend)

            delimStr = ","

            csvout = "*HARP - HRACalc v" & version & " " & currdate & " - Chronic 8Hr Risk -" & FileInputName
            fs1.WriteLine(csvout)
            csvout = "REC,GRP,NETID,X,Y,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL,MAXHI"
            fs1.WriteLine(csvout)

            ' Headers go into the by-source file only when it starts fresh and a specific source
            ' is being run, so appended runs add data rows beneath the existing header.
            If TAppend = False Then
                csvout = "*HARP - HRACalc v" & version & " " & currdate & " - Chronic 8Hr Risk by Receptor and Source -" & FileInputName
                If SrcName <> "All" Then fs2.WriteLine(csvout)
                csvout1 = "SRC,REC,GRP,NETID,X,Y,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL,MAXHI"
                If SrcName <> "All" Then fs2.WriteLine(csvout1)
            End If

            For I = 0 To TotalRec - 1
                ' Columns 0 to 5 are the identifying values kept from the last pollutant; the
                ' fourteen columns after them are the summed endpoint quotients in header order.
                Dim outstring As String = arrOut(I, 0) & delimStr
                outstring += arrOut(I, 1) & delimStr
                outstring += arrOut(I, 2) & delimStr
                outstring += arrOut(I, 3) & delimStr
                outstring += arrOut(I, 4) & delimStr
                outstring += arrOut(I, 5) & delimStr
                'array elements 6-9 are CV,CNS,IMMUN,KIDNEY
                outstring += Format(arrOut(I, 6), "0.0###e+00").ToString & delimStr
                outstring += Format(arrOut(I, 7), "0.0###e+00").ToString & delimStr
                outstring += Format(arrOut(I, 8), "0.0###e+00").ToString & delimStr
                outstring += Format(arrOut(I, 9), "0.0###e+00").ToString & delimStr
                'array elements 10-12 are GILV,REPRO/DEVEL,RESP
                outstring += Format(arrOut(I, 10), "0.0###e+00").ToString & delimStr
                outstring += Format(arrOut(I, 11), "0.0###e+00").ToString & delimStr
                outstring += Format(arrOut(I, 12), "0.0###e+00").ToString & delimStr
                'array elements 13-16 are SKIN,EYE,BONE/TEETH,ENDO
                outstring += Format(arrOut(I, 13), "0.0###e+00").ToString & delimStr
                outstring += Format(arrOut(I, 14), "0.0###e+00").ToString & delimStr
                outstring += Format(arrOut(I, 15), "0.0###e+00").ToString & delimStr
                outstring += Format(arrOut(I, 16), "0.0###e+00").ToString & delimStr
                'array element 17-19 are BLOOD,ODOR, GENERAL
                outstring += Format(arrOut(I, 17), "0.0###e+00").ToString & delimStr
                outstring += Format(arrOut(I, 18), "0.0###e+00").ToString & delimStr
                outstring += Format(arrOut(I, 19), "0.0###e+00").ToString & delimStr

                'find the maximum risk by toxicity endpoint for all of the pollutants for the receptor involved in this loop
                Dim maxval As Double = arrOut(I, 6)
                ' MAXHI is the largest of the fourteen summed endpoint values, not a sum across
                ' endpoints. Example: CV 0.8, RESP 1.2 and the rest zero give 1.2.
                If maxval < arrOut(I, 7) Then maxval = arrOut(I, 7)
                If maxval < arrOut(I, 8) Then maxval = arrOut(I, 8)
                If maxval < arrOut(I, 9) Then maxval = arrOut(I, 9)
                If maxval < arrOut(I, 10) Then maxval = arrOut(I, 10)
                If maxval < arrOut(I, 11) Then maxval = arrOut(I, 11)
                If maxval < arrOut(I, 12) Then maxval = arrOut(I, 12)
                If maxval < arrOut(I, 13) Then maxval = arrOut(I, 13)
                If maxval < arrOut(I, 14) Then maxval = arrOut(I, 14)
                If maxval < arrOut(I, 15) Then maxval = arrOut(I, 15)
                If maxval < arrOut(I, 16) Then maxval = arrOut(I, 16)
                If maxval < arrOut(I, 17) Then maxval = arrOut(I, 17)
                If maxval < arrOut(I, 18) Then maxval = arrOut(I, 18)
                If maxval < arrOut(I, 19) Then maxval = arrOut(I, 19)
                outstring += Format(maxval, "0.0###e+00").ToString

                'Write final string to files
                If RecInd = -1 Then
                    fs1.WriteLine(outstring)
                    If SrcName <> "All" Then fs2.WriteLine(SrcName & delimStr & outstring)
                ElseIf RecInd = I + 1 Then
                    ' I + 1 turns the row index back into the receptor number used in the first
                    ' stage, so RecInd selects the same receptor in both outputs. Rows in the
                    ' by-source file gain the source name as a leading SRC column.
                    fs1.WriteLine(outstring)
                    If SrcName <> "All" Then fs2.WriteLine(SrcName & delimStr & outstring)
                End If

            Next I
            fs1.Close()
            fs2.Close()

            ' These log lines name the files without any source prefix.
            sboutlog.AppendLine("Chronic 8-hr risk breakdown by pollutant and receptor saved to: " & OutputPath & "\" & Title & "NCChronic8HrRisk.csv")
            sboutlog.AppendLine("Chronic 8-hr risk total by receptor saved to: " & OutputPath & "\" & Title & "NCChronic8HrRiskSumByRec.csv")
            If SrcName <> "All" Then
                sboutlog.AppendLine("Chronic 8-hr risk total by receptor and source saved to: " & OutputPath & "\" & Title & "NCChronic8HrRiskSumByRecBySrc.csv")
            Else
                ' With "All", nothing is written to the by-source file, and it is deleted here,
                ' including any rows that earlier source runs appended to it.
                File.Delete(OutputPath & "\" & Title & "NCChronic8HrRiskSumByRecBySrc.csv")
            End If

            Console.WriteLine("Writing chronic 8hr results to file")

        Catch ex As Exception
            ' The same message is logged for every exception, including ones raised while writing
            ' output; Err1 tells the caller the step failed.
            sboutlog.AppendLine("Error reading 8-hr plotfile.  Check to make sure the selected file is a plotfile or one is specified.")
            Err1 = True
        End Try
    End Sub

End Module
