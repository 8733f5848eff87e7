''' <summary>
''' Poultry: FarmAnimalCalc of Pathway.vb, the computation taken from Eggs.vb's, with Eggs.vb's
''' chicken constants and the poultry intake rates. Failures go on to the caller.
''' </summary>
Module Poultry
    'Poultry.vb
    ' Purpose:  To calculate the poultry risk
    ' Inputs:   Concentration, slop factor, reference concentrations
    '           receptor information, and other misc. parameters.
    ' Returns:  A PoultryRisk structure containing the both the risks from poultry and
    '           mother's milk to the given receptor
    Function PoultryCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal waterConc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal GRAF As Single, ByVal SA As Single, ByVal WV As Single, ByVal VC As Single, ByVal FSW As Single, ByVal LFeed As Single, ByVal LSoil As Single, ByVal L As Single, ByVal Tco As Single, ByVal UF2Leafy As Single, ByVal UF2Exposed As Single, ByVal UF2Protected As Single, ByVal UF2Root As Single, ByVal FLeafy As Single, ByVal FExposed As Single, ByVal FProtected As Single, ByVal FRoot As Single) As PoultryRisk
        Dim result As PoultryRisk
        'Chicken constants and default intake rates of poultry in g/kg-d
        Dim r As Double() = FarmAnimalCalc(Tier2, Conc, waterConc, CPF, RecType, WorkerEF, SD, DepRate, IntakePercentile, MMIntakePercentile, HalfLife, GRAF, SA, WV, VC, FSW, LFeed, LSoil, L, Tco, UF2Leafy, UF2Exposed, UF2Protected, UF2Root, FLeafy, FExposed, FProtected, FRoot,
                                           "Chicken", 0.4, 0.23, 0.12, 0.02, {2.4, 5.4, 3.8, 3.2, 2.4, 2.0}, {0.85, 1.9, 1.3, 1.1, 0.85, 0.7})
        result.Cancer = r(0)
        result.ChronicDose = r(1)
        result.MMCancerDose = r(2)
        result.MMChronicDose = r(3)
        Return result
    End Function

End Module
