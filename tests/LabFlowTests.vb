Imports System.IO
Imports System.Xml.Linq
Imports TestType = DrataNor.LabFlow.LabTestType

<TestFixture, Apartment(ApartmentState.STA)>
Public Class LabFlowTests

    ' Each test's pass threshold and the range its results fall in
    Private Shared ReadOnly Rules As New Dictionary(Of TestType, Double()) From {
        {TestType.TensileStrength, {500, 200, 1200}}, {TestType.HardnessTest, {30, 10, 70}},
        {TestType.ChemicalAnalysis, {75, 0, 100}}, {TestType.ThermalStability, {250, 100, 400}},
        {TestType.DimensionalAccuracy, {0.2, 0.1, 0.6}}, {TestType.CorrosionResistance, {60, 10, 100}},
        {TestType.ElectricalConductivity, {80, 0, 100}}, {TestType.FatigueTesting, {3000, 1000, 6000}},
        {TestType.ImpactTesting, {120, 50, 250}}}

    ''' <summary>
    ''' An inspector without certificates is enough to start a session; the certificates matter only
    ''' to IsInspectorCertified.
    ''' </summary>
    Private Shared Function Certified(ParamArray certifications As String()) As LabInspector
        Dim inspector As New LabInspector("Ana", 7)
        For Each certification In certifications
            inspector.AddCertification(certification)
        Next
        Return inspector
    End Function

    ''' <summary>
    ''' Runs each of the nine test types once, in the key order of Rules; results are only known to
    ''' fall in each range, so callers compute pass or fail from the actual results.
    ''' </summary>
    Private Shared Function FullSession() As LabFlow
        Dim lab As New LabFlow()
        lab.StartSession(Certified())
        For Each kind In Rules.Keys
            lab.PerformTest(kind)
        Next
        Return lab
    End Function

    ''' <summary>
    ''' Adds each report to the list on the reporting thread as it arrives, so the order is settled
    ''' once the fetch returns; Progress(Of T) would instead post reports through a captured
    ''' synchronization context.
    ''' </summary>
    Private Class ProgressLog
        Implements IProgress(Of String)
        Public ReadOnly Reports As New List(Of String)
        Public Sub Report(value As String) Implements IProgress(Of String).Report
            Reports.Add(value)
        End Sub
    End Class

    <Test>
    Public Sub ASessionStartsPerformsAndEnds()
        Dim lab As New LabFlow()
        Dim raised As New List(Of String)
        AddHandler lab.InspectorChanged, Sub() raised.Add("inspector")
        AddHandler lab.TestStarted, Sub(t) raised.Add("started " & t.ToString())
        AddHandler lab.TestCompleted, Sub(t, r) raised.Add("completed " & t.ToString())
        ' The null inspector is rejected before InspectorChanged is raised, since the list below
        ' holds only one inspector entry.
        Assert.Throws(Of ArgumentNullException)(Sub() lab.StartSession(Nothing))
        lab.StartSession(Certified())
        lab.PerformTest(TestType.TensileStrength)
        Assert.That(raised, [Is].EqualTo({"inspector", "started TensileStrength", "completed TensileStrength"}))
        For Each rule In Rules
            lab.PerformTest(rule.Key)
            ' Indexes 1 and 2 of each Rules entry are the lowest and highest result, and InRange
            ' includes both ends.
            Assert.That(lab.SimulatedResults(rule.Key), [Is].InRange(rule.Value(1), rule.Value(2)))
        Next
        lab.EndSession()
        Assert.That(lab.EventLog.First(), Does.Contain("Session started by Ana"))
        Assert.That(lab.EventLog.Last(), Does.Contain("Session ended at"))
        ' A reset clears the results and the whole log, then logs one line of its own; log entries
        ' carry text before the message, hence EndWith.
        lab.ResetLab()
        Assert.That(lab.SimulatedResults, [Is].Empty)
        Assert.That(lab.EventLog.Single(), Does.EndWith("Lab reset complete."))
    End Sub

    <Test>
    Public Sub AFailedTestRaisesAnErrorUnlessTraining()
        Dim lab As New LabFlow()
        Dim errors As New List(Of String)
        AddHandler lab.ErrorOccurred, Sub(message) errors.Add(message)
        For Each training In {False, True}
            lab.TrainingMode = training
            ' ChemicalAnalysis fails below 75: outside training each failure raises ErrorOccurred
            ' exactly once, in training never; only the branches these twenty results happen to
            ' reach get checked.
            For i As Integer = 1 To 20
                errors.Clear()
                lab.PerformTest(TestType.ChemicalAnalysis)
                Dim failed = lab.SimulatedResults(TestType.ChemicalAnalysis) < 75
                Assert.That(errors.Count, [Is].EqualTo(If(failed AndAlso Not training, 1, 0)))
                Thread.Sleep(3)
            Next
        Next
    End Sub

    <Test>
    Public Sub ResultsFollowTheThresholds()
        Dim empty As New LabFlow()
        Assert.That(empty.HasResults(), [Is].False)
        ' With no results the average is 0, not an error from averaging an empty set.
        Assert.That(empty.GetAverageResult(), [Is].EqualTo(0))
        Dim lab = FullSession()
        ' Index 0 of a Rules entry is the threshold; a result equal to it passes, and only
        ' strictly lower results fail.
        Dim failed = Rules.Keys.Where(Function(t) lab.SimulatedResults(t) < Rules(t)(0)).ToList()
        ' The collection comparison is order-sensitive, so failures must come in the key order of
        ' Rules, the order in which they were performed.
        Assert.That(lab.GetFailedTests(), [Is].EqualTo(failed))
        Assert.That(lab.AllTestsPassed(), [Is].EqualTo(failed.Count = 0))
        Assert.That(lab.HasResults(), [Is].True)
        ' The average is rounded to two decimals, so 75.634 would be reported as 75.63.
        Assert.That(lab.GetAverageResult(), [Is].EqualTo(Math.Round(lab.SimulatedResults.Values.Average(), 2)))

        Dim output As New StringWriter()
        Dim console = System.Console.Out
        System.Console.SetOut(output)
        lab.PrintSummary()
        System.Console.SetOut(console)
        For Each kind In Rules.Keys
            ' Single demands exactly one summary line per test type, beginning with its enum name
            ' and a colon.
            Dim line = output.ToString().Split({Environment.NewLine}, StringSplitOptions.None).Single(Function(l) l.StartsWith(kind.ToString() & ":"))
            Assert.That(line, Does.EndWith(If(failed.Contains(kind), "Failed", "Passed")))
        Next

        Dim report = XElement.Parse(lab.GenerateXmlReport())
        Assert.That(report.Element("Inspector").Value, [Is].EqualTo("Ana"))
        For Each test In report.Element("Tests").Elements("Test")
            Dim kind = [Enum].Parse(GetType(TestType), test.Element("Name").Value)
            ' Passed holds Yes or No by the same threshold rule, and Name holds the enum member's
            ' name, so it parses back.
            Assert.That(test.Element("Passed").Value, [Is].EqualTo(If(failed.Contains(kind), "No", "Yes")))
        Next
    End Sub

    <Test>
    Public Sub CertificationNeedsBothRequiredCertificates()
        Dim lab As New LabFlow()
        Assert.That(lab.IsInspectorCertified(Certified()), [Is].False)
        Assert.That(lab.IsInspectorCertified(Certified("Quality Control Level II")), [Is].False)
        ' Both certificates are required; Level II alone, or none at all, is not enough.
        Assert.That(lab.IsInspectorCertified(Certified("ISO 9001 Internal Auditor", "Quality Control Level II")), [Is].True)
    End Sub

    <Test>
    Public Sub SavedSessionLoadsBackAndTestsRunInBackground()
        Dim lab = FullSession()
        Dim path = IO.Path.GetTempFileName()
        lab.SaveSessionLog(path)
        Dim saved = File.ReadAllLines(path)
        Dim loaded As New LabFlow()
        loaded.LoadSession(path)
        ' The loaded log holds one line before the saved lines, then all saved lines in order,
        ' then a line naming the file.
        Assert.That(loaded.EventLog.Skip(1).Take(saved.Length), [Is].EqualTo(saved))
        Assert.That(loaded.EventLog.Last(), Does.Contain("Session loaded from " & path))
        Assert.Throws(Of FileNotFoundException)(Sub() loaded.LoadSession(path & ".missing"))

        Dim background As New LabFlow()
        background.StartSession(Certified())
        ' RunTestsInBackground returns before its tests finish, so the loop below polls for the
        ' five results.
        background.RunTestsInBackground(Rules.Keys.Take(5).ToList())
        ' The caller prints the summary and logs events while the tests run
        Dim console = System.Console.Out
        System.Console.SetOut(TextWriter.Null)
        Dim deadline = DateTime.Now.AddSeconds(10)
        ' Until five results arrive or ten seconds pass, this thread reads the results and log and
        ' appends to the log while the background tests change them; any exception from that fails
        ' the test.
        While background.SimulatedResults.Count < 5 AndAlso DateTime.Now < deadline
            background.PrintSummary()
            background.GenerateXmlReport()
            background.SetLabEnvironment("North")
        End While
        System.Console.SetOut(console)
        Assert.That(background.SimulatedResults.Count, [Is].EqualTo(5))
        ' Exactly one completion line per test must reach the log, none lost to the concurrent
        ' logging.
        Assert.That(background.EventLog.Where(Function(line) line.Contains("completed with result")).Count(), [Is].EqualTo(5))
    End Sub

    <Test>
    Public Sub DataProcessorScoreRules()
        Using processor As New LabFlow.LabDataProcessor()
            Dim scores As New Dictionary(Of String, Double) From {{"Tensile", 82.4}, {"Hardness", 69.5}, {"Impact", 74.99}}
            ' 75 is the pass mark here: 82.4 passes, 69.5 and 74.99 fail, and the failures keep
            ' the order of the input.
            Assert.That(processor.GetFailingScores(scores).Keys, [Is].EqualTo({"Hardness", "Impact"}))
            ' Passing scores run from 75 to 100 inclusive, IsWithinRange includes both bounds, and
            ' EvaluateScoreBand turns true somewhere between 65 and 75.
            Assert.That({74.9, 75, 100, 100.1}.Select(Function(s) processor.IsPassingScore(s)), [Is].EqualTo({False, True, True, False}))
            Assert.That({0.9, 1, 2, 2.1}.Select(Function(s) processor.IsWithinRange(s, 1, 2)), [Is].EqualTo({False, True, True, False}))
            Assert.That({95, 85, 75, 65}.Select(Function(s) processor.EvaluateScoreBand(s)), [Is].EqualTo({True, True, True, False}))
            Dim summary = processor.SummarizeResults(scores)
            Assert.That(summary.Count, [Is].EqualTo(3))
            ' (82.4 + 69.5 + 74.99) / 3 = 226.89 / 3 = 75.63.
            Assert.That(summary.AverageScore, [Is].EqualTo(75.63))
            Assert.That(summary.FailedTests, [Is].EqualTo({"Hardness", "Impact"}))
            Assert.That(LabFlow.LabDataProcessor.clsPrediction.Prediction("Tensile")(100), [Is].EqualTo(85))
            Assert.That(LabFlow.LabDataProcessor.clsPrediction.Prediction("hardness")(100), [Is].EqualTo(72))
            Assert.That(LabFlow.LabDataProcessor.clsPrediction.Prediction("impact")(100), [Is].EqualTo(0))
        End Using
    End Sub

    <Test>
    Public Sub DataProcessorReadsFiles()
        Using processor As New LabFlow.LabDataProcessor()
            Dim settingsPath = Path.GetTempFileName()
            File.WriteAllText(settingsPath, "<Settings><Setting Key=""Lab"" Value=""North"" /><Setting Key=""Mode"" Value=""Live"" /></Settings>")
            Assert.That(processor.LoadSettings(settingsPath), [Is].EqualTo(New Dictionary(Of String, String) From {{"Lab", "North"}, {"Mode", "Live"}}))

            Dim output As New StringWriter()
            Dim console = System.Console.Out
            System.Console.SetOut(output)
            Dim reportPath = Path.GetTempFileName()
            ' GetTempFileName creates an empty file, so the first load takes the empty-report
            ' path; all three outcomes are reported on the console, and none throws.
            processor.LoadReport(reportPath)
            File.WriteAllText(reportPath, "Tensile 82.4")
            processor.LoadReport(reportPath)
            processor.LoadReport(reportPath & ".missing")
            System.Console.SetOut(console)
            Assert.That(output.ToString().Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries),
                        [Is].EqualTo({"Data Error: Empty report file.", "Report loaded successfully.", "File Error: Report file not found."}))
        End Using
    End Sub

    <Test>
    Public Sub DataProcessorReportsAndFills()
        Using processor As New LabFlow.LabDataProcessor()
            Dim progress As New ProgressLog()
            ' The fetch runs on a pool thread and is waited on through Result, so its
            ' continuations do not need this STA thread while it is blocked.
            Dim scores = Task.Run(Function() processor.FetchScoresAsync("Tensile", progress)).Result
            Assert.That(progress.Reports, [Is].EqualTo({"Connecting to server...", "Fetching data..."}))
            Assert.That(scores.Keys, [Is].EqualTo({"TensileStrength", "Hardness", "DimensionalAccuracy"}))

            Dim completed As New List(Of String)
            processor.AddTestCompletedHandler(Sub(name, score) completed.Add($"{name} {score}"))
            processor.RaiseTestCompleted("Hardness", 69.5)
            Assert.That(completed, [Is].EqualTo({"Hardness 69.5"}))

            Dim container As New Panel()
            container.Controls.AddRange({New TextBox With {.Name = "txtName"}, New TextBox With {.Name = "txtID"}})
            ' Text boxes named txtName and txtID receive the inspector's name and its number as
            ' text.
            processor.PopulateTextBoxesFromObject(container, New LabInspector("Ana", 7))
            Assert.That(container.Controls("txtName").Text, [Is].EqualTo("Ana"))
            Assert.That(container.Controls("txtID").Text, [Is].EqualTo("7"))
        End Using
    End Sub

End Class
