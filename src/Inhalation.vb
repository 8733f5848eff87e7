Module Inhalation
    ''' <summary>
    ''' Returns the summed age-group cancer dose plus two multimetal doses. An exception in the
    ''' calculation goes on to the caller.
    ''' </summary>
    Function InhalationCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal AdjFactor As Single, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal DBRType As String, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal FAH0to16Flag As Boolean, ByVal FAH16to70Flag As Boolean) As InhRisk
        Dim InhDose As InhRisk
        Dim Child3rdTrimDBR As Double
        Dim Child0to2DBR As Double
        Dim Child2to9DBR As Double
        Dim Child2to16DBR As Double
        Dim Adult16to30DBR As Double
        Dim Adult16to70DBR As Double
        Dim Child3rdTrimCancer As Double
        Dim Child0to2Cancer As Double
        Dim Child2to9Cancer As Double
        Dim Child2to16Cancer As Double
        Dim Adult16to30Cancer As Double
        Dim Adult16to70Cancer As Double
        Dim Child3rdTrimFAH As Single
        Dim Child0to2FAH As Single
        Dim Child2to9FAH As Single
        Dim Child2to16FAH As Single
        Dim Adult16to30FAH As Single
        Dim Adult16to70FAH As Single
        Dim EF As Integer = 350
        Dim Child3rdTrimIR As Single
        Dim Child0to2IR As Single
        Dim Child2to9IR As Single
        Dim Child2to16IR As Single
        Dim Child16to30IR As Single
        Dim Adult16to70IR As Single
        Dim MMChild16to30MMIR As Single
        Dim MMCancerDose As Double
        Dim MMChronicDose As Double

        Try
            'Exposure Frequency Calc                        'Worker exposure frequency can be modified for use in non-occupational settings (25% reduction)
            'EF: 250 is a standard value for occupational exposure, 350 days for residential
            If RecType = "Worker" Then EF = 250 Else AdjFactor = 1 'Concentration Adjustment can only be used for worker receptor
            ' The override is for workers only, so other receptors keep the AdjFactor of 1 and
            ' their EF. Val gives 0 for text that doesn't start with a number, which zeroes every
            ' non-multimetal dose.
            If RecType = "Worker" AndAlso xmlPathways(0)("Inhalation")("UseAdj").InnerText = "Y" Then
                AdjFactor = Val(xmlPathways(0)("Inhalation")("GLCAdjustmentFactor").InnerText)
                ' EF is an Integer, so a fractional WorkerEF is rounded to whole days, with halves
                ' going to the even number (187.5 becomes 188).
                EF = WorkerEF   'Only used with 2-Mile, otherwise hard coded to 250
            End If


            ' An unmatched DBRType, IntakePercentile or MMIntakePercentile leaves the matching
            ' rates at 0. The doses then come out as 0 with no error.
            Select Case DBRType
                Case "LongTerm24HR"

                    Select Case IntakePercentile
                        Case "HighEnd"          'Active Sleeper - Long-Term
                            Child3rdTrimIR = 361                        '95 percentile. Children F3octyears
                            Child0to2IR = 1090
                            Child2to9IR = 861
                            Child2to16IR = 745
                            Child16to30IR = 335                     '95 percentile. Aldults F16-30years
                            Adult16to70IR = 290
                        Case "Mean"             'Active Sleeper - Long-Term
                            Child3rdTrimIR = 225
                            Child0to2IR = 658
                            Child2to9IR = 535
                            Child2to16IR = 452
                            Child16to30IR = 210                     'Mean. Aldults F16-30years
                            Adult16to70IR = 185
                    End Select

                    Select Case MMIntakePercentile
                        Case "HighEnd"          'Active Sleeper - Long-Term
                            ' In every table the multimetal rate equals that table's 16-30 rate.
                            ' It follows MMIntakePercentile, though, so it can come from a
                            ' different percentile than the cancer rates.
                            MMChild16to30MMIR = 335                 'Child/Adult Females 16-30 95th percentile
                        Case "Mean"             'Active Sleeper - Long-Term
                            MMChild16to30MMIR = 210             'Child/Adult Females 16-30 mean
                    End Select

                ' The mean values match LongTerm24HR. Only the HighEnd rates from the 2-9 group
                ' onward differ.
                Case "RMP"

                    Select Case IntakePercentile
                        Case "HighEnd"          'Active Sleeper - changed to comply with the Oct 2020 update to the Guidance table 7-3
                            Child3rdTrimIR = 361                        '95 percentile. Children F3octyears
                            Child0to2IR = 1090
                            Child2to9IR = 631
                            Child2to16IR = 572
                            Child16to30IR = 261                     '95 percentile. Aldults F16-30years
                            Adult16to70IR = 233
                        Case "Mean"             'Active Sleeper
                            Child3rdTrimIR = 225
                            Child0to2IR = 658
                            Child2to9IR = 535
                            Child2to16IR = 452
                            Child16to30IR = 210                     'Mean. Aldults F16-30years
                            Adult16to70IR = 185
                    End Select

                    Select Case MMIntakePercentile
                        Case "HighEnd"          'Active Sleeper
                            MMChild16to30MMIR = 261                 'Child/Adult Females 16-30 95th percentile - changed to comply with the Oct 2020 update to the Guidance table 7-3
                        Case "Mean"             'Active Sleeper
                            MMChild16to30MMIR = 210             'Child/Adult Females 16-30 mean
                    End Select

                Case "SedentaryPassive8HR"                                      'Sedentary Sleeper

                    Select Case IntakePercentile
                        Case "HighEnd"
                            Child3rdTrimIR = 40                        '95 percentile. Children F3octyears
                            Child0to2IR = 250
                            Child2to9IR = 140
                            Child2to16IR = 120
                            Child16to30IR = 40                     '95 percentile. Aldults F16-30years
                            Adult16to70IR = 40
                        Case "Mean"
                            Child3rdTrimIR = 30
                            Child0to2IR = 200
                            Child2to9IR = 100
                            Child2to16IR = 80
                            Child16to30IR = 30                     'Mean. Aldults F16-30years
                            Adult16to70IR = 30
                    End Select

                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            MMChild16to30MMIR = 40                 'Child/Adult Females 16-30 95th percentile
                        Case "Mean"
                            MMChild16to30MMIR = 30             'Child/Adult Females 16-30 mean
                    End Select

                Case "Light8HR"
                    Select Case IntakePercentile
                        Case "HighEnd"
                            Child3rdTrimIR = 100                        '95 percentile. Children F3octyears
                            Child0to2IR = 600
                            Child2to9IR = 340
                            Child2to16IR = 270
                            Child16to30IR = 100                     '95 percentile. Aldults F16-30years
                            Adult16to70IR = 100
                        Case "Mean"
                            Child3rdTrimIR = 80
                            Child0to2IR = 490
                            Child2to9IR = 250
                            Child2to16IR = 200
                            Child16to30IR = 80                     'Mean. Aldults F16-30years
                            Adult16to70IR = 80
                    End Select

                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            MMChild16to30MMIR = 100                 'Child/Adult Females 16-30 95th percentile
                        Case "Mean"
                            MMChild16to30MMIR = 80             'Child/Adult Females 16-30 mean
                    End Select

                Case "Moderate8HR"                      'Active Sleeper
                    Select Case IntakePercentile
                        Case "HighEnd"
                            Child3rdTrimIR = 240                        '95 percentile. Children F3octyears
                            Child0to2IR = 1200
                            Child2to9IR = 640
                            Child2to16IR = 520
                            Child16to30IR = 240                     '95 percentile. Aldults F16-30years
                            Adult16to70IR = 230
                        Case "Mean"
                            Child3rdTrimIR = 170
                            Child0to2IR = 890
                            Child2to9IR = 470
                            Child2to16IR = 380
                            Child16to30IR = 170                     'Mean. Aldults F16-30years
                            Adult16to70IR = 170
                    End Select

                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            MMChild16to30MMIR = 240                 'Child/Adult Females 16-30 95th percentile
                        Case "Mean"
                            MMChild16to30MMIR = 170             'Child/Adult Females 16-30 mean
                    End Select

            End Select


            'Fraction of Time at Home Calc
            If FAH0to16Flag = True Then
                'Values specified in Guidance dated March 2015
                Child3rdTrimFAH = 0.85           '50 percentile for children. mode = 1.0
                Child0to2FAH = 0.85
                Child2to9FAH = 0.72
                Child2to16FAH = 0.72
            Else                                                'Refer to Guidance dated March 2015 Table 9-2 (Page 9-20)
                Child3rdTrimFAH = 1
                Child0to2FAH = 1                                 'Default Fractions of Time at Home
                Child2to9FAH = 1
                Child2to16FAH = 1
            End If

            If FAH16to70Flag = True Then
                Adult16to30FAH = 0.73
                Adult16to70FAH = 0.73
            Else
                Adult16to30FAH = 1
                Adult16to70FAH = 1
            End If


            ' Tier2 values are read after the defaults and the time-at-home flags, so when
            ' switched on they replace both.
            If Tier2 = True Then 'If Tier2 then Tier2 inhalation values values from multichem parameters override defaults
                If xmlTier2(0)("Inhalation")("IROn").InnerText = "Y" Then
                    ' Tier2 rates are only loaded when IntakePercentile is exactly "HighEnd" or
                    ' "Mean". Any other value keeps the table rates chosen above.
                    Select Case IntakePercentile
                        Case "HighEnd"
                            'write values to list, then evaluate and assign values to the correct variable
                            Dim SS As String = xmlTier2(0)("Inhalation")("HighEnd").InnerText
                            ' The list must hold six comma-separated values in age-group order.
                            ' Fewer entries throw on indexing, and empty text splits into a single
                            ' entry, so the run fails.
                            Dim words As New List(Of String)(SS.Split(","c))
                            ' Each string is converted to Single implicitly. Non-numeric text
                            ' throws, and the catch block passes it on.
                            Child3rdTrimIR = words(0)
                            Child0to2IR = words(1)
                            Child2to9IR = words(2)
                            Child2to16IR = words(3)
                            Child16to30IR = words(4)
                            Adult16to70IR = words(5)

                        Case "Mean"
                            'write values to list, then evaluate and assign values to the correct variable
                            Dim SS As String = xmlTier2(0)("Inhalation")("Mean").InnerText
                            Dim words As New List(Of String)(SS.Split(","c))
                            Child3rdTrimIR = words(0)
                            Child0to2IR = words(1)
                            Child2to9IR = words(2)
                            Child2to16IR = words(3)
                            Child16to30IR = words(4)
                            Adult16to70IR = words(5)
                    End Select

                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            'write values to list, then evaluate and assign values to the correct variable
                            Dim SS As String = xmlTier2(0)("Inhalation")("HighEnd").InnerText
                            Dim words As New List(Of String)(SS.Split(","c))
                            ' Multimetal doses take the fifth entry, the 16-30 value of the same
                            ' list.
                            MMChild16to30MMIR = words(4)

                        Case "Mean"
                            'write values to list, then evaluate and assign values to the correct variable
                            Dim SS As String = xmlTier2(0)("Inhalation")("Mean").InnerText
                            Dim words As New List(Of String)(SS.Split(","c))
                            MMChild16to30MMIR = words(4)
                    End Select
                End If

                If xmlTier2(0)("Inhalation")("FAHOn").InnerText = "Y" Then
                    'write values to list, then evaluate and assign values to the correct variable
                    Dim SS As String = xmlTier2(0)("Inhalation")("FAH").InnerText
                    Dim words As New List(Of String)(SS.Split(","c))
                    Child3rdTrimFAH = CType(words(0), Single)
                    Child0to2FAH = CType(words(1), Single)
                    Child2to9FAH = CType(words(2), Single)
                    Child2to16FAH = CType(words(3), Single)
                    Adult16to30FAH = CType(words(4), Single)
                    Adult16to70FAH = CType(words(5), Single)
                End If
            End If

            'Individual Components of Inhalation Dose (for non-MultiMetal Chems)
            Child3rdTrimDBR = Conc * AdjFactor * Child3rdTrimIR * 1 * (EF / 365) * (1 / 1000000)           'Timing of Q*/u for average child weighted for 3rd Trimester. (1/1000000) = ug/m3 to mg/m3 conversion
            Child0to2DBR = Conc * AdjFactor * Child0to2IR * 1 * (EF / 365) * (1 / 1000000)                 'Timing of Q*/u for average child weighted for 0 to 2 yr. old
            Child2to9DBR = Conc * AdjFactor * Child2to9IR * 1 * (EF / 365) * (1 / 1000000)                 'Timing of Q*/u for average child weighted for 2 to 9 yr. old
            Child2to16DBR = Conc * AdjFactor * Child2to16IR * 1 * (EF / 365) * (1 / 1000000)               'Timing of Q*/u for average child weighted for 2 to 16 yr. old
            Adult16to30DBR = Conc * AdjFactor * Child16to30IR * 1 * (EF / 365) * (1 / 1000000)           'Timing of Q*/u for average young adult weighted for 16 to 30 yr. old
            Adult16to70DBR = Conc * AdjFactor * Adult16to70IR * 1 * (EF / 365) * (1 / 1000000)              'Timing of Q*/u for average adult weighted for 16 to 70 yr. old
            'Individual components for Multimetal Chems
            MMCancerDose = Conc * MMChild16to30MMIR * 1 * (EF / 365) * (1 / 1000000)                   'No weighting applied. Center or 16-70 year old age group = 30 year old
            ' The chronic multimetal dose also leaves out EF, so it assumes exposure on every day
            ' of the year.
            MMChronicDose = Conc * MMChild16to30MMIR * 1 * (1 / 1000000)                               'No weighting applied. Center or 2-16 year old age group = 9 year old

            'Calculate 30 yr Inhalation Dose in mg/m3*day
            'Inhalation Dose (mg/m3-day) = Conc(ug/m3) * IR(m3/hr) * Fraction of time at home * AT * % of time spent per location * EF(350 days) * EL (30yr)* 1e-3 mg/ug
            'For this method, the units cancel out to mg/m3-day.
            'Child Resides at site: mg/m3*day = mg/m3 * m3/day * (unitless)

            'Calculated in ug/m3-day

            Child3rdTrimCancer = Child3rdTrimDBR * CPF * 10 * ged3rdTrimester / 70 * Child3rdTrimFAH
            Child0to2Cancer = Child0to2DBR * CPF * 10 * ged0to2 / 70 * Child0to2FAH
            Child2to9Cancer = Child2to9DBR * CPF * 3 * ged2to9 / 70 * Child2to9FAH
            Child2to16Cancer = Child2to16DBR * CPF * 3 * ged2to16 / 70 * Child2to16FAH
            Adult16to30Cancer = Adult16to30DBR * CPF * 1 * ged16to30 / 70 * Adult16to30FAH
            Adult16to70Cancer = Adult16to70DBR * CPF * 1 * ged16to70 / 70 * Adult16to70FAH
            InhDose.Cancer = Child3rdTrimCancer + Child0to2Cancer + Child2to9Cancer + Child2to16Cancer + Adult16to30Cancer + Adult16to70Cancer
            InhDose.MMCancerDose = MMCancerDose
            InhDose.MMChronicDose = MMChronicDose

            'Correct for NaN
            If Double.IsNaN(InhDose.Cancer) = True Then InhDose.Cancer = 0
            If Double.IsNaN(InhDose.MMCancerDose) = True Then InhDose.MMCancerDose = 0
            If Double.IsNaN(InhDose.MMChronicDose) = True Then InhDose.MMChronicDose = 0

            InhalationCalc = InhDose

        Catch ex As Exception
            ' Any exception lands here, including a missing settings node, a short Tier2 list or
            ' text that won't convert. It goes on to the caller, so the run fails instead of
            ' reporting zero doses that look the same as a real zero dose.
            Throw
        End Try
    End Function

End Module
