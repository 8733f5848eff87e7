''' <summary>
''' Pork: FarmAnimalCalc of Pathway.vb, the computation taken from Eggs.vb's, with the pig's
''' constants and the pork intake rates. Failures go on to the caller.
''' </summary>
Module Pork
    'Pork.vb
    ' Purpose:  To calculate the pork risk
    ' Inputs:   Concentration, slop factor, reference concentrations
    '           receptor information, and other misc. parameters.
    ' Returns:  A PorkRisk structure containing the both the risks from pork and
    '           mother's milk to the given receptor
    Function PorkCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal waterConc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal GRAF As Single, ByVal SA As Single, ByVal WV As Single, ByVal VC As Single, ByVal FSW As Single, ByVal LFeed As Single, ByVal LSoil As Single, ByVal L As Single, ByVal Tco As Single, ByVal UF2Leafy As Single, ByVal UF2Exposed As Single, ByVal UF2Protected As Single, ByVal UF2Root As Single, ByVal FLeafy As Single, ByVal FExposed As Single, ByVal FProtected As Single, ByVal FRoot As Single) As PorkRisk
        Dim result As PorkRisk
        'Pig constants and default intake rates of pork in g/kg-d
        Dim r As Double() = FarmAnimalCalc(Tier2, Conc, waterConc, CPF, RecType, WorkerEF, SD, DepRate, IntakePercentile, MMIntakePercentile, HalfLife, GRAF, SA, WV, VC, FSW, LFeed, LSoil, L, Tco, UF2Leafy, UF2Exposed, UF2Protected, UF2Root, FLeafy, FExposed, FProtected, FRoot,
                                           "Pig", 8.2, 8.7, 3.4, 0.04, {1.6, 3.3, 2.4, 2.0, 1.6, 1.3}, {0.55, 1.2, 0.85, 0.7, 0.55, 0.45})
        result.Cancer = r(0)
        result.ChronicDose = r(1)
        result.MMCancerDose = r(2)
        result.MMChronicDose = r(3)
        Return result
    End Function

End Module
