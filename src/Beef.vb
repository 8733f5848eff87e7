''' <summary>
''' Beef: cattle breathe the air, drink the water body and graze the pasture and its soil. Failures
''' go on to the caller.
''' </summary>
Module Beef
    'Beef.vb
    ' Purpose:  To calculate the beef risk
    ' Inputs:   Concentration, slop factor, reference concentrations
    '           receptor information, and other misc. parameters.
    ' Returns:  A BeefRisk structure containing the both the risks from beef and
    '           mother's milk to the given receptor
    Function BeefCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal waterConc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal GRAF As Single, ByVal SA As Single, ByVal WV As Single, ByVal VC As Single, ByVal FSW As Single, ByVal LFeed As Single, ByVal LGrazing As Single, ByVal L As Single, ByVal UF2 As Single, ByVal Tco As Single) As BeefRisk
        Dim result As BeefRisk
        'Beef cattle constants and default intake rates of beef in g/kg-d
        Dim r As Double() = CattleCalc(Tier2, Conc, waterConc, CPF, RecType, WorkerEF, SD, DepRate, IntakePercentile, MMIntakePercentile, HalfLife, GRAF, SA, WV, VC, FSW, LFeed, LGrazing, L, UF2, Tco,
                                       107, 45, 8.7, 0.05, {3.2, 8.0, 5.4, 4.4, 3.2, 2.6}, {1.1, 2.8, 1.9, 1.5, 1.1, 0.9})
        result.Cancer = r(0)
        result.ChronicDose = r(1)
        result.MMCancerDose = r(2)
        result.MMChronicDose = r(3)
        Return result
    End Function

    ''' <summary>
    ''' The risks of beef or dairy: Cancer, ChronicDose, MMCancerDose and MMChronicDose. Da_j,
    ''' Da_sv and UCF2 are the animal's daily air, water and feed intake, VF_dp the soil share of
    ''' its diet. Any exception, such as a missing Tier 2 node, goes on to the caller.
    ''' </summary>
    Function CattleCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal waterConc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal GRAF As Single, ByVal SA As Single, ByVal WV As Single, ByVal VC As Single, ByVal FSW As Single, ByVal LFeed As Single, ByVal LGrazing As Single, ByVal L As Single, ByVal UF2 As Single, ByVal Tco As Single,
                        ByVal Da_j As Single, ByVal Da_sv As Single, ByVal UCF2 As Single, ByVal VF_dp As Single, ByVal HighEnd As Single(), ByVal Mean As Single()) As Double()
        Try
            Dim EF As Integer = ExposureFrequency(Tier2, RecType, WorkerEF)
            Dim base_ratio As Double = SoilConc(Tier2, Conc, SD, DepRate, HalfLife)
            Dim Cgrass As Double = CropConc(Conc, DepRate, base_ratio, UF2, 0.2, 4.5)
            Dim Cair As Double = WaterBodyConc(waterConc, DepRate, SA, WV, VC)

            ' Air, water, pasture and the soil eaten while grazing.
            Dim BVf As Double = Tco * (Da_j * Conc + Da_sv * FSW * Cair + UCF2 * (LGrazing + LFeed) * Cgrass + UCF2 * LGrazing * VF_dp * base_ratio)

            Return AgeGroupRisk(BVf * GRAF * L * 10 ^ -6, Rates(IntakePercentile, HighEnd, Mean), Rates(MMIntakePercentile, HighEnd, Mean)(4), EF, CPF)
        Catch ex As Exception
            Throw
        End Try
    End Function

End Module
