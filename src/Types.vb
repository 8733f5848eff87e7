' Result and flag structures shared by the pathway modules and the risk calculations.

Public Structure InhRisk
    ''' <summary>
    ''' InhRisk holds only Cancer and the two mother's-milk doses, with no ChronicDose field, so it
    ''' has no slot for index 1 of the four values that AgeGroupRisk returns.
    ''' </summary>
    Public Cancer As Double
    Public MMCancerDose As Double
    Public MMChronicDose As Double
End Structure

''' <summary>
''' Each four-field risk structure has the field order of AgeGroupRisk's result, indexes 0 to 3. As
''' a value type, its fields read 0 until they are assigned.
''' </summary>
Public Structure FishRisk
    Public Cancer As Double
    Public ChronicDose As Double
    Public MMCancerDose As Double
    Public MMChronicDose As Double
End Structure

Public Structure EggsRisk
    Public Cancer As Double
    Public ChronicDose As Double
    Public MMCancerDose As Double
    Public MMChronicDose As Double
End Structure

''' <summary>
''' SoilCalc copies the four results into these fields one at a time. On an exception it rethrows,
''' so the caller never receives a partly filled SoilRisk.
''' </summary>
Public Structure SoilRisk
    Public Cancer As Double
    Public ChronicDose As Double
    Public MMCancerDose As Double
    Public MMChronicDose As Double
End Structure

Public Structure DermalRisk
    Public Cancer As Double
    Public ChronicDose As Double
    Public MMCancerDose As Double
    Public MMChronicDose As Double
End Structure

Public Structure WaterRisk
    Public Cancer As Double
    Public ChronicDose As Double
    Public MMCancerDose As Double
    Public MMChronicDose As Double
End Structure

Public Structure ExposedRisk
    Public Cancer As Double
    Public ChronicDose As Double
    Public MMCancerDose As Double
    Public MMChronicDose As Double
End Structure

Public Structure LeafyRisk
    Public Cancer As Double
    Public ChronicDose As Double
    Public MMCancerDose As Double
    Public MMChronicDose As Double
End Structure

Public Structure RootRisk
    Public Cancer As Double
    Public ChronicDose As Double
    Public MMCancerDose As Double
    Public MMChronicDose As Double
End Structure

Public Structure ProtectedRisk
    Public Cancer As Double
    Public ChronicDose As Double
    Public MMCancerDose As Double
    Public MMChronicDose As Double
End Structure

Public Structure BeefRisk
    Public Cancer As Double
    Public ChronicDose As Double
    Public MMCancerDose As Double
    Public MMChronicDose As Double
End Structure

Public Structure DairyRisk
    Public Cancer As Double
    Public ChronicDose As Double
    Public MMCancerDose As Double
    Public MMChronicDose As Double
End Structure

''' <summary>
''' Pork and poultry values come from FarmAnimalCalc through AgeGroupRisk, where any NaN has already
''' been replaced by 0.
''' </summary>
Public Structure PorkRisk
    Public Cancer As Double
    Public ChronicDose As Double
    ''' <summary>
    ''' MMCancerDose is Cm * FIMM * EF / 365 and MMChronicDose is Cm * FIMM. With EF 350, the first
    ''' is about 0.959 times the second.
    ''' </summary>
    Public MMCancerDose As Double
    Public MMChronicDose As Double
End Structure

Public Structure PoultryRisk
    Public Cancer As Double
    Public ChronicDose As Double
    Public MMCancerDose As Double
    Public MMChronicDose As Double
End Structure

''' <summary>
''' These fourteen Boolean flags have the same member names, in the same order, as TOHQoral and as
''' the Double values of TOHIs. Adding a member to only one of the three breaks that match.
''' </summary>
Public Structure TOHQinh
    Public CV As Boolean
    Public CNS As Boolean
    Public IMMUN As Boolean
    Public KIDNEY As Boolean
    Public GILV As Boolean
    Public REPRODEVEL As Boolean
    Public RESP As Boolean
    Public SKIN As Boolean
    Public EYE As Boolean
    Public BONETEETH As Boolean
    Public ENDO As Boolean
    Public BLOOD As Boolean
    Public ODOR As Boolean
    Public GENERAL As Boolean
End Structure

Public Structure TOHQoral
    Public CV As Boolean
    Public CNS As Boolean
    Public IMMUN As Boolean
    Public KIDNEY As Boolean
    Public GILV As Boolean
    Public REPRODEVEL As Boolean
    Public RESP As Boolean
    Public SKIN As Boolean
    Public EYE As Boolean
    Public BONETEETH As Boolean
    Public ENDO As Boolean
    Public BLOOD As Boolean
    Public ODOR As Boolean
    Public GENERAL As Boolean
End Structure

Public Structure TOHIs
    Public CV As Double
    Public CNS As Double
    Public IMMUN As Double
    Public KIDNEY As Double
    Public GILV As Double
    Public REPRODEVEL As Double
    Public RESP As Double
    Public SKIN As Double
    Public EYE As Double
    Public BONETEETH As Double
    Public ENDO As Double
    Public BLOOD As Double
    Public ODOR As Double
    Public GENERAL As Double
End Structure

''' <summary>
''' Holds one percentile string per pathway. Where such a string reaches Rates, only an exact
''' "HighEnd" or "Mean" gives nonzero rates, and any other value gives zeros.
''' </summary>
Public Structure DIntakeP
    Public Inh As String
    Public Soil As String
    Public Derm As String
    Public Water As String
    Public Fish As String
    Public Crop As String
    Public Beef As String
    Public Dairy As String
    Public Pig As String
    Public Chick As String
    Public Egg As String
    Public MMilk As String
End Structure

''' <summary>
''' Has the same members as DIntakeP except MMilk, so it holds eleven strings to DIntakeP's twelve.
''' </summary>
Public Structure MDIntakeP
    Public Inh As String
    Public Soil As String
    Public Derm As String
    Public Water As String
    Public Fish As String
    Public Crop As String
    Public Beef As String
    Public Dairy As String
    Public Pig As String
    Public Chick As String
    Public Egg As String
End Structure
