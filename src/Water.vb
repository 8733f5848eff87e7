''' <summary>
''' Drinking water: the deposition into a water body of the given size and turnover, as Fish.vb's
''' water concentration without BAF. Failures go on to the caller.
''' </summary>
Module Water
    'Water.vb
    ' Purpose:  To calculate the drinking water risk
    ' Inputs:   Concentration, slop factor, reference concentrations
    '           receptor information, and other misc. parameters.
    ' Returns:  A WaterRisk structure containing the both the risks from water and
    '           mother's milk to the given receptor
    Function WaterCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal SA As Single, ByVal WV As Single, ByVal VC As Single, ByVal L As Single) As WaterRisk
        Dim result As WaterRisk

        'Default drinking water ingestion rates in ml/kg-d
        Dim HighEnd As Single() = {45, 110, 60, 50, 45, 45}
        Dim Mean As Single() = {17, 50, 25, 20, 17, 18}

        Try
            Dim EF As Integer = ExposureFrequency(Tier2, RecType, WorkerEF)
            Dim Cw As Double = WaterBodyConc(Conc, DepRate, SA, WV, VC)

            ' L is the fraction of the water from the contaminated source.
            Dim r As Double() = AgeGroupRisk(Cw * L * 10 ^ -6, Rates(IntakePercentile, HighEnd, Mean), Rates(MMIntakePercentile, HighEnd, Mean)(4), EF, CPF)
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
