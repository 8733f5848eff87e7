''' <summary>
''' Soil ingestion: the deposited air concentration builds up in the soil mixing layer, and each age
''' group ingests that soil. Failures go on to the caller.
''' </summary>
Module Soil
    'Soil.vb
    ' Purpose:  To calculate the soil ingestion risk
    ' Inputs:   Concentration, slop factor, reference concentrations
    '           receptor information, and other misc. parameters.
    ' Returns:  A SoilRisk structure containing the both the risks from soil and
    '           mother's milk to the given receptor
    Function SoilCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal GRAF As Single) As SoilRisk
        Dim result As SoilRisk

        'Default soil ingestion rates in mg/kg-d
        Dim HighEnd As Single() = {1.4, 40, 20, 10, 1.4, 1.4}
        Dim Mean As Single() = {0.7, 20, 10, 5, 0.7, 0.7}

        Try
            Dim EF As Integer = ExposureFrequency(Tier2, RecType, WorkerEF)
            Dim Cs As Double = SoilConc(Tier2, Conc, SD, DepRate, HalfLife)

            ' Soil in µg/kg times mg/kg-day of soil gives 10^-9.
            Dim r As Double() = AgeGroupRisk(Cs * GRAF * 10 ^ -9, Rates(IntakePercentile, HighEnd, Mean), Rates(MMIntakePercentile, HighEnd, Mean)(4), EF, CPF)
            result.Cancer = r(0)
            result.ChronicDose = r(1)
            result.MMCancerDose = r(2)
            result.MMChronicDose = r(3)
        Catch ex As Exception
            ' Any exception, such as a missing Tier 2 node, goes on to the caller.
            Throw
        End Try
        Return result
    End Function

End Module
