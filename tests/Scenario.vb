''' <summary>
''' Test helper: writes a scenario to a temp folder of its own (the example's XML with the test's
''' settings, the pollutant table, GLC list, plot files and pathway receptor file) and runs the
''' built program on it as a user does: mono HRACalc.exe input.xml, with MONO_IOMAP=all.
''' </summary>
Public Class Scenario
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "hracalc-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Xml As XDocument = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "hra_all.xml"))
    ''' <summary>Rows of the pollutant table, 97 columns each.</summary>
    Public ReadOnly Pollutants As New List(Of String())
    ''' <summary>Per pollutant: the period average of each receptor, and the 1-hour maximum.</summary>
    Public ReadOnly Period As New List(Of Double())
    Public ReadOnly Hourly As New List(Of Double())
    ''' <summary>Per pollutant: water, fish and pasture concentrations of the pathway receptor file.</summary>
    Public ReadOnly PathwayConc As New List(Of Double())
    ''' <summary>The GLC list row of pollutant {0} in AERMOD mode: the five plot-file columns.</summary>
    Public GlcColumns As String = "period{0}.txt,hourly{0}.txt,period{0}.txt,period{0}.txt,P{0}"

    ''' <summary>Only inhalation on, HighEnd rates, residents from the third trimester for 30 years.</summary>
    Public Sub New(Scenario As String)
        For Each e As XElement In Xml.Root.Element("Pathways").Element("PathwaysEnabled").Elements()
            e.Value = If(e.Name = "Inhalation", "Y", "N")
        Next
        SetValue("RiskScenario/Scenario", Scenario)
        SetValue("RiskScenario/IntakeRatePercentile", "HighEnd")
        SetValue("Pathways/Inhalation/DBRType", "LongTerm24HR")
        SetValue("GLCList", "glc.csv")
        SetValue("PollutantList", "pollutants.csv")
        SetValue("PathwayRecConc", "pathway.csv")
        SetValue("Output", "out")
        SetValue("Title", "T")
    End Sub

    ''' <summary>Sets an element of the scenario XML, adding it where it is missing.</summary>
    Public Sub SetValue(ElementPath As String, Value As String)
        Dim e As XElement = Xml.Root
        For Each name As String In ElementPath.Split("/"c)
            If e.Element(name) Is Nothing Then e.Add(New XElement(name))
            e = e.Element(name)
        Next
        e.Value = Value
    End Sub

    ''' <summary>
    ''' Adds a pollutant with no potency, reference value or organ flag; the test fills the columns
    ''' it needs. Hourly defaults to the period averages.
    ''' </summary>
    Public Function AddPollutant(Conc As Double(), Optional HourlyConc As Double() = Nothing) As String()
        Dim row(96) As String
        For i As Integer = 0 To 96
            row(i) = If((i >= 9 And i <= 50) Or (i >= 80 And i <= 93), "False", "0")
        Next
        row(0) = (1000 + Pollutants.Count).ToString
        row(1) = "P" & Pollutants.Count
        row(77) = "1"
        Pollutants.Add(row)
        Period.Add(Conc)
        Hourly.Add(If(HourlyConc, Conc))
        PathwayConc.Add({0, 0, 0})
        SetValue("PollutantNum", Pollutants.Count.ToString)
        Return row
    End Function

    ''' <summary>Writes the inputs and runs the program; returns what it printed.</summary>
    Public Function Run(Optional InputName As String = "input.xml") As String
        Directory.CreateDirectory(Path.Combine(Folder, "out"))
        Dim table As New List(Of String) From {String.Join(",", Enumerable.Range(0, 97).Select(Function(i) "C" & i)), New String(","c, 96)}
        table.AddRange(Pollutants.Select(Function(r) String.Join(",", r)))
        File.WriteAllLines(Path.Combine(Folder, "pollutants.csv"), table)

        Dim glc As New List(Of String)
        Dim pathway As New List(Of String) From {"POLID,ABBREV,WATER,FISH,PASTURE", ",,,,"}
        For j As Integer = 0 To Pollutants.Count - 1
            If Xml.Root.Element("AERMODMode").Value = "Y" Then
                WritePlot("period" & j & ".txt", Period(j))
                WritePlot("hourly" & j & ".txt", Hourly(j))
                glc.Add(String.Format(GlcColumns, j))
            Else
                ' INDEX,GRP1,GRP2,POLID,POLABBREV,CONC,ACUTE CONC,PASTURE,FISH,WATER
                glc.Add(String.Join(",", j + 1, "G1", "G2", Pollutants(j)(0), Pollutants(j)(1), Period(j)(0), Hourly(j)(0), PathwayConc(j)(2), PathwayConc(j)(1), PathwayConc(j)(0)))
            End If
            pathway.Add(String.Join(",", Pollutants(j)(0), Pollutants(j)(1), PathwayConc(j)(0), PathwayConc(j)(1), PathwayConc(j)(2)))
        Next
        File.WriteAllLines(Path.Combine(Folder, "glc.csv"), glc)
        File.WriteAllLines(Path.Combine(Folder, "pathway.csv"), pathway)
        Xml.Save(Path.Combine(Folder, "input.xml"))

        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HRACalc.exe") & """ " & InputName) With {
            .WorkingDirectory = Folder, .UseShellExecute = False, .RedirectStandardOutput = True}
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(start)
            Dim printed As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return printed
        End Using
    End Function

    ''' <summary>A plot file: two "*" header lines, then fixed-width records X, Y, concentration, group, net ID.</summary>
    Private Sub WritePlot(Name As String, Conc As Double())
        Dim lines As New List(Of String) From {"* plot file", "*  X  Y  AVERAGE CONC"}
        For r As Integer = 0 To Conc.Length - 1
            lines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0,14:F5}{1,14:F5}{2,14:E5}", 1000 + 100 * r, 2000, Conc(r)).PadRight(79) & "ALL".PadRight(20) & "R" & (r + 1))
        Next
        File.WriteAllLines(Path.Combine(Folder, Name), lines)
    End Sub

    ''' <summary>The rows of an output file under its column names; the "*" title line is skipped.</summary>
    Public Function Rows(Name As String) As List(Of Dictionary(Of String, String))
        Dim lines As String() = File.ReadAllLines(Path.Combine(Folder, "out", Name)).Where(Function(l) Not l.StartsWith("*")).ToArray()
        Dim head As String() = lines(0).Split(","c)
        Return lines.Skip(1).Select(Function(l) head.Zip(l.Split(","c), Function(h, v) New KeyValuePair(Of String, String)(h, v)).ToDictionary(Function(kv) kv.Key, Function(kv) kv.Value)).ToList()
    End Function

    Public Function Value(Name As String, Row As Integer, Column As String) As Double
        Return Double.Parse(Rows(Name)(Row)(Column), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Asserts a printed value to the five significant digits the program writes.</summary>
    Public Shared Sub Near(Expected As Double, Actual As Double)
        Assert.True(Math.Abs(Expected - Actual) <= 0.0001 * Math.Abs(Expected), "expected " & Expected & ", got " & Actual)
    End Sub
End Class
