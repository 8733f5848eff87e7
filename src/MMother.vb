''' <summary>
''' Mother's milk: the nursing mother's inhaled and ingested doses pass into her milk, which the
''' infant drinks in the 0-2 age group. Failures come back as zeros.
''' </summary>
Module MMother
    'MMother.vb
    ' Purpose:  To calculate the mother's milk risk
    ' Inputs:   Slope factor, milk transfer coefficients and the mother's
    '           inhaled and ingested doses.
    ' Returns:  The infant's cancer risk or chronic dose

    ''' <summary>
    ''' The infant's cancer risk. The mother's doses already carry EF, and the infant drinks milk
    ''' in the 0-2 group only.
    ''' </summary>
    Function MMotherCancerCalc(ByVal Tier2 As Boolean, ByVal CPF As Single, ByVal CalcType As String, ByVal IntakePercentile As String, ByVal TcoInh As Single, ByVal TcoOral As Single, ByVal InhDose As Double, ByVal OralDose As Double) As Double
        Try
            Dim Cancer As Double = MMotherChronicCalc(CalcType, IntakePercentile, TcoInh, TcoOral, InhDose, OralDose) * CPF * 10 * [Global].ged0to2 / 70
            If Double.IsNaN(Cancer) Then Cancer = 0
            Return Cancer
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' The infant's dose, which the caller divides by the oral reference value.
    ''' </summary>
    Function MMotherChronicCalc(ByVal CalcType As String, ByVal IntakePercentile As String, ByVal TcoInh As Single, ByVal TcoOral As Single, ByVal InhDose As Double, ByVal OralDose As Double) As Double
        Dim BMIR As Single

        Try
            'Default infant breast-milk intake in kg/kg-d. Any other percentile leaves it at 0.
            Select Case IntakePercentile
                Case "HighEnd"
                    BMIR = 0.1535
                Case "Mean"
                    BMIR = 0.1007
            End Select

            Dim Dose As Double = (TcoInh * InhDose + TcoOral * OralDose) * BMIR
            If Double.IsNaN(Dose) Then Dose = 0
            Return Dose
        Catch ex As Exception
            Return 0
        End Try
    End Function

End Module
