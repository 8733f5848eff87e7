''' <summary>
''' Dermal absorption of the soil that the deposition builds up, with the daily load of the
''' climate. Failures go on to the caller.
''' </summary>
Module Dermal
    'Dermal.vb
    ' Purpose:  To calculate the dermal risk
    ' Inputs:   Concentration, slop factor, reference concentrations
    '           receptor information, and other misc. parameters.
    ' Returns:  A DermalRisk structure containing the both the risks from dermal
    '           absorption and mother's milk to the given receptor
    Function DermalCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal SD As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal ABS As Single, ByVal Climate As String) As DermalRisk
        Dim result As DermalRisk

        'Default daily dermal loads in mg/kg-d of a warm climate
        Dim HighEnd As Single() = {6.3, 18, 16, 13, 6.3, 6.3}
        Dim Mean As Single() = {3.2, 9, 8, 6.5, 3.2, 3.2}
        ' Skin is exposed 270 of 365 days in a mixed climate and 185 in a cold one. Any other text
        ' leaves the load at 0.
        Dim ClimateFactor As Single
        Select Case Climate
            Case "Warm"
                ClimateFactor = 1
            Case "Mixed"
                ClimateFactor = 0.74
            Case "Cold"
                ClimateFactor = 0.51
        End Select

        Try
            ' There is no WorkerEF argument: a worker gets 250 days, as in Inhalation.vb.
            Dim EF As Integer = ExposureFrequency(Tier2, RecType, 250)
            Dim Cs As Double = SoilConc(Tier2, Conc, SD, DepRate, HalfLife)

            Dim r As Double() = AgeGroupRisk(Cs * ClimateFactor * ABS * 10 ^ -9, Rates(IntakePercentile, HighEnd, Mean), Rates(MMIntakePercentile, HighEnd, Mean)(4), EF, CPF)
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
