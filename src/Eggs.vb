''' <summary>
''' Every result comes back as a number. NaN becomes 0; an exception goes on to the caller, so a
''' failed run is reported as failed.
''' </summary>
Module Eggs
    'Eggs.vb
    ' Purpose:  To calculate the eggs risk
    ' Inputs:   Concentration, slop factor, reference concentrations
    '           receptor information, and other misc. parameters.
    ' Returns:  An EggsRisk structure containing the both the risks from eggs and
    '           mother's milk to the given receptor
    ' Notes:    Translation of a spreadsheet model, 9/18/07
    Function EggsCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal waterConc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal GRAF As Single, ByVal SA As Single, ByVal WV As Single, ByVal VC As Single, ByVal FSW As Single, ByVal LFeed As Single, ByVal LSoil As Single, ByVal L As Single, ByVal Tco As Single, ByVal UF2Leafy As Single, ByVal UF2Exposed As Single, ByVal UF2Protected As Single, ByVal UF2Root As Single, ByVal FLeafy As Single, ByVal FExposed As Single, ByVal FProtected As Single, ByVal FRoot As Single) As EggsRisk
        Dim result As EggsRisk

        ' EF starts at 350 days and is replaced by WorkerEF for workers or by the Tier 2 value. It
        ' enters every non-chronic dose as EF / 365, which is a floating division, so 350 gives
        ' about 0.959.
        Dim EF As Integer = 350
        Dim FI3rd As Single
        Dim FI0to2 As Single
        Dim FI2to9 As Single
        Dim FI2to16 As Single
        Dim FI16to30 As Single
        Dim FI16to70 As Single
        Dim FIMM As Single
        Dim Csoil As Double
        Dim Cgrass As Double
        Dim Cexp As Double
        Dim Cpro As Double
        Dim Croot As Double
        Dim Cair As Double
        Dim Cliq As Double
        Dim Csoil_leafshow As Double
        Dim Csoil_storage As Double
        Dim Cpw As Double
        Dim Cgw As Double
        Dim [Is] As Double
        ' Da_j scales Conc into Cliq and Da_sv scales Cair. UCF2 scales both the feed sum and the
        ' [Is] term.
        Dim Da_j As Single = 0.4
        Dim Da_sv As Single = 0.23
        Dim UCF2 As Single = 0.12

        Dim VF_veg As Single = 0
        Dim VF_dp As Single = 0.02
        Dim MMCancerDose As Double

        Try
            'Worker EF
            If RecType = "Worker" Then
                ' WorkerEF is a Single converted implicitly to the Integer EF, so a fractional
                ' value is rounded to a whole number, with halves going to the even one (250.5
                ' becomes 250).
                EF = WorkerEF
            End If

            'Default intake rates of eggs in g/kg-d
            Select Case IntakePercentile
                ' An IntakePercentile other than "HighEnd" or "Mean" leaves all six rates at 0, so
                ' every age-bin dose and the cancer sum come out 0 instead of failing.
                Case "HighEnd"
                    FI3rd = 4.2
                    FI0to2 = 15
                    FI2to9 = 9.4
                    FI2to16 = 8.1
                    FI16to30 = 4.2
                    FI16to70 = 3.4
                Case "Mean"
                    FI3rd = 1.6
                    FI0to2 = 6.1
                    FI2to9 = 3.9
                    FI2to16 = 3.1
                    FI16to30 = 1.6
                    FI16to70 = 1.3
            End Select
            ' FIMM has its own percentile, and its default equals the 16-30 rate of the same
            ' table, 4.2 or 1.6.
            Select Case MMIntakePercentile
                Case "HighEnd"
                    FIMM = 4.2
                Case "Mean"
                    FIMM = 1.6
            End Select

            'Overwrites to site specific data
            If Tier2 Then
                'Intake rate of eggs in g/kg-d
                If [Global].xmlTier2(0)("PCEIROn").InnerText = "Y" Then
                    ' The Tier 2 rates replace the defaults only when the PCEIROn text is exactly
                    ' "Y". An unmatched percentile leaves the rates as they were set above.
                    Select Case IntakePercentile
                        Case "HighEnd"
                            Dim C As String = [Global].xmlTier2(0)("Egg")("HighEnd").InnerText
                            Dim ListOfInputs As List(Of String) = New List(Of String)(C.Split(","c))
                            ' Entries are in the order 3rd trimester, 0-2, 2-9, 2-16, 16-30,
                            ' 16-70, and each converts implicitly to Single. Fewer than six
                            ' entries, or a non-numeric one, throws and the run fails.
                            FI3rd = ListOfInputs.Item(0)
                            FI0to2 = ListOfInputs.Item(1)
                            FI2to9 = ListOfInputs.Item(2)
                            FI2to16 = ListOfInputs.Item(3)
                            FI16to30 = ListOfInputs.Item(4)
                            FI16to70 = ListOfInputs.Item(5)

                        Case "Mean"
                            Dim C As String = [Global].xmlTier2(0)("Egg")("Mean").InnerText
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
                            Dim C As String = [Global].xmlTier2(0)("Egg")("HighEnd").InnerText
                            Dim ListOfInputs As List(Of String) = New List(Of String)(C.Split(","c))
                            ' FIMM takes entry 4, the 16-30 rate, the same way the defaults pair
                            ' it, so this list needs at least five entries.
                            FIMM = ListOfInputs.Item(4)
                        Case "Mean"
                            Dim C As String = [Global].xmlTier2(0)("Egg")("Mean").InnerText
                            Dim ListOfInputs As List(Of String) = New List(Of String)(C.Split(","c))
                            FIMM = ListOfInputs.Item(4)
                    End Select
                End If
                If [Global].xmlTier2(0)("EFOn").InnerText = "Y" Then
                    ' Non-numeric text throws, so the run fails.
                    EF = [Global].xmlTier2(0)("EF").InnerText
                End If
            End If


            ' 25550 is 70 * 365. A Tier 2 Tf replaces it when TfOn is "Y"; the text converts
            ' implicitly to Integer, so non-numeric text throws.
            Dim Sub_Tf_days As Integer = 25550
            If Tier2 Then
                If [Global].xmlTier2(0)("Soil")("TfOn").InnerText = "Y" Then
                    Sub_Tf_days = [Global].xmlTier2(0)("Soil")("Tf").InnerText
                End If
            End If


            ' Csoil feeds base_ratio and all four crop concentrations, so with DepRate at 0 they
            ' all become 0, while Cliq still follows Conc alone.
            Csoil = Conc * DepRate * 86400
            ' 0.693 approximates ln 2, which turns HalfLife into a first-order rate; a HalfLife of
            ' 693 gives a lambda of 0.001.
            Dim lambda As Double = 0.693 / HalfLife
            ' Because Math.Exp(0) is 1, this equals T - (1 - e^(-lambda*T)) / lambda. With
            ' HalfLife 693 and T 25550, lambda*T is 25.55, the exponential is negligible, and
            ' effective_time is about 25550 - 1000 = 24550.
            Dim effective_time As Double = (Math.Exp(-1 * lambda * Sub_Tf_days) - Math.Exp(-1 * lambda * 0)) / lambda + Sub_Tf_days
            ' base_ratio is shared by the four crop terms, each scaled by its own UF2 factor, and
            ' by [Is]. An SD of 0 makes it infinite, or NaN when Csoil is also 0.
            Dim base_ratio As Double = Csoil * effective_time / (lambda * SD * 1333 * Sub_Tf_days)

            ' Since 0.2 / 0.2 is 1, the first term is Csoil * (1 - e^-4.5), about 0.989 * Csoil.
            ' Cexp below uses half of Csoil times (1 - e^-9), about 0.49994 * Csoil.
            Cgrass = Csoil * 0.2 / 0.2 * (1 - Math.Exp(-4.5)) + base_ratio * UF2Leafy
            Cexp = Csoil * 0.1 / 0.2 * (1 - Math.Exp(-9)) + base_ratio * UF2Exposed
            ' The leading factor 0 removes the deposition term, so Cpro and Croot are only
            ' base_ratio times their UF2 factor.
            Cpro = Csoil * 0 / 0.2 * (1 - Math.Exp(-9)) + base_ratio * UF2Protected
            Croot = Csoil * 0 / 0.2 * (1 - Math.Exp(-4.5)) + base_ratio * UF2Root


            ' Cair uses waterConc, not Conc. It is NaN when both the numerator and WV * VC are 0,
            ' and that case is reset to 0 on the next line, while a nonzero numerator over 0 gives
            ' Infinity, which is kept.
            Cair = waterConc * DepRate * 86400 * SA * 365 / (WV * VC)
            If Double.IsNaN(Cair) Then Cair = 0

            Cliq = Da_j * Conc
            Csoil_leafshow = Da_sv * FSW * Cair
            Cpw = 0
            ' All four terms share UCF2 * LFeed, so the sum equals UCF2 * LFeed * (Cgrass*FLeafy +
            ' Cexp*FExposed + Cpro*FProtected + Croot*FRoot), with each crop weighted by its
            ' fraction.
            Csoil_storage = 1 * UCF2 * LFeed * Cgrass * FLeafy + 1 * UCF2 * LFeed * Cexp * FExposed + 1 * UCF2 * LFeed * Cpro * FProtected + 1 * UCF2 * LFeed * Croot * FRoot
            Cgw = 0
            ' VF_veg is 0, so the (1 - LSoil) part drops out and [Is] equals LSoil * 0.0024 *
            ' base_ratio.
            [Is] = ((1 - LSoil) * VF_veg * UCF2 + LSoil * VF_dp * UCF2) * base_ratio
            ' Cpw and Cgw are fixed at 0, so BVf is Tco times the sum of Cliq, Csoil_leafshow,
            ' Csoil_storage and [Is]. Every dose below is linear in BVf.
            Dim BVf As Double = (Cliq + Csoil_leafshow + Csoil_storage + Cpw + Cgw + [Is]) * Tco

            '--- Dose ---
            Dim Dose3rdTrimester As Double
            Dim Dose0to2 As Double
            Dim Dose2to9 As Double
            Dim Dose2to16 As Double
            Dim Dose16to30 As Double
            Dim Dose16to70 As Double

            ' Each age-bin dose is BVf * rate * GRAF * L * EF / 365 * 1e-6, since 10 ^ -6 is 10
            ' raised to -6. With EF 350 and GRAF and L at 1, the high-end 0-2 rate of 15 gives
            ' about BVf * 1.44e-5.
            Dose3rdTrimester = BVf * FI3rd * GRAF * L * (EF / 365) * 10 ^ -6
            Dose0to2 = BVf * FI0to2 * GRAF * L * (EF / 365) * 10 ^ -6
            Dose2to9 = BVf * FI2to9 * GRAF * L * (EF / 365) * 10 ^ -6
            Dose2to16 = BVf * FI2to16 * GRAF * L * (EF / 365) * 10 ^ -6
            Dose16to30 = BVf * FI16to30 * GRAF * L * (EF / 365) * 10 ^ -6
            Dose16to70 = BVf * FI16to70 * GRAF * L * (EF / 365) * 10 ^ -6

            '--- Chronic Dose ---
            Dim ChronicDose0to2 As Double
            Dim ChronicDose2to16 As Double
            Dim ChronicDose16to70 As Double

            ' Chronic doses leave out EF and weight three bins by 2, 14 and 54 out of 70. Those
            ' weights sum to 70, giving a time-weighted average over the 0-2, 2-16 and 16-70 bins
            ' only.
            ChronicDose0to2 = BVf * FI0to2 * GRAF * L * 10 ^ -6 * 2 / 70
            ChronicDose2to16 = BVf * FI2to16 * GRAF * L * 10 ^ -6 * 14 / 70
            ChronicDose16to70 = BVf * FI16to70 * GRAF * L * 10 ^ -6 * 54 / 70

            ' The mother's-milk cancer dose carries EF / 365 like the age-bin doses, while
            ' MMChronicDose has neither EF nor a time weight.
            MMCancerDose = BVf * FIMM * GRAF * L * (EF / 365) * 10 ^ -6
            Dim MMChronicDose As Double
            MMChronicDose = BVf * FIMM * GRAF * L * 10 ^ -6

            '--- Cancer Dose ---
            Dim Cancer0to2 As Double
            Dim Cancer2to9 As Double
            Dim Cancer2to16 As Double
            Dim Cancer3rdTrimester As Double
            Dim Cancer16to30 As Double
            Dim Cancer16to70 As Double

            ' Each cancer term scales its dose by CPF, a bin multiplier of 10, 3 or 1, and the
            ' matching shared [Global] ged value over 70. A ged field left at 0 makes its term 0.
            Cancer3rdTrimester = Dose3rdTrimester * CPF * 10 * [Global].ged3rdTrimester / 70
            Cancer0to2 = Dose0to2 * CPF * 10 * [Global].ged0to2 / 70
            Cancer2to9 = Dose2to9 * CPF * 3 * [Global].ged2to9 / 70
            Cancer2to16 = Dose2to16 * CPF * 3 * [Global].ged2to16 / 70
            Cancer16to30 = Dose16to30 * CPF * 1 * [Global].ged16to30 / 70
            Cancer16to70 = Dose16to70 * CPF * 1 * [Global].ged16to70 / 70

            ' The sum adds overlapping bins, 2-9 with 2-16 and 16-30 with 16-70, each weighted by
            ' its own ged value.
            result.Cancer = Cancer3rdTrimester + Cancer0to2 + Cancer2to9 + Cancer2to16 + Cancer16to30 + Cancer16to70

            result.ChronicDose = ChronicDose0to2 + ChronicDose2to16 + ChronicDose16to70

            result.MMCancerDose = MMCancerDose
            result.MMChronicDose = MMChronicDose

            ' Only NaN is replaced by 0; an infinite result is returned as it is.
            If Double.IsNaN(result.Cancer) Then result.Cancer = 0
            If Double.IsNaN(result.ChronicDose) Then result.ChronicDose = 0
            If Double.IsNaN(result.MMCancerDose) Then result.MMCancerDose = 0
            If Double.IsNaN(result.MMChronicDose) Then result.MMChronicDose = 0


            Return result
        Catch ex As Exception
            ' Any exception, such as a missing Tier 2 node, lands here and goes on to the caller.
            Throw
        End Try
    End Function

End Module
