''' <summary>
''' Home-grown crops: leafy, exposed, protected and root crops take up the deposition and the soil
''' concentration as Eggs.vb's feed crops do. Failures go on to the caller.
''' </summary>
Module Crops
    'Crops.vb
    ' Purpose:  To calculate the home-grown crop risks
    ' Inputs:   Concentration, slop factor, reference concentrations
    '           receptor information, and other misc. parameters.
    ' Returns:  A structure per crop containing the both the risks from that crop and
    '           mother's milk to the given receptor
    ' Notes:    The crops differ only in their concentration and intake rates (g/kg-d),
    '           so CropCalc does the work of all four.
    Function ExposedCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal GRAF As Single, ByVal UF2 As Single, ByVal L As Single) As ExposedRisk
        Dim result As ExposedRisk
        Dim r As Double() = CropCalc(Tier2, Conc, CPF, RecType, WorkerEF, SD, DepRate, IntakePercentile, MMIntakePercentile, HalfLife, GRAF, UF2, L, 0.1, 9,
                                     {5.4, 14, 9.3, 7.5, 5.4, 5.0}, {1.9, 4.9, 3.2, 2.6, 1.9, 1.7})
        result.Cancer = r(0)
        result.ChronicDose = r(1)
        result.MMCancerDose = r(2)
        result.MMChronicDose = r(3)
        Return result
    End Function

    Function LeafyCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal GRAF As Single, ByVal UF2 As Single, ByVal L As Single) As LeafyRisk
        Dim result As LeafyRisk
        Dim r As Double() = CropCalc(Tier2, Conc, CPF, RecType, WorkerEF, SD, DepRate, IntakePercentile, MMIntakePercentile, HalfLife, GRAF, UF2, L, 0.2, 4.5,
                                     {2.9, 6.4, 4.5, 3.6, 2.9, 3.0}, {1.0, 2.2, 1.5, 1.2, 1.0, 1.0})
        result.Cancer = r(0)
        result.ChronicDose = r(1)
        result.MMCancerDose = r(2)
        result.MMChronicDose = r(3)
        Return result
    End Function

    Function RootCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal GRAF As Single, ByVal UF2 As Single, ByVal L As Single) As RootRisk
        Dim result As RootRisk
        Dim r As Double() = CropCalc(Tier2, Conc, CPF, RecType, WorkerEF, SD, DepRate, IntakePercentile, MMIntakePercentile, HalfLife, GRAF, UF2, L, 0, 4.5,
                                     {3.3, 8.4, 5.6, 4.5, 3.3, 3.0}, {1.1, 2.9, 2.0, 1.6, 1.1, 1.0})
        result.Cancer = r(0)
        result.ChronicDose = r(1)
        result.MMCancerDose = r(2)
        result.MMChronicDose = r(3)
        Return result
    End Function

    Function ProtectedCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal GRAF As Single, ByVal UF2 As Single, ByVal L As Single) As ProtectedRisk
        Dim result As ProtectedRisk
        Dim r As Double() = CropCalc(Tier2, Conc, CPF, RecType, WorkerEF, SD, DepRate, IntakePercentile, MMIntakePercentile, HalfLife, GRAF, UF2, L, 0, 9,
                                     {3.3, 9.4, 6.3, 5.0, 3.3, 3.1}, {1.2, 3.3, 2.2, 1.8, 1.2, 1.1})
        result.Cancer = r(0)
        result.ChronicDose = r(1)
        result.MMCancerDose = r(2)
        result.MMChronicDose = r(3)
        Return result
    End Function

    ''' <summary>
    ''' A crop's results: Intercept and Weathering set its share of the deposition (Pathway.CropConc),
    ''' HighEnd and Mean its intake rates, L the home-grown fraction. Any exception goes on to the caller.
    ''' </summary>
    Private Function CropCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal GRAF As Single, ByVal UF2 As Single, ByVal L As Single, ByVal Intercept As Double, ByVal Weathering As Double, ByVal HighEnd As Single(), ByVal Mean As Single()) As Double()
        Try
            Dim EF As Integer = ExposureFrequency(Tier2, RecType, WorkerEF)
            Dim Ccrop As Double = CropConc(Conc, DepRate, SoilConc(Tier2, Conc, SD, DepRate, HalfLife), UF2, Intercept, Weathering)
            Return AgeGroupRisk(Ccrop * GRAF * L * 10 ^ -6, Rates(IntakePercentile, HighEnd, Mean), Rates(MMIntakePercentile, HighEnd, Mean)(4), EF, CPF)
        Catch ex As Exception
            Throw
        End Try
    End Function

End Module
