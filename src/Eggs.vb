''' <summary>
''' Every result comes back as a number. Exceptions and NaN become 0 rather than errors, so a failed
''' run looks the same as zero risk.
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
        'Chicken constants and default intake rates of eggs in g/kg-d
        Dim r As Double() = FarmAnimalCalc(Tier2, Conc, waterConc, CPF, RecType, WorkerEF, SD, DepRate, IntakePercentile, MMIntakePercentile, HalfLife, GRAF, SA, WV, VC, FSW, LFeed, LSoil, L, Tco, UF2Leafy, UF2Exposed, UF2Protected, UF2Root, FLeafy, FExposed, FProtected, FRoot,
                                           "Egg", 0.4, 0.23, 0.12, 0.02, {4.2, 15, 9.4, 8.1, 4.2, 3.4}, {1.6, 6.1, 3.9, 3.1, 1.6, 1.3})
        result.Cancer = r(0)
        result.ChronicDose = r(1)
        result.MMCancerDose = r(2)
        result.MMChronicDose = r(3)
        Return result
    End Function

    ''' <summary>
    ''' The risks of a product of an animal fed on the site (eggs, pork, poultry): Cancer,
    ''' ChronicDose, MMCancerDose and MMChronicDose. Animal names the Tier 2 list of intake rates;
    ''' Da_j, Da_sv and UCF2 are the animal's daily air, water and feed intake, VF_dp the soil share
    ''' of its diet. Any exception, such as a missing Tier 2 node, gives all zeros.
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
                    ' throws and the function returns all zeros.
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
            Return New Double(3) {}
        End Try
    End Function

End Module
