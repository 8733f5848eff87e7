''' <summary>
''' Fish skips the soil and feed chain: the water concentration times BAF drives the doses directly.
''' Failures go on to the caller.
''' </summary>
Module Fish
    'Fish.vb
    ' Purpose:  To calculate the fish risk
    ' Inputs:   Concentration, slop factor, reference concentrations
    '           receptor information, and other misc. parameters.
    ' Returns:  A FishRisk structure containing the both the risks from fish and
    '           mother's milk to the given receptor
    ' Notes:    Translation of a spreadsheet model, 9/18/07

    Function FishCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal SA As Single, ByVal WV As Single, ByVal VC As Single, ByVal L As Single, ByVal BAF As Single) As FishRisk
        Dim result As FishRisk

        ' As for eggs, EF starts at 350, and for workers WorkerEF replaces it, rounded implicitly
        ' to a whole number. EF enters the doses as EF / 365.
        Dim EF As Integer = 350
        Dim FI3rd As Single
        Dim FI0to2 As Single
        Dim FI2to9 As Single
        Dim FI2to16 As Single
        Dim FI16to30 As Single
        Dim FI16to70 As Single
        Dim FIMM As Single
        Dim Cw As Double

        Dim MMCancerDose As Double

        Try

            'Worker EF
            If RecType = "Worker" Then
                EF = WorkerEF
            End If

            'Default intake rates of fish in g/kg-d
            Select Case IntakePercentile
                ' An unrecognized IntakePercentile leaves all six rates at 0, so those doses are
                ' 0. For either percentile, the 3rd-trimester and 16-30 rates equal the FIMM
                ' default.
                Case "HighEnd"
                    FI3rd = 1.22
                    FI0to2 = 0.58
                    FI2to9 = 1.16
                    FI2to16 = 1.16
                    FI16to30 = 1.22
                    FI16to70 = 1.16
                Case "Mean"
                    FI3rd = 0.38
                    FI0to2 = 0.18
                    FI2to9 = 0.36
                    FI2to16 = 0.36
                    FI16to30 = 0.38
                    FI16to70 = 0.36
            End Select
            Select Case MMIntakePercentile
                Case "HighEnd"
                    FIMM = 1.22
                Case "Mean"
                    FIMM = 0.38
            End Select

            'Overwrites to site specific data
            If Tier2 Then
                'Intake rate of fish in g/kg-d
                If [Global].xmlTier2(0)("Fish")("TfOn").InnerText = "Y" Then
                    ' Intake overrides apply only when the Fish node's TfOn text is "Y". The EF
                    ' override further down has its own EFOn flag.
                    Select Case IntakePercentile
                        Case "HighEnd"
                            Dim C As String = [Global].xmlTier2(0)("Fish")("HighEnd").InnerText
                            Dim ListOfInputs As List(Of String) = New List(Of String)(C.Split(","c))
                            ' The six entries are in the same order as for eggs: 3rd trimester,
                            ' 0-2, 2-9, 2-16, 16-30, 16-70. A short or non-numeric list throws and
                            ' the run fails.
                            FI3rd = ListOfInputs.Item(0)
                            FI0to2 = ListOfInputs.Item(1)
                            FI2to9 = ListOfInputs.Item(2)
                            FI2to16 = ListOfInputs.Item(3)
                            FI16to30 = ListOfInputs.Item(4)
                            FI16to70 = ListOfInputs.Item(5)

                        Case "Mean"
                            Dim C As String = [Global].xmlTier2(0)("Fish")("Mean").InnerText
                            Dim ListOfInputs As List(Of String) = New List(Of String)(C.Split(","c))
                            FI3rd = ListOfInputs.Item(0)
                            FI0to2 = ListOfInputs.Item(1)
                            FI2to9 = ListOfInputs.Item(2)
                            FI2to16 = ListOfInputs.Item(3)
                            FI16to30 = ListOfInputs.Item(4)
                            FI16to70 = ListOfInputs.Item(5)
                    End Select
                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            Dim C As String = [Global].xmlTier2(0)("Fish")("HighEnd").InnerText
                            Dim ListOfInputs As List(Of String) = New List(Of String)(C.Split(","c))
                            ' FIMM takes entry 4, the 16-30 rate, so this list needs at least five
                            ' entries.
                            FIMM = ListOfInputs.Item(4)
                        Case "Mean"
                            Dim C As String = [Global].xmlTier2(0)("Fish")("Mean").InnerText
                            Dim ListOfInputs As List(Of String) = New List(Of String)(C.Split(","c))
                            FIMM = ListOfInputs.Item(4)
                    End Select
                End If
                ' The EF text converts implicitly to Integer, so non-numeric text throws and the
                ' run fails.
                If [Global].xmlTier2(0)("EFOn").InnerText = "Y" Then
                    EF = [Global].xmlTier2(0)("EF").InnerText
                End If
            End If

            ' Cw is the same water term the eggs code calls Cair, multiplied by BAF. It has no NaN
            ' reset of its own, so a 0 / 0 here carries NaN into every dose until the checks at
            ' the end set the results to 0.
            Cw = Conc * DepRate * 86400 * SA * 365 / (WV * VC) * BAF

            '--- Dose ---
            Dim Dose3rdTrimester As Double
            Dim Dose0to2 As Double
            Dim Dose2to9 As Double
            Dim Dose2to16 As Double
            Dim Dose16to30 As Double
            Dim Dose16to70 As Double

            ' These doses follow the eggs formula with GRAF replaced by 1, so each is Cw * rate *
            ' L * EF / 365 * 1e-6. For EF 350, L 1 and the high-end 0-2 rate of 0.58, that is
            ' about Cw * 5.56e-7.
            Dose3rdTrimester = Cw * FI3rd * 1 * L * (EF / 365) * 10 ^ -6
            Dose0to2 = Cw * FI0to2 * 1 * L * (EF / 365) * 10 ^ -6
            Dose2to9 = Cw * FI2to9 * 1 * L * (EF / 365) * 10 ^ -6
            Dose2to16 = Cw * FI2to16 * 1 * L * (EF / 365) * 10 ^ -6
            Dose16to30 = Cw * FI16to30 * 1 * L * (EF / 365) * 10 ^ -6
            Dose16to70 = Cw * FI16to70 * 1 * L * (EF / 365) * 10 ^ -6

            '--- Chronic Dose ---
            Dim ChronicDose0to2 As Double
            Dim ChronicDose2to16 As Double
            Dim ChronicDose16to70 As Double

            ' Chronic doses leave out EF and weight the 0-2, 2-16 and 16-70 bins by 2, 14 and 54
            ' out of 70, which sum to 70.
            ChronicDose0to2 = Cw * FI0to2 * 1 * L * 10 ^ -6 * 2 / 70
            ChronicDose2to16 = Cw * FI2to16 * 1 * L * 10 ^ -6 * 14 / 70
            ChronicDose16to70 = Cw * FI16to70 * 1 * L * 10 ^ -6 * 54 / 70

            ' MMCancerDose carries EF / 365, while MMChronicDose has no EF factor.
            MMCancerDose = Cw * FIMM * 1 * L * (EF / 365) * 10 ^ -6
            Dim MMChronicDose As Double
            MMChronicDose = Cw * FIMM * 1 * L * 10 ^ -6

            '--- Cancer Dose ---
            Dim Cancer0to2 As Double
            Dim Cancer2to9 As Double
            Dim Cancer2to16 As Double
            Dim Cancer3rdTrimester As Double
            Dim Cancer16to30 As Double
            Dim Cancer16to70 As Double

            ' Cancer terms use the multipliers 10, 3 and 1 with the shared [Global] ged values
            ' over 70. A ged value left at 0 makes its term 0.
            Cancer3rdTrimester = Dose3rdTrimester * CPF * 10 * [Global].ged3rdTrimester / 70
            Cancer0to2 = Dose0to2 * CPF * 10 * [Global].ged0to2 / 70
            Cancer2to9 = Dose2to9 * CPF * 3 * [Global].ged2to9 / 70
            Cancer2to16 = Dose2to16 * CPF * 3 * [Global].ged2to16 / 70
            Cancer16to30 = Dose16to30 * CPF * 1 * [Global].ged16to30 / 70
            Cancer16to70 = Dose16to70 * CPF * 1 * [Global].ged16to70 / 70

            ' Overlapping bins, 2-9 with 2-16 and 16-30 with 16-70, are all added into the total.
            result.Cancer = Cancer3rdTrimester + Cancer0to2 + Cancer2to9 + Cancer2to16 + Cancer16to30 + Cancer16to70

            result.ChronicDose = ChronicDose0to2 + ChronicDose2to16 + ChronicDose16to70

            result.MMCancerDose = MMCancerDose
            result.MMChronicDose = MMChronicDose

            ' NaN results become 0, but an infinite one, such as from a WV * VC of 0 with a
            ' nonzero numerator, is returned unchanged.
            If Double.IsNaN(result.Cancer) Then result.Cancer = 0
            If Double.IsNaN(result.ChronicDose) Then result.ChronicDose = 0
            If Double.IsNaN(result.MMCancerDose) Then result.MMCancerDose = 0
            If Double.IsNaN(result.MMChronicDose) Then result.MMChronicDose = 0


            Return result
        Catch ex As Exception
            ' Any exception goes on to the caller.
            Throw
        End Try
    End Function

End Module
