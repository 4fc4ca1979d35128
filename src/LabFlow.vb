Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports System.Data.SqlClient


''' <summary>
''' Represents the lab flow and test execution process in a laboratory information system.
''' </summary>
Public Class LabFlow
    ' Private fields
    Private _currentInspector As LabInspector
    ''' <summary>
    ''' Holds the test last chosen through CurrentTest; PerformTest takes its test type as an
    ''' argument and does not read this field. Until first set it is 0, which matches no LabTestType
    ''' member.
    ''' </summary>
    Private _currentTest As LabTestType
    ''' <summary>
    ''' Moved to InProgress by StartSession, to Completed by EndSession and to NotStarted by
    ''' ResetLab; no code here sets Failed or reads the value back.
    ''' </summary>
    Private _testSessionStatus As SessionStatus
    ''' <summary>
    ''' Written only by SetLabEnvironment, which also logs the new value.
    ''' </summary>
    Private _labEnvironment As String
    Private _trainingMode As Boolean
    ''' <summary>
    ''' Keeps one score per test type. Each PerformTest of a type overwrites the previous score, so
    ''' running a type twice leaves only its latest result. The summary, pass checks, average and
    ''' XML report all walk this dictionary in its own enumeration order.
    ''' </summary>
    Private _simulatedResults As New System.Collections.Generic.Dictionary(Of LabTestType, Double)
    ''' <summary>
    ''' Timestamped entries added through LogEvent, or raw lines read by LoadSession; ResetLab
    ''' empties it.
    ''' </summary>
    Private _eventLog As New System.Collections.Generic.List(Of String)
    ' Tests may run in the background, so the results and the log are read and written under this lock
    Private ReadOnly _sync As New Object

    ' Public properties
    Public Property CurrentInspector As LabInspector
        Get
            Return _currentInspector
        End Get
        Set(value As LabInspector)
            ' Nothing is rejected before the field changes, so InspectorChanged is raised only
            ' after a real assignment. It is raised even when the same inspector is assigned
            ' again.
            If value Is Nothing Then
                Throw New System.ArgumentNullException("Inspector cannot be null.")
            End If
            _currentInspector = value
            RaiseEvent InspectorChanged(Me, System.EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' The setter logs every assignment, including one that repeats the current value.
    ''' </summary>
    Public Property CurrentTest As LabTestType
        Get
            Return _currentTest
        End Get
        Set(value As LabTestType)
            _currentTest = value
            LogEvent("Test changed to: " & value.ToString())
        End Set
    End Property

    ''' <summary>
    ''' Only PerformTest reads this flag. When it is True, a below-threshold score is still stored
    ''' and logged, but ErrorOccurred is not raised for it. PrintSummary, AllTestsPassed and
    ''' GetFailedTests ignore the flag and still report the test as failed.
    ''' </summary>
    Public Property TrainingMode As Boolean
        Get
            Return _trainingMode
        End Get
        Set(value As Boolean)
            _trainingMode = value
            LogEvent("Training Mode: " & If(value, "Enabled", "Disabled"))
        End Set
    End Property

    ''' <summary>
    ''' Returns the dictionary itself, not a copy. A caller that reads or changes it does so without
    ''' taking _sync, which the class's own methods hold around every access.
    ''' </summary>
    Public ReadOnly Property SimulatedResults As System.Collections.Generic.Dictionary(Of LabTestType, Double)
        Get
            Return _simulatedResults
        End Get
    End Property

    ''' <summary>
    ''' Also the live list, with the same rule as SimulatedResults: outside access is not under
    ''' _sync.
    ''' </summary>
    Public ReadOnly Property EventLog As System.Collections.Generic.List(Of String)
        Get
            Return _eventLog
        End Get
    End Property

    ' Enumerations and delegates
    Public Enum SessionStatus
        NotStarted
        InProgress
        Completed
        Failed
    End Enum

    Public Enum LabTestType
        ''' <summary>
        ''' Numbering starts at 1, so the members run from 1 to 9. SimulateTestResult and
        ''' GetPassThreshold both fall to Case Else and return 0 for any other value.
        ''' </summary>
        TensileStrength = 1
        HardnessTest
        ChemicalAnalysis
        ThermalStability
        DimensionalAccuracy
        CorrosionResistance
        ElectricalConductivity
        FatigueTesting
        ImpactTesting
    End Enum

    Public Event InspectorChanged(sender As Object, e As System.EventArgs)
    Public Event TestStarted(testType As LabTestType)
    ''' <summary>
    ''' Raised before the pass check, so handlers receive every score, failing ones included.
    ''' </summary>
    Public Event TestCompleted(testType As LabTestType, result As Double)
    ''' <summary>
    ''' Carries either a failed-test message from PerformTest or the message of an exception caught
    ''' there.
    ''' </summary>
    Public Event ErrorOccurred(errorMessage As String)

    ' Methods
    Public Sub StartSession(inspector As LabInspector)
        ' The argument is checked here as well as in the CurrentInspector setter, so a Nothing
        ' argument throws before any state or log changes.
        If inspector Is Nothing Then
            Throw New System.ArgumentNullException("Inspector cannot be null.")
        End If

        ' The property is assigned before the status and log entry, so InspectorChanged handlers
        ' run while the session still has its previous status.
        CurrentInspector = inspector
        _testSessionStatus = SessionStatus.InProgress
        LogEvent("Session started by " & inspector.Name & " at " & DateTime.Now.ToString())
    End Sub

    Public Sub EndSession()
        ' There is no check of the current status, so this can be called without StartSession and
        ' simply marks the session Completed.
        _testSessionStatus = SessionStatus.Completed
        LogEvent("Session ended at " & Date.Now.ToString())
    End Sub

    ''' <summary>
    ''' The order is: raise TestStarted, simulate the score, store it under the lock, raise
    ''' TestCompleted, log, then compare against the threshold. Any exception from these steps,
    ''' including one thrown by an event handler, is caught and reported through ErrorOccurred and
    ''' the log. A handler that throws on TestStarted therefore means no score is stored for that
    ''' run.
    ''' </summary>
    Public Sub PerformTest(testType As LabTestType)
        Try
            RaiseEvent TestStarted(testType)

            ' Example: for HardnessTest a draw of 0.25 gives 0.25 * 60 + 10 = 25.00, below the
            ' threshold of 30, so ErrorOccurred is raised unless TrainingMode is on.
            Dim testScore As Double = SimulateTestResult(testType)
            ' The write is locked because RunTestsInBackground calls this method from a
            ' thread-pool thread while other threads may read the results.
            SyncLock _sync
                _simulatedResults(testType) = testScore
            End SyncLock
            RaiseEvent TestCompleted(testType, testScore)
            LogEvent($"Test '{testType}' completed with result: {testScore:F2}")

            ' The comparison is strictly less than, so a score equal to the threshold passes. This
            ' matches PrintSummary, AllTestsPassed, GetFailedTests and the ">=" test in
            ' GenerateXmlReport.
            If testScore < GetPassThreshold(testType) AndAlso Not TrainingMode Then
                RaiseEvent ErrorOccurred($"Test '{testType}' failed. Result: {testScore:F2}")
            End If
        Catch ex As System.Exception
            RaiseEvent ErrorOccurred(ex.Message)
            LogEvent($"Error performing test: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Prints only the test types present in the results dictionary, each marked failed when
    ''' strictly below its threshold. The lock is held for the whole loop, so concurrent PerformTest
    ''' calls wait until printing ends.
    ''' </summary>
    Public Sub PrintSummary()
        Console.WriteLine("=== Test Summary ===")
        SyncLock _sync
            For Each entry In _simulatedResults
                Dim line As String = $"{entry.Key}: {entry.Value:F2}"
                If entry.Value < GetPassThreshold(entry.Key) Then
                    line &= " ❌ Failed"
                Else
                    line &= " ✅ Passed"
                End If
                Console.WriteLine(line)
            Next
        End SyncLock
        Console.WriteLine("====================")
    End Sub

    ''' <summary>
    ''' Clears results and log together under one lock, then logs the reset. The log therefore holds
    ''' exactly one entry afterwards. The inspector, current test, training mode and environment are
    ''' left unchanged.
    ''' </summary>
    Public Sub ResetLab()
        SyncLock _sync
            _simulatedResults.Clear()
            _eventLog.Clear()
        End SyncLock
        _testSessionStatus = SessionStatus.NotStarted
        LogEvent("Lab reset complete.")
    End Sub

    ''' <summary>
    ''' A StreamWriter built from a path overwrites any existing file. The "saved" entry is logged
    ''' after the writer is closed, so it is not in the file just written.
    ''' </summary>
    Public Sub SaveSessionLog(filePath As String)
        Using writer As New System.IO.StreamWriter(filePath)
            SyncLock _sync
                For Each logEntry In _eventLog
                    writer.WriteLine(logEntry)
                Next
            End SyncLock
        End Using
        LogEvent("Session log saved to " & filePath)
    End Sub

    ''' <summary>
    ''' Existence is checked before ResetLab, so a missing file throws while current results and log
    ''' are still intact. Only log lines are restored; results stay empty after loading.
    ''' </summary>
    Public Sub LoadSession(filePath As String)
        If Not System.IO.File.Exists(filePath) Then
            Throw New System.IO.FileNotFoundException("Session file not found.", filePath)
        End If

        ' ResetLab leaves its own "Lab reset complete." entry first, so the loaded lines follow it
        ' and the "loaded" entry comes last.
        ResetLab()
        Using reader As New System.IO.StreamReader(filePath)
            SyncLock _sync
                While Not reader.EndOfStream
                    ' Each line is stored exactly as read, without a new timestamp, since LogEvent
                    ' is bypassed here.
                    _eventLog.Add(reader.ReadLine())
                End While
            End SyncLock
        End Using
        LogEvent("Session loaded from " & filePath)
    End Sub

    Public Sub SetLabEnvironment(environment As String)
        ' The value is not checked; concatenating Nothing with & yields an empty string, so the
        ' log entry simply ends after the colon.
        _labEnvironment = environment
        LogEvent("Lab environment changed to: " & environment)
    End Sub

    ''' <summary>
    ''' Adds every LabTestType member with a score of 0.0. Dictionary.Add throws on a key that
    ''' already exists, so this works only on a dictionary that holds none of these keys. A 0.0
    ''' entry counts as failed in every pass check, since each member's threshold is above zero, and
    ''' HasResults treats it as no result.
    ''' </summary>
    Private Sub InitializeResults()
        For Each testType In System.Enum.GetValues(GetType(LabTestType))
            _simulatedResults.Add(testType, 0.0)
        Next
    End Sub

    Private Function SimulateTestResult(testType As LabTestType) As Double
        ' Each case maps NextDouble, which lies in [0, 1), to min + d * width and rounds to two
        ' decimals. Example for TensileStrength: d = 0.3 gives 300 + 200 = 500.00, exactly the
        ' threshold, so it passes.
        Dim rng As System.Random = New System.Random()
        Select Case testType
            Case LabTestType.TensileStrength
                Return Math.Round((rng.NextDouble() * 1000) + 200, 2)
            Case LabTestType.HardnessTest
                Return Math.Round((rng.NextDouble() * 60) + 10, 2)
            Case LabTestType.ChemicalAnalysis
                Return Math.Round(rng.NextDouble() * 100, 2)
            Case LabTestType.ThermalStability
                Return Math.Round((rng.NextDouble() * 300) + 100, 2)
            Case LabTestType.DimensionalAccuracy
                ' The range is 0.1 up to 0.6 against a threshold of 0.2, so roughly one draw in
                ' five fails.
                Return Math.Round((rng.NextDouble() * 0.5) + 0.1, 2)
            Case LabTestType.CorrosionResistance
                Return Math.Round((rng.NextDouble() * 90) + 10, 2)
            Case LabTestType.ElectricalConductivity
                Return Math.Round(rng.NextDouble() * 100, 2)
            Case LabTestType.FatigueTesting
                ' The range is 1000 up to 6000 against a threshold of 3000, so roughly two draws
                ' in five fail.
                Return Math.Round((rng.NextDouble() * 5000) + 1000, 2)
            Case LabTestType.ImpactTesting
                Return Math.Round((rng.NextDouble() * 200) + 50, 2)
            ' Values outside the enum get 0, which HasResults treats as no result.
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Thresholds use the same scale as the simulated ranges above; a score fails only when
    ''' strictly below. For values outside the enum the threshold is 0, so their score of 0 counts
    ''' as passed.
    ''' </summary>
    Private Function GetPassThreshold(testType As LabTestType) As Double
        Select Case testType
            Case LabTestType.TensileStrength
                Return 500
            Case LabTestType.HardnessTest
                Return 30
            Case LabTestType.ChemicalAnalysis
                Return 75
            Case LabTestType.ThermalStability
                Return 250
            Case LabTestType.DimensionalAccuracy
                Return 0.2
            Case LabTestType.CorrosionResistance
                Return 60
            Case LabTestType.ElectricalConductivity
                Return 80
            Case LabTestType.FatigueTesting
                Return 3000
            Case LabTestType.ImpactTesting
                Return 120
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Returns True when no results exist, because the loop has nothing to reject. Otherwise it
    ''' stops at the first score below its threshold.
    ''' </summary>
    Public Function AllTestsPassed() As Boolean
        Dim allPassed As Boolean = True
        SyncLock _sync
            For Each test In _simulatedResults
                If test.Value < GetPassThreshold(test.Key) Then
                    allPassed = False
                    Exit For
                End If
            Next
        End SyncLock
        Return allPassed
    End Function

    ''' <summary>
    ''' Averages all stored scores regardless of test type, rounded to two decimals. Example:
    ''' TensileStrength 500 and HardnessTest 30 give 265.00. The count check returns 0 instead of
    ''' dividing 0.0 by 0, which would give NaN.
    ''' </summary>
    Public Function GetAverageResult() As Double
        SyncLock _sync
            If _simulatedResults.Count = 0 Then Return 0
            Dim total As Double = 0
            For Each test In _simulatedResults
                total += test.Value
            Next
            Return Math.Round(total / _simulatedResults.Count, 2)
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns False for a missing or empty certification list. Otherwise both fixed strings must
    ''' be found by the collection's own Contains, so the match is exact as that collection defines
    ''' it. An inspector of Nothing throws when Certifications is read.
    ''' </summary>
    Public Function IsInspectorCertified(inspector As LabInspector) As Boolean
        If inspector.Certifications Is Nothing OrElse inspector.Certifications.Count = 0 Then
            Return False
        End If

        Dim requiredCertifications As List(Of String) = New List(Of String) From {"Quality Control Level II", "ISO 9001 Internal Auditor"}

        Return requiredCertifications.All(Function(cert) inspector.Certifications.Contains(cert))
    End Function

    ''' <summary>
    ''' Collects every stored type whose score is strictly below its threshold, in the dictionary's
    ''' order. An empty result dictionary gives an empty list.
    ''' </summary>
    Public Function GetFailedTests() As List(Of LabTestType)
        Dim failedTests As List(Of LabTestType) = New List(Of LabTestType)()

        SyncLock _sync
            For Each entry In _simulatedResults
                If entry.Value < GetPassThreshold(entry.Key) Then
                    failedTests.Add(entry.Key)
                End If
            Next
        End SyncLock

        Return failedTests
    End Function

    ''' <summary>
    ''' Builds the report as plain text lines. The inspector name is escaped with
    ''' SecurityElement.Escape, while enum names need no escaping. Result uses F2, so its decimal
    ''' separator follows the current culture, and the timestamp is local time. Passed uses "&gt;=",
    ''' the same boundary as the failure checks.
    ''' </summary>
    Public Function GenerateXmlReport() As String
        Dim report As StringBuilder = New StringBuilder()

        report.AppendLine("<LabReport>")
        report.AppendLine($"<Inspector>{System.Security.SecurityElement.Escape(CurrentInspector?.Name)}</Inspector>")
        report.AppendLine($"<Timestamp>{System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")}</Timestamp>")
        report.AppendLine("<Tests>")

        SyncLock _sync
            For Each entry In _simulatedResults
                report.AppendLine("<Test>")
                report.AppendLine($"<Name>{entry.Key.ToString()}</Name>")
                report.AppendLine($"<Result>{entry.Value:F2}</Result>")
                report.AppendLine($"<Passed>{If(entry.Value >= GetPassThreshold(entry.Key), "Yes", "No")}</Passed>")
                report.AppendLine("</Test>")
            Next
        End SyncLock

        report.AppendLine("</Tests>")
        report.AppendLine("</LabReport>")

        Return report.ToString()
    End Function

    ''' <summary>
    ''' A stored score of exactly 0, such as entries added by InitializeResults or the Case Else
    ''' fallback, does not count as a result.
    ''' </summary>
    Public Function HasResults() As Boolean
        SyncLock _sync
            Return _simulatedResults.Values.Any(Function(value) value > 0)
        End SyncLock
    End Function

    ''' <summary>
    ''' Every timestamped entry passes through here under _sync, so background tests and other
    ''' callers can log concurrently. DateTime.Now uses its default culture-dependent format.
    ''' </summary>
    Private Sub LogEvent(message As String)
        SyncLock _sync
            _eventLog.Add($"{DateTime.Now} - {message}")
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns immediately; the Task is not returned, so callers cannot await the run or observe
    ''' its end. Events from these tests are raised on the pool thread. The caller must not change
    ''' testTypes until the run finishes, since the list is enumerated on that thread.
    ''' </summary>
    Public Sub RunTestsInBackground(testTypes As List(Of LabTestType))
        ' Perform multiple lab tests asynchronously
        Task.Run(Sub()
                     For Each test As LabTestType In testTypes
                         PerformTest(test)
                         ' The 500 ms pause follows every test, including the last.
                         Thread.Sleep(500) ' Simulate time between tests
                     Next
                 End Sub)
    End Sub

    ''' <summary>
    ''' The form-style fields are typed Object, so member calls such as .Text and .Visible on them
    ''' are late-bound. None of these members touch LabFlow's state.
    ''' </summary>
    Public Class LabDataProcessor ' Lab Test Data Processing Module
        Private TextBox2 As Object
        Private TextBox1 As Object
        Private Label4 As Object
        Public Property Label2 As Object

        ''' <summary>
        ''' Looks up the security question for the user ID in TextBox1. ExecuteScalar returns the
        ''' first column of the first row, or Nothing when no row matches. A database NULL becomes
        ''' an empty string through ToString, so both cases end in the "No question found" message.
        ''' </summary>
        Private Sub ShowQuestion_Click(sender As Object, e As EventArgs)
            If Not String.IsNullOrEmpty(TextBox1.Text) Then
                Using connection As New SqlConnection("Data Source=labserver.example\SQLEXPRESS;Initial Catalog=TMS;Integrated Security=True")
                    connection.Open()

                    Dim query As String = "SELECT QUESTION FROM ULOGIN WHERE UID = @uid"
                    Dim cmd As New SqlCommand(query, connection)
                    cmd.Parameters.AddWithValue("@uid", TextBox1.Text)

                    Dim result As Object = cmd.ExecuteScalar()
                    Dim question As String = If(result IsNot Nothing, result.ToString(), Nothing)

                    If Not String.IsNullOrEmpty(question) Then
                        Label2.Visible = True
                        Label2.ForeColor = Drawing.Color.Green
                        Label2.Text = "Question: " & question
                    Else
                        MessageBox.Show("No question found for the provided user ID.")
                    End If
                End Using
            Else
                MessageBox.Show("Please enter a user ID.")
            End If
        End Sub

        ''' <summary>
        ''' Only TextBox2, the answer, is checked for emptiness, but the query also uses TextBox1 as
        ''' the user ID. A row must match both the ID and the answer for a password to be shown.
        ''' </summary>
        Private Sub ShowPassword_Click(sender As Object, e As EventArgs)
            If Not String.IsNullOrEmpty(TextBox2.Text) Then
                Using connection As New SqlConnection("Data Source=labserver.example\SQLEXPRESS;Initial Catalog=TMS;Integrated Security=True")
                    connection.Open()

                    Dim query As String = "SELECT PASSWORD FROM ULOGIN WHERE uid = @uid AND ANSWER =@answer"
                    Dim cmd As New SqlCommand(query, connection)
                    cmd.Parameters.AddWithValue("@uid", TextBox1.Text)
                    cmd.Parameters.AddWithValue("@answer", TextBox2.Text)

                    Dim result As Object = cmd.ExecuteScalar()
                    Dim password As String = If(result IsNot Nothing, result.ToString(), Nothing)

                    If Not String.IsNullOrEmpty(password) Then
                        Label4.Visible = True
                        Label4.ForeColor = Drawing.Color.Red
                        Label4.Text = "your password is: " & password
                    Else
                        Label4.Visible = False

                        MessageBox.Show("please enter valid answer for the question that is linked with the user id.")

                    End If
                End Using
            Else
                ' The empty-answer branch hides Label2, the question label, not Label4.
                Label2.Visible = False
                MessageBox.Show("Please enter the answer.")


            End If
        End Sub

        Private Sub OpenMainForm_Click(sender As Object, e As EventArgs)


            ' Each click creates and shows a new, blank Form.
            Dim frmMain As New Form
            frmMain.Show()
        End Sub
        ''' <summary>
        ''' For each public property of obj, searches the container and all its descendants for a
        ''' control named "txt" plus the property name. Only String and Integer values are copied;
        ''' other types and Nothing leave the control as it was. Example: a Name property of "Ann"
        ''' sets the text of txtName to "Ann". Indexed properties make GetValue throw, so obj must
        ''' not have any.
        ''' </summary>
        Public Sub PopulateTextBoxesFromObject(ByVal container As Control, ByVal obj As Object)
            ' Iterate over the properties of the object
            For Each prop As PropertyInfo In obj.GetType().GetProperties()
                ' Find a control in the container whose name matches "txt" + property name
                Dim ctrl As Control = container.Controls.Find("txt" & prop.Name, True).FirstOrDefault()
                If ctrl IsNot Nothing Then
                    ' Get the property value
                    Dim value As Object = prop.GetValue(obj)

                    ' Convert the value to string and assign it to the textbox's text property
                    If TypeOf value Is String Then
                        ctrl.Text = CType(value, String)
                    ElseIf TypeOf value Is Integer Then
                        ctrl.Text = CType(value, Integer).ToString()
                    End If

                End If
            Next
        End Sub
        ''' <summary>
        ''' Calls a Shared method, since the target is Nothing, with the byte array as its only
        ''' argument, and hands back the return value through result. It always returns True; an
        ''' exception from the invoked method propagates wrapped in a TargetInvocationException.
        ''' </summary>
        Friend Shared Function InvokeWithBytes(method As MethodInfo, data As Byte(), ByRef result As Object) As Boolean

            result = method.Invoke(Nothing, New Object() {data})
            Return True
        End Function

        ''' <summary>
        ''' Uses a fixed cut-off of 75, strictly below. Example: {"A": 74.9, "B": 75} yields only A.
        ''' </summary>
        Public Function GetFailingScores(ByVal testScores As Dictionary(Of String, Double)) As Dictionary(Of String, Double)
            Return (From item In testScores
                    Where item.Value < 75.0).ToDictionary(Function(item) item.Key, Function(item) item.Value)
        End Function

        ''' <summary>
        ''' Reports two progress messages around delays totalling about two seconds, then returns a
        ''' fixed set of three scores. The progress argument must not be Nothing.
        ''' </summary>
        Public Async Function FetchScoresAsync(testName As String, progress As IProgress(Of String)) As Task(Of Dictionary(Of String, Double))
            progress.Report("Connecting to server...")
            Await Task.Delay(800)

            progress.Report("Fetching data...")
            Await Task.Delay(1200)

            Dim scores As New Dictionary(Of String, Double) From {
                    {"TensileStrength", 82.4},
                    {"Hardness", 69.5},
                    {"DimensionalAccuracy", 91.2}
                }
            Return scores
        End Function
        ''' <summary>
        ''' The event is Private, so handlers can be attached only here and it is raised only
        ''' through RaiseTestCompleted. Raising it with no handlers does nothing.
        ''' </summary>
        Public Sub AddTestCompletedHandler(ByVal handler As TestCompletedDelegate)
            AddHandler TestCompletedEvent, handler
        End Sub
        Private Event TestCompletedEvent As TestCompletedDelegate
        Public Sub RaiseTestCompleted(ByVal testName As String, ByVal score As Double)
            RaiseEvent TestCompletedEvent(testName, score)
        End Sub
        Public Function LoadSettings(filePath As String) As Dictionary(Of String, String)
            ' Define a dictionary object
            Dim settings As New Dictionary(Of String, String)()

            ' Prohibiting DTDs makes a file with a DOCTYPE throw an XmlException. With no
            ' resolver, no external resources are fetched.
            Dim readerSettings As New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing}
            Dim root As XElement
            Using reader As XmlReader = XmlReader.Create(filePath, readerSettings)
                root = XElement.Load(reader)
            End Using

            ' Reads only direct children of the root named Setting, with no namespace. A missing
            ' Key or Value attribute throws on .Value, and a repeated key makes Add throw.
            ' Example: <Settings><Setting Key="Units" Value="mm"/></Settings> gives {"Units":
            ' "mm"}.
            For Each element As XElement In root.Elements("Setting")
                Dim key As String = element.Attribute("Key").Value
                Dim value As String = element.Attribute("Value").Value
                settings.Add(key, value)
            Next

            Return settings
        End Function

        Public Function IsPassingScore(ByVal score As Double) As Boolean
            ' Uses the 0–100 scale with 75 and 100 both passing, so 100.01 fails. This is separate
            ' from LabFlow's per-test thresholds.
            Return score >= 75 AndAlso score <= 100
        End Function

        Public Function IsWithinRange(ByVal score As Double, ByVal minAllowed As Double, ByVal maxAllowed As Double) As Boolean
            ' Both ends are inclusive. If minAllowed is greater than maxAllowed, no score is in
            ' range.
            Return (score >= minAllowed) AndAlso (score <= maxAllowed)
        End Function

        Public Sub RunParallelTests(testNames As List(Of String))
            ' Each iteration builds its own Random seeded from a new GUID's hash, so concurrent
            ' iterations never share one instance. Output lines appear in no fixed order.
            Parallel.ForEach(testNames, Sub(test)
                                            Dim rng As New Random(Guid.NewGuid().GetHashCode())
                                            Dim result As Double = Math.Round(rng.NextDouble() * 100, 2)
                                            Console.WriteLine($"Test: {test} | Result: {result}")
                                        End Sub)
        End Sub

        ''' <summary>
        ''' The first three branches all return True, so the result is a boxed True for any score of
        ''' 70 or more and False otherwise. NaN fails every comparison and gives False.
        ''' </summary>
        Public Function EvaluateScoreBand(ByVal score As Double) As Object
            If score >= 90 Then
                Return True
            ElseIf score >= 80 Then
                Return True
            ElseIf score >= 70 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Reads the whole file only to confirm it is not empty or whitespace; the content is not
        ''' kept. Every error is written to the console instead of thrown, so callers learn nothing
        ''' about failure except through that output.
        ''' </summary>
        Public Sub LoadReport(ByVal filePath As String)
            Try
                If Not File.Exists(filePath) Then
                    Throw New FileNotFoundException("Report file not found.", filePath)
                End If
                Using reader As New StreamReader(filePath)
                    Dim content As String = reader.ReadToEnd()
                    If String.IsNullOrWhiteSpace(content) Then
                        Throw New InvalidDataException("Empty report file.")
                    End If
                    Console.WriteLine("Report loaded successfully.")
                End Using
            Catch ex As FileNotFoundException
                Console.WriteLine($"File Error: {ex.Message}")
            Catch ex As InvalidDataException
                Console.WriteLine($"Data Error: {ex.Message}")
            Catch ex As Exception
                Console.WriteLine($"Unexpected error: {ex.Message}")
            End Try
        End Sub

        Public Function SummarizeResults(ByVal testResults As Dictionary(Of String, Double)) As Object
            Dim count = testResults.Count
            ' Enumerable.Average throws on an empty sequence, hence the count check. Example:
            ' {"A": 80, "B": 70} gives Count 2, AverageScore 75 and FailedTests ["B"].
            Dim average = If(count = 0, 0, Math.Round(testResults.Average(Function(t) t.Value), 2))
            Dim failedTests = (From result In testResults
                               Where result.Value < 75
                               Select result.Key).ToList()

            ' The anonymous type is returned as Object, so callers need late binding or reflection
            ' to read its three members.
            Return New With {.Count = count, .AverageScore = average, .FailedTests = failedTests}
        End Function

        ''' <summary>
        ''' Belongs to this instance only, so only calls on the same LabDataProcessor are
        ''' serialized. A Mutex must be released on the thread that acquired it, which the
        ''' Try/Finally within one method ensures.
        ''' </summary>
        Private testMutex As New Mutex()
        Public Sub RunExclusiveTest(ByVal testName As String)
            ' Wait until this thread can get exclusive access to the device.
            testMutex.WaitOne()
            Try
                Console.WriteLine($"{testName} started by thread {Thread.CurrentThread.ManagedThreadId}")
                Thread.Sleep(1000)
                Console.WriteLine($"{testName} completed.")
            Finally
                ' Always release the mutex, even if an exception is thrown.
                testMutex.ReleaseMutex()
            End Try
        End Sub

        Private Sub UnusedHandler(sender As Object, e As EventArgs)
        End Sub

        Class clsLogger
            Public Shared Sub LogInfo(ByVal message As String)
                Console.WriteLine($"[LOG] {DateTime.Now}: {message}")
            End Sub

            Public Shared Sub LogWarning(ByVal message As String)
                Console.WriteLine($"[WARNING] {DateTime.Now}: {message}")
            End Sub
        End Class

        Class clsPrediction
            ''' <summary>
            ''' Matches the name case-insensitively and returns a function that scales an integer
            ''' score. Example: "Tensile" with 100 gives 85.00. Other names give a function that
            ''' always returns 0.0, and a name of Nothing throws on ToLower.
            ''' </summary>
            Shared Function Prediction(ByVal testTypes As String) As Func(Of Integer, Double)
                Select Case testTypes.ToLower()
                    Case "tensile"
                        Return Function(score) Math.Round(score * 0.85, 2)
                    Case "hardness"
                        Return Function(score) Math.Round(score * 0.72, 2)
                    Case Else
                        Return Function(score) 0.0
                End Select
            End Function
        End Class

        Class clsLogin
            Friend TextBox1 As Object
            Friend TextBox2 As Object
            Private CheckBox1 As Object

            Public ReadOnly Property UsernameTextBoxText As String
                Get
                    ' Reads TextBox1 late-bound, so it returns whatever its Text currently holds.
                    Return TextBox1.Text
                End Get
            End Property

            Private Sub ForgetPassword_Click(sender As Object, e As EventArgs)
                Dim f As New LabDataProcessor
                f.Show()

            End Sub
            ''' <summary>
            ''' Form3 is constructed before validation, even when the login then fails; it is shown
            ''' only when at least one row matches. Both UID and password are compared with a
            ''' case-sensitive collation, so "Admin" and "admin" differ. ValidateForm's Integer
            ''' result is used as a condition, where 1 is True and 0 is False.
            ''' </summary>
            Private Sub Login_Click(ByVal sender As Object, ByVal e As System.EventArgs)
                ' Open the instructor form based on validation
                Dim instructorForm As New Form3(Me)
                If ValidateForm() Then ' ValidateForm checks if both TextBoxes have content
                    Try
                        ' Use the SqlConnection's Using block to automatically dispose of resources
                        Using connection As New SqlConnection("Data Source=labserver.example\SQLEXPRESS;Initial Catalog=TMS;Integrated Security=True")
                            connection.Open() ' Open the database connection
                            ' Query for Instructor based on credentials
                            Dim instructorQuery As String = "SELECT COUNT(*) FROM ULOGIN WHERE UID=@uid COLLATE Latin1_General_CS_AS AND PASSWORD=@password COLLATE Latin1_General_CS_AS"
                            Using instructorCommand As New SqlCommand(instructorQuery, connection)
                                instructorCommand.Parameters.AddWithValue("@uid", TextBox1.Text)
                                instructorCommand.Parameters.AddWithValue("@password", TextBox2.Text)
                                ' COUNT(*) always returns one integer row, so the CInt conversion
                                ' receives a value even when no login matches.
                                Dim instructorResult As Integer = CInt(instructorCommand.ExecuteScalar()) ' Casting the result to an integer
                                ' Check if the Instructor login is successful
                                If instructorResult > 0 Then
                                    MessageBox.Show("Login Succesfully") ' Successful login message
                                    instructorForm.Show() ' Show the instructor form
                                Else
                                    MessageBox.Show("Invalid login. Please enter valid credentials and try again.") ' Invalid credentials message
                                End If
                            End Using
                        End Using
                    Catch ex As Exception
                        ' Connection, query and conversion failures all end here as a message box.
                        MessageBox.Show("An error occurred: " & ex.Message) ' Display an error message if something goes wrong
                    End Try
                Else
                    MessageBox.Show("please fill the credentials")
                End If
            End Sub
            Private Sub Checkbox1_Checkedchanged(sender As Object, e As EventArgs)
                ' Checking the box turns off masking, so the password shows as plain text.
                TextBox2.UseSystemPasswordChar = Not CheckBox1.Checked
            End Sub
            Private Sub Button2_Click(sender As Object, e As EventArgs)
                Dim signup As New LabDataProcessor
            End Sub
            ''' <summary>
            ''' Returns 1 when both fields have text and 0 otherwise; callers treat the result as a
            ''' Boolean.
            ''' </summary>
            Private Function ValidateForm() As Integer
                Dim usernameText As String = TextBox1.Text
                Dim numberText As String = TextBox2.Text

                ' Check if both username and number are entered
                If String.IsNullOrEmpty(usernameText) OrElse String.IsNullOrEmpty(numberText) Then
                    Return 0
                End If
                Return 1
            End Function
            Private Sub Login_Load(sender As Object, e As EventArgs)
            End Sub
        End Class

        ''' <summary>
        ''' Signature shared by AddTestCompletedHandler, the private event and RaiseTestCompleted.
        ''' </summary>
        Public Delegate Sub TestCompletedDelegate(testName As String, score As Double)
    End Class

End Class
