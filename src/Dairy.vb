''' <summary>
''' Dairy: Beef.vb's computation (CattleCalc) with the dairy cattle's constants and the dairy
''' intake rates. Failures go on to the caller.
''' </summary>
Module Dairy
    'Dairy.vb
    ' Purpose:  To calculate the dairy risk
    ' Inputs:   Concentration, slop factor, reference concentrations
    '           receptor information, and other misc. parameters.
    ' Returns:  A DairyRisk structure containing the both the risks from dairy and
    '           mother's milk to the given receptor
    Function DairyCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal waterConc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal GRAF As Single, ByVal SA As Single, ByVal WV As Single, ByVal VC As Single, ByVal FSW As Single, ByVal LFeed As Single, ByVal LGrazing As Single, ByVal L As Single, ByVal UF2 As Single, ByVal Tco As Single) As DairyRisk
        Dim result As DairyRisk
        'Dairy cattle constants and default intake rates of dairy products in g/kg-d
        Dim r As Double() = CattleCalc(Tier2, Conc, waterConc, CPF, RecType, WorkerEF, SD, DepRate, IntakePercentile, MMIntakePercentile, HalfLife, GRAF, SA, WV, VC, FSW, LFeed, LGrazing, L, UF2, Tco,
                                       122, 80, 22, 0.05, {20, 95, 45, 35, 20, 14}, {7, 33, 16, 12, 7, 5})
        result.Cancer = r(0)
        result.ChronicDose = r(1)
        result.MMCancerDose = r(2)
        result.MMChronicDose = r(3)
        Return result
    End Function

End Module
