''' <summary>
''' The steps that the pathway modules share, taken from Eggs.vb's EggsCalc, which keeps its own
''' code: exposure frequency, intake rates by percentile, soil, crop and water concentrations, the
''' age-group sums of dose and risk, and FarmAnimalCalc, EggsCalc's computation for other animals.
''' </summary>
Module Pathway
    ''' <summary>
    ''' 350 days, or WorkerEF for a worker; with Tier2 and EFOn "Y", the Tier 2 EF. Assigning the
    ''' Single to this Integer rounds it to a whole day. Non-numeric Tier 2 text throws.
    ''' </summary>
    Function ExposureFrequency(ByVal Tier2 As Boolean, ByVal RecType As String, ByVal WorkerEF As Single) As Integer
        Dim EF As Integer = 350
        If RecType = "Worker" Then
            EF = WorkerEF
        End If
        If Tier2 Then
            If [Global].xmlTier2(0)("EFOn").InnerText = "Y" Then
                EF = [Global].xmlTier2(0)("EF").InnerText
            End If
        End If
        Return EF
    End Function

    ''' <summary>
    ''' The six age-group rates (3rd trimester, 0-2, 2-9, 2-16, 16-30, 16-70) of the percentile.
    ''' Matching is exact: any other string gives all zeros, and so zero doses.
    ''' </summary>
    Function Rates(ByVal Percentile As String, ByVal HighEnd As Single(), ByVal Mean As Single()) As Single()
        Select Case Percentile
            Case "HighEnd"
                Return HighEnd
            Case "Mean"
                Return Mean
        End Select
        Return New Single(5) {}
    End Function

    ''' <summary>
    ''' The soil concentration (base_ratio) after Sub_Tf_days of deposition into a layer SD deep.
    ''' A HalfLife of 0 does not throw: lambda becomes infinite, the result NaN, and the modules
    ''' report 0.
    ''' </summary>
    Function SoilConc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal SD As Single, ByVal DepRate As Single, ByVal HalfLife As Single) As Double
        ' 25550 is 70 years of 365 days.
        Dim Sub_Tf_days As Integer = 25550
        If Tier2 Then
            If [Global].xmlTier2(0)("Soil")("TfOn").InnerText = "Y" Then
                Sub_Tf_days = [Global].xmlTier2(0)("Soil")("Tf").InnerText
            End If
        End If

        ' 86400 is the number of seconds per day.
        Dim Csoil As Double = Conc * DepRate * 86400
        ' 0.693 approximates ln 2.
        Dim lambda As Double = 0.693 / HalfLife
        ' With Exp(0) = 1 this is T - (1 - e^(-lambda*T))/lambda, which lies between 0 and T
        ' for lambda > 0. For example, lambda 0.001 and T 25550 give about 24550 days.
        Dim effective_time As Double = (Math.Exp(-1 * lambda * Sub_Tf_days) - Math.Exp(-1 * lambda * 0)) / lambda + Sub_Tf_days
        Return Csoil * effective_time / (lambda * SD * 1333 * Sub_Tf_days)
    End Function

    ''' <summary>
    ''' A crop's concentration: its share of the deposition plus its root uptake UF2 from the soil.
    ''' The share is Intercept / 0.2 * (1 - e^-Weathering) of the daily deposition: leafy (0.2,
    ''' 4.5) about 0.989, exposed (0.1, 9) 0.49994, protected and root 0.
    ''' </summary>
    Function CropConc(ByVal Conc As Double, ByVal DepRate As Single, ByVal base_ratio As Double, ByVal UF2 As Single, ByVal Intercept As Double, ByVal Weathering As Double) As Double
        Dim Csoil As Double = Conc * DepRate * 86400
        Return Csoil * Intercept / 0.2 * (1 - Math.Exp(-Weathering)) + base_ratio * UF2
    End Function

    ''' <summary>
    ''' The concentration in a water body of surface SA, volume WV and VC volume changes a year.
    ''' Only NaN, such as 0/0, is reset. A nonzero value over a zero WV*VC stays infinite.
    ''' </summary>
    Function WaterBodyConc(ByVal Conc As Double, ByVal DepRate As Single, ByVal SA As Single, ByVal WV As Single, ByVal VC As Single) As Double
        Dim Cw As Double = Conc * DepRate * 86400 * SA * 365 / (WV * VC)
        If Double.IsNaN(Cw) Then Cw = 0
        Return Cw
    End Function

    ''' <summary>
    ''' Cancer, ChronicDose, MMCancerDose and MMChronicDose of a medium whose concentration times
    ''' every factor but the rate and EF is Cm, for the six age-group rates FI and the nursing
    ''' mother's rate FIMM. NaN is reported as 0.
    ''' </summary>
    Function AgeGroupRisk(ByVal Cm As Double, ByVal FI As Single(), ByVal FIMM As Single, ByVal EF As Integer, ByVal CPF As Single) As Double()
        ' In VB, "/" is floating division, so EF / 365 is not truncated.
        Dim Dose3rdTrimester As Double = Cm * FI(0) * (EF / 365)
        Dim Dose0to2 As Double = Cm * FI(1) * (EF / 365)
        Dim Dose2to9 As Double = Cm * FI(2) * (EF / 365)
        Dim Dose2to16 As Double = Cm * FI(3) * (EF / 365)
        Dim Dose16to30 As Double = Cm * FI(4) * (EF / 365)
        Dim Dose16to70 As Double = Cm * FI(5) * (EF / 365)

        ' The weights 2/70, 14/70 and 54/70 sum to 1, giving a 70-year time-weighted average
        ' without EF. The 2-9 and 16-30 rates are not used here.
        Dim ChronicDose As Double = Cm * FI(1) * 2 / 70 + Cm * FI(3) * 14 / 70 + Cm * FI(5) * 54 / 70

        ' Each stage is scaled by 10, 3 or 1 and by its ged over 70. A ged of 0 drops that stage.
        Dim Cancer As Double = Dose3rdTrimester * CPF * 10 * [Global].ged3rdTrimester / 70 +
            Dose0to2 * CPF * 10 * [Global].ged0to2 / 70 +
            Dose2to9 * CPF * 3 * [Global].ged2to9 / 70 +
            Dose2to16 * CPF * 3 * [Global].ged2to16 / 70 +
            Dose16to30 * CPF * 1 * [Global].ged16to30 / 70 +
            Dose16to70 * CPF * 1 * [Global].ged16to70 / 70

        Dim result As Double() = {Cancer, ChronicDose, Cm * FIMM * (EF / 365), Cm * FIMM}
        For i As Integer = 0 To 3
            If Double.IsNaN(result(i)) Then result(i) = 0
        Next
        Return result
    End Function

    ''' <summary>
    ''' The risks of a product of an animal fed on the site (pork, poultry), computed as EggsCalc
    ''' computes those of eggs: Cancer, ChronicDose, MMCancerDose and MMChronicDose. Animal names
    ''' the Tier 2 list of intake rates; Da_j, Da_sv and UCF2 are the animal's daily air, water and
    ''' feed intake, VF_dp the soil share of its diet. Any exception, such as a missing Tier 2
    ''' node, goes on to the caller.
    ''' </summary>
    Function FarmAnimalCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal waterConc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal GRAF As Single, ByVal SA As Single, ByVal WV As Single, ByVal VC As Single, ByVal FSW As Single, ByVal LFeed As Single, ByVal LSoil As Single, ByVal L As Single, ByVal Tco As Single, ByVal UF2Leafy As Single, ByVal UF2Exposed As Single, ByVal UF2Protected As Single, ByVal UF2Root As Single, ByVal FLeafy As Single, ByVal FExposed As Single, ByVal FProtected As Single, ByVal FRoot As Single,
                            ByVal Animal As String, ByVal Da_j As Single, ByVal Da_sv As Single, ByVal UCF2 As Single, ByVal VF_dp As Single, ByVal HighEnd As Single(), ByVal Mean As Single()) As Double()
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

        Dim VF_veg As Single = 0

        Try
            Dim EF As Integer = ExposureFrequency(Tier2, RecType, WorkerEF)
            Dim FI As Single() = Rates(IntakePercentile, HighEnd, Mean)
            ' The nursing mother's rate is the 16-30 one.
            Dim FIMM As Single = Rates(MMIntakePercentile, HighEnd, Mean)(4)

            'Overwrites to site specific data
            If Tier2 Then
                'Intake rate of the animal's product in g/kg-d
                If [Global].xmlTier2(0)("PCEIROn").InnerText = "Y" Then
                    ' Entries are in the order 3rd trimester, 0-2, 2-9, 2-16, 16-30, 16-70, and
                    ' each converts to Single. Fewer than six entries, or a non-numeric one,
                    ' throws and the run fails.
                    If IntakePercentile = "HighEnd" Or IntakePercentile = "Mean" Then
                        FI = Array.ConvertAll([Global].xmlTier2(0)(Animal)(IntakePercentile).InnerText.Split(","c), Function(x) CSng(x))
                    End If
                    If MMIntakePercentile = "HighEnd" Or MMIntakePercentile = "Mean" Then
                        FIMM = Array.ConvertAll([Global].xmlTier2(0)(Animal)(MMIntakePercentile).InnerText.Split(","c), Function(x) CSng(x))(4)
                    End If
                End If
            End If

            Dim base_ratio As Double = SoilConc(Tier2, Conc, SD, DepRate, HalfLife)
            Cgrass = CropConc(Conc, DepRate, base_ratio, UF2Leafy, 0.2, 4.5)
            Cexp = CropConc(Conc, DepRate, base_ratio, UF2Exposed, 0.1, 9)
            Cpro = CropConc(Conc, DepRate, base_ratio, UF2Protected, 0, 9)
            Croot = CropConc(Conc, DepRate, base_ratio, UF2Root, 0, 4.5)

            Cair = WaterBodyConc(waterConc, DepRate, SA, WV, VC)

            Cliq = Da_j * Conc
            Csoil_leafshow = Da_sv * FSW * Cair
            ' Cpw and Cgw are held at 0, so they add nothing to BVf.
            Cpw = 0
            Csoil_storage = 1 * UCF2 * LFeed * Cgrass * FLeafy + 1 * UCF2 * LFeed * Cexp * FExposed + 1 * UCF2 * LFeed * Cpro * FProtected + 1 * UCF2 * LFeed * Croot * FRoot
            Cgw = 0
            ' VF_veg is 0, so only the LSoil term counts: for chickens 0.02 * 0.12 = 0.0024 * LSoil
            ' * base_ratio.
            [Is] = ((1 - LSoil) * VF_veg * UCF2 + LSoil * VF_dp * UCF2) * base_ratio
            Dim BVf As Double = (Cliq + Csoil_leafshow + Csoil_storage + Cpw + Cgw + [Is]) * Tco

            Return AgeGroupRisk(BVf * GRAF * L * 10 ^ -6, FI, FIMM, EF, CPF)
        Catch ex As Exception
            Throw
        End Try
    End Function
End Module
