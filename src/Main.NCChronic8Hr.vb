' Builds the 8-hour chronic non-cancer CSV by reading the GLC file one record at a time and
' pairing each record, by position, with a row of the shared pollutant table rectArrayPol. For
' each record, the concentration is scaled by a ratio from that table and divided by the table's
' 8-hour REL. The result is then multiplied by the shared GLCAdjFactor, but only for organs whose
' flag is set in the table; the other organs print as zero. The output folder, title, version,
' date, input name and scenario suffix are all module-level values that must be set before the
' call. Once writing ends, a line naming the saved file is appended to the shared log builder.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Text

Partial Module Main

#Region "NonCancerChronic8HrCalculateRisk"
    ''' <summary>
    ''' Writes one CSV row per GLC record, giving each flagged target organ its scaled,
    ''' REL-normalised and adjusted concentration. Rows keep the order of the GLC file, and the
    ''' header must list the organs in the same order as the row text.
    ''' </summary>
    Public Sub NCChronic8HrCalculateRisk()

        ' i counts the GLC records read and selects pollutant-table row i + 2, so the first record
        ' pairs with row 2; rows from 2 onward must follow the order of the GLC file.
        Dim i As Integer
        Dim strTemp As String
        Dim strtemp2 As String
        Dim SWFile As System.IO.StreamWriter
        Dim delim As String


        i = 0

        ' Given only a path, the StreamWriter constructor creates the file or overwrites an
        ' existing one, so each run replaces the earlier results for this Title.
        SWFile = New System.IO.StreamWriter(OutputPath & "\" & Title & "NCChronic8HrRisk.csv")

        'set the file delimiter
        delim = ","

        ' The first output line is a title line starting with an asterisk, so anyone reading the
        ' CSV must skip it before reaching the header.
        strtemp2 = "*HARP - HRACalc v" & version & " " & currdate & " - 8-Hour Chronic Risk -" & FileInputName

        SWFile.WriteLine(strtemp2)
        ' There are 21 columns: six copied from the GLC record, then the scenario name, then
        ' fourteen organ values in the same order as flag columns 80 to 93 below.
        strtemp2 = "INDEX,GRP1,GRP2,POLID,POLABBREV,CONC,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL"
        SWFile.WriteLine(strtemp2)

        'start reading the GLC file
        Dim glcfile As FileIO.TextFieldParser
        ' The parser reads each record as it is requested, so the GLC file is never held in memory
        ' all at once.
        glcfile = New FileIO.TextFieldParser(GLCList)

        Using (glcfile)
            glcfile.TextFieldType = FileIO.FieldType.Delimited
            glcfile.Delimiters = New String() {","}

            Dim glcdata As String()
            Dim REL8Hr As Single
            Dim ScenarioLong As String
            Dim ScaledConc As Double

            'init data types
            Dim OffSites As TOHQinh 'specifies whether the TOH is triggered or not
            Dim OffSitesTOHC As TOHIs 'this contains the offsite concentrations

            'Loop for all pollutants and ouput to the user specified file
            While Not glcfile.EndOfData
                strTemp = ""
                glcdata = glcfile.ReadFields
                ' The first five fields are copied as text, with the abbreviation wrapped in
                ' quotes so a comma inside it cannot split the column. Field 5 is rewritten
                ' through Val, so non-numeric text becomes 0 and anything after a leading number
                ' is dropped. A record with fewer than six fields raises an index error here.
                strTemp = glcdata(0).ToString & delim & glcdata(1).ToString & delim & glcdata(2).ToString & delim & glcdata(3).ToString & delim & """" & glcdata(4).ToString & """" & delim & Val(glcdata(5)).ToString & delim

                'for ST
                ScaledConc = Val(glcdata(5)) * Val(rectArrayPol(i + 2, 77)) 'scale the conc by the ratio of the tline avg to st avg
                'reset the values for the toh concentrations
                OffSites.CV = False
                ' Both structures live across loop iterations, and the flag checks below only ever
                ' set True, so every field must be cleared here; otherwise a flag or value from
                ' the previous pollutant would carry into this row.
                OffSites.CNS = False
                OffSites.IMMUN = False
                OffSites.KIDNEY = False
                OffSites.GILV = False
                OffSites.REPRODEVEL = False
                OffSites.RESP = False
                OffSites.SKIN = False
                OffSites.EYE = False
                OffSites.BONETEETH = False
                OffSites.ENDO = False
                OffSites.BLOOD = False
                OffSites.ODOR = False
                OffSites.GENERAL = False

                ' Columns 80 through 93 of the pollutant row hold one flag per organ, in the same
                ' order as the header.
                If rectArrayPol(i + 2, 80) = True Then
                    OffSites.CV = True
                End If
                If rectArrayPol(i + 2, 81) = True Then
                    OffSites.CNS = True
                End If
                If rectArrayPol(i + 2, 82) = True Then
                    OffSites.IMMUN = True
                End If
                If rectArrayPol(i + 2, 83) = True Then
                    OffSites.KIDNEY = True
                End If
                If rectArrayPol(i + 2, 84) = True Then
                    OffSites.GILV = True
                End If
                If rectArrayPol(i + 2, 85) = True Then
                    OffSites.REPRODEVEL = True
                End If
                If rectArrayPol(i + 2, 86) = True Then
                    OffSites.RESP = True
                End If
                If rectArrayPol(i + 2, 87) = True Then
                    OffSites.SKIN = True
                End If
                If rectArrayPol(i + 2, 88) = True Then
                    OffSites.EYE = True
                End If
                If rectArrayPol(i + 2, 89) = True Then
                    OffSites.BONETEETH = True
                End If
                If rectArrayPol(i + 2, 90) = True Then
                    OffSites.ENDO = True
                End If
                If rectArrayPol(i + 2, 91) = True Then
                    OffSites.BLOOD = True
                End If
                If rectArrayPol(i + 2, 92) = True Then
                    OffSites.ODOR = True
                End If
                If rectArrayPol(i + 2, 93) = True Then
                    OffSites.GENERAL = True
                End If

                'reset the value for offsite concentrations
                OffSitesTOHC.CV = 0
                ' Organs that are not flagged keep this 0, which the format below writes as
                ' 0.0e+00.
                OffSitesTOHC.CNS = 0
                OffSitesTOHC.IMMUN = 0
                OffSitesTOHC.KIDNEY = 0
                OffSitesTOHC.GILV = 0
                OffSitesTOHC.REPRODEVEL = 0
                OffSitesTOHC.RESP = 0
                OffSitesTOHC.SKIN = 0
                OffSitesTOHC.EYE = 0
                OffSitesTOHC.BONETEETH = 0
                OffSitesTOHC.ENDO = 0
                OffSitesTOHC.BLOOD = 0
                OffSitesTOHC.ODOR = 0
                OffSitesTOHC.GENERAL = 0

                'get the 8-hour REL
                REL8Hr = Val(rectArrayPol(i + 2, 79))

                'store the toh scaled concentration
                If OffSites.CV = True Then
                    ' Example: a concentration of 2.0 with a ratio of 0.5 gives 1.0. Dividing by a
                    ' REL of 4 and multiplying by a factor of 1.2 gives 0.3, which is written as
                    ' 3.0e-01.
                    OffSitesTOHC.CV = (ScaledConc / REL8Hr) * GLCAdjFactor
                End If

                ' ScaledConc and REL8Hr are the same for every organ, so all flagged organs in one
                ' row get the same value. A zero or non-numeric REL (Val gives 0) makes the Double
                ' division return infinity or NaN rather than raise an error, and that value is
                ' written to the file.
                If OffSites.CNS = True Then
                    OffSitesTOHC.CNS = (ScaledConc / REL8Hr) * GLCAdjFactor
                End If
                If OffSites.IMMUN = True Then
                    OffSitesTOHC.IMMUN = (ScaledConc / REL8Hr) * GLCAdjFactor
                End If
                If OffSites.KIDNEY = True Then
                    OffSitesTOHC.KIDNEY = (ScaledConc / REL8Hr) * GLCAdjFactor
                End If
                If OffSites.GILV = True Then
                    OffSitesTOHC.GILV = (ScaledConc / REL8Hr) * GLCAdjFactor
                End If
                If OffSites.REPRODEVEL = True Then
                    OffSitesTOHC.REPRODEVEL = (ScaledConc / REL8Hr) * GLCAdjFactor
                End If
                If OffSites.RESP = True Then
                    OffSitesTOHC.RESP = (ScaledConc / REL8Hr) * GLCAdjFactor
                End If
                If OffSites.SKIN = True Then
                    OffSitesTOHC.SKIN = (ScaledConc / REL8Hr) * GLCAdjFactor
                End If
                If OffSites.EYE = True Then
                    OffSitesTOHC.EYE = (ScaledConc / REL8Hr) * GLCAdjFactor
                End If
                If OffSites.BONETEETH = True Then
                    OffSitesTOHC.BONETEETH = (ScaledConc / REL8Hr) * GLCAdjFactor
                End If
                If OffSites.ENDO = True Then
                    OffSitesTOHC.ENDO = (ScaledConc / REL8Hr) * GLCAdjFactor
                End If
                If OffSites.BLOOD = True Then
                    OffSitesTOHC.BLOOD = (ScaledConc / REL8Hr) * GLCAdjFactor
                End If
                If OffSites.ODOR = True Then
                    OffSitesTOHC.ODOR = (ScaledConc / REL8Hr) * GLCAdjFactor
                End If
                If OffSites.GENERAL = True Then
                    OffSitesTOHC.GENERAL = (ScaledConc / REL8Hr) * GLCAdjFactor
                End If


                'write output to files
                ScenarioLong = "NonCancer8HrChronic" & ScenarioUD
                ' The scenario text is identical on every row and is built from the module-level
                ' ScenarioUD suffix.
                strTemp = strTemp & ScenarioLong & delim
                ' "0.0###e+00" gives the mantissa one to four decimals and a signed two-digit
                ' exponent; for example, 0.000123456 is rounded and printed as 1.2346e-04.
                strTemp = strTemp & Format(OffSitesTOHC.CV, "0.0###e+00").ToString & delim & Format(OffSitesTOHC.CNS, "0.0###e+00").ToString & delim & Format(OffSitesTOHC.IMMUN, "0.0###e+00").ToString & delim & Format(OffSitesTOHC.KIDNEY, "0.0###e+00").ToString & delim
                strTemp = strTemp & Format(OffSitesTOHC.GILV, "0.0###e+00").ToString & delim & Format(OffSitesTOHC.REPRODEVEL, "0.0###e+00").ToString & delim & Format(OffSitesTOHC.RESP, "0.0###e+00").ToString & delim
                strTemp = strTemp & Format(OffSitesTOHC.SKIN, "0.0###e+00").ToString & delim & Format(OffSitesTOHC.EYE, "0.0###e+00").ToString & delim & Format(OffSitesTOHC.BONETEETH, "0.0###e+00").ToString & delim
                strTemp = strTemp & Format(OffSitesTOHC.ENDO, "0.0###e+00").ToString & delim & Format(OffSitesTOHC.BLOOD, "0.0###e+00").ToString & delim & Format(OffSitesTOHC.ODOR, "0.0###e+00").ToString & delim & Format(OffSitesTOHC.GENERAL, "0.0###e+00").ToString


                SWFile.WriteLine(strTemp)
                ' Advancing once per record keeps the GLC file and the pollutant table in step; a
                ' GLC file with more records than the table has rows runs past its end.
                i = i + 1 'index for pollutants

            End While

        End Using
        ' Closing flushes the buffered rows, so the file is complete only after this call.
        SWFile.Close()

        'output results to the log and the command window
        sboutlog.AppendLine("Chronic 8-hr risk saved to: " & OutputPath & "\" & Title & "NCChronic8HrRisk.csv")
        ' Only this fixed progress message goes to the console; the file path is recorded in the
        ' log builder above.
        Console.WriteLine("Writing chronic 8hr results to file")


    End Sub
#End Region
End Module
