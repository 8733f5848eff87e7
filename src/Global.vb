Imports System.Xml

''' <summary>
''' These shared fields are read by the calculations. xmlTier2 must be loaded before any Tier 2 run,
''' or the lookups throw and the run fails.
''' </summary>
Public Class [Global]
    Public Shared Tier2WWC As String = ""
    Public Shared xmlTitle As XmlNodeList
    Public Shared xmlMode As XmlNodeList
    Public Shared xmlGLCList As XmlNodeList
    Public Shared xmlPollutantList As XmlNodeList
    Public Shared xmlPollutantNum As XmlNodeList
    Public Shared xmlPathwayRecConc As XmlNodeList
    Public Shared xmlOutput As XmlNodeList
    Public Shared xmlRiskScenario As XmlNodeList
    Public Shared xmlPathways As XmlNodeList
    Public Shared xmlTier2 As XmlNodeList
    Public Shared xmlAppend As XmlNodeList
    Public Shared xmlReceptor As XmlNodeList
    Public Shared xmlSource As XmlNodeList
    Public Shared xmlVersion As XmlNodeList

    ''' <summary>
    ''' Each ged is divided by 70 in the cancer sums. Left at the default 0, a stage adds no risk.
    ''' </summary>
    Public Shared ged3rdTrimester As Single
    Public Shared ged0to2 As Single     '0-2 years 
    Public Shared ged2to9 As Single     '2-9 years 
    Public Shared ged2to16 As Single    '2-16 years
    Public Shared ged16to30 As Single   '16-30 years
    Public Shared ged16to70 As Single   '16-70 years

    'Index variables
    Public Shared RecInd As Integer
    Public Shared SrcName As String

    Public Shared TAppend As Boolean 'Tier 2 Append On
End Class
