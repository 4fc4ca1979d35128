' A Windows Forms window that holds 100 generated supplier records in a dictionary keyed by
' supplier ID, shows them in a grid and a list, and checks each one against limits on weekly
' hours, hourly wage, safety incidents and compliance score. The property setters check the new
' value, then log it and raise StatusUpdated. Setting IsMonitoringActive starts or stops a
' background thread that runs CheckCompliance on the window's thread once per audit interval.
' Nearly every step writes through LogEvent, which needs the controls created by
' InitializeComponent. The records are structures, so routines that change one write the copy back
' by key.
Imports System.IO
Imports System.Threading
Imports System.Text

Partial Public Class ComplianceMonitorForm

    ' Events
    Public Event ComplianceViolationDetected As EventHandler(Of ComplianceViolationEventArgs)
    Public Event DataLoaded As EventHandler
    Public Event StatusUpdated As EventHandler(Of StatusUpdatedEventArgs)

    ' Fields
    Private _maxWorkingHours As Integer = 60
    Private _minWage As Double = 15.0
    Private _safetyIncidentThreshold As Integer = 3
    ''' <summary>
    ''' Keyed by SupplierID. Values are structures, so a record read from here is a copy; changes
    ''' only stick once it is written back under its key.
    ''' </summary>
    Private _supplierData As Dictionary(Of String, SupplierRecord)
    ''' <summary>
    ''' A relative path, so it resolves against the process's current directory; each LogEvent call
    ''' appends to it.
    ''' </summary>
    Private _logFilePath As String = "ComplianceLog.txt"
    Private _isMonitoringActive As Boolean = False
    Private _lastCheckTime As DateTime
    ''' <summary>
    ''' Has no property, so it stays 80; CheckCompliance and IsSupplierHighRisk both flag scores
    ''' strictly below it.
    ''' </summary>
    Private _complianceScoreThreshold As Double = 80.0
    ''' <summary>
    ''' The loop turns this into milliseconds as an Integer: 60 gives 3,600,000 ms, one hour. The
    ''' product must fit in an Integer, which limits the interval to 35,791 minutes.
    ''' </summary>
    Private _auditIntervalMinutes As Integer = 60
    ' The loop of the latest start; an older loop ends when it wakes
    Private _monitoringThread As Thread

    ' Properties
    Public Property MaxWorkingHours As Integer
        Get
            Return _maxWorkingHours
        End Get
        Set(value As Integer)
            ' Zero and negative values throw before any state changes, so the old limit stays in
            ' force.
            If value > 0 Then
                _maxWorkingHours = value
                LogEvent($"Max working hours set to {value}")
                RaiseEvent StatusUpdated(Me, New StatusUpdatedEventArgs($"Max working hours updated to {value}"))
            Else
                Throw New ArgumentException("Max working hours must be positive")
            End If
        End Set
    End Property

    Public Property MinWage As Double
        Get
            Return _minWage
        End Get
        Set(value As Double)
            ' Zero is accepted; only negatives throw.
            If value >= 0 Then
                _minWage = value
                ' The C format uses the current culture's currency style.
                LogEvent($"Minimum wage set to {value:C}")
                RaiseEvent StatusUpdated(Me, New StatusUpdatedEventArgs($"Minimum wage updated to {value:C}"))
            Else
                Throw New ArgumentException("Minimum wage cannot be negative")
            End If
        End Set
    End Property

    Public Property SafetyIncidentThreshold As Integer
        Get
            Return _safetyIncidentThreshold
        End Get
        Set(value As Integer)
            ' Zero is allowed and means any incident is flagged, because the checks use strict
            ' greater-than.
            If value >= 0 Then
                _safetyIncidentThreshold = value
                LogEvent($"Safety incident threshold set to {value}")
                RaiseEvent StatusUpdated(Me, New StatusUpdatedEventArgs($"Safety incident threshold updated to {value}"))
            Else
                Throw New ArgumentException("Safety incident threshold cannot be negative")
            End If
        End Set
    End Property

    Public Property IsMonitoringActive As Boolean
        Get
            Return _isMonitoringActive
        End Get
        Set(value As Boolean)
            ' The field is set before the thread starts, so the new loop sees True on its first
            ' test. Setting True twice starts a second thread; the older one ends when it next
            ' wakes because it is no longer the stored thread.
            _isMonitoringActive = value
            LogEvent($"Monitoring active status set to {value}")
            If value Then
                StartBackgroundMonitoring()
            Else
                StopBackgroundMonitoring()
            End If
            RaiseEvent StatusUpdated(Me, New StatusUpdatedEventArgs($"Monitoring active: {value}"))
        End Set
    End Property

    ' Constructor
    Public Sub New()
        ' Initialize UI components
        InitializeComponent()

        ' Initialize collections
        InitializeSupplierData()
    End Sub

    ' Initialize DataGridView columns
    Private Sub InitializeDataGridView()
        ' The column order matches the argument order of Rows.Add in UpdateGridData, so the two
        ' must change together.
        gridCompliance.Columns.Add("SupplierID", "Supplier ID")
        gridCompliance.Columns.Add("Name", "Name")
        gridCompliance.Columns.Add("Location", "Location")
        gridCompliance.Columns.Add("WeeklyHours", "Weekly Hours")
        gridCompliance.Columns.Add("WagePerHour", "Wage/Hour")
        gridCompliance.Columns.Add("SafetyIncidents", "Safety Incidents")
        gridCompliance.Columns.Add("ComplianceScore", "Compliance Score")
        gridCompliance.Columns.Add("LastAuditDate", "Last Audit")
        For Each col As DataGridViewColumn In gridCompliance.Columns
            col.Width = 80
        Next
        LogEvent("DataGridView columns initialized")
    End Sub

    ' Initialize supplier data
    Private Sub InitializeSupplierData()
        _supplierData = New Dictionary(Of String, SupplierRecord)()
        ' Worked values for i = 35: 45 hours, wage 20, 0 incidents, score 85, audited 35 days ago.
        ' Across 1 to 100 the ranges are 40 to 69 hours, wage 15 to 24, 0 to 4 incidents and score
        ' 75 to 99.
        For i As Integer = 1 To 100
            Dim supplier As New SupplierRecord With {
                .SupplierID = $"SUP{i:D3}",
                .Name = $"Supplier {i}",
                .Location = $"Location {i}",
                .WeeklyHours = 40 + (i Mod 30),
                .WagePerHour = 15 + (i Mod 10),
                .SafetyIncidents = i Mod 5,
                .ComplianceScore = 75 + (i Mod 25),
                .LastAuditDate = DateTime.Now.AddDays(-i),
                .EthicalViolations = New List(Of String)()
            }
            ' Only i = 10, 20 … 100 get an entry, so ten suppliers start with one ethical
            ' violation each.
            If i Mod 10 = 0 Then
                supplier.EthicalViolations.Add($"Violation at {DateTime.Now.AddDays(-i)}")
            End If
            ' Add throws on a duplicate key; the D3 format yields distinct IDs SUP001 to SUP100.
            _supplierData.Add(supplier.SupplierID, supplier)
            lstSuppliers.Items.Add(supplier.SupplierID)
        Next
        ' Runs from the constructor, so DataLoaded fires before the caller holds the instance.
        ' Only handlers attached earlier in construction receive it.
        UpdateGridData()
        RaiseEvent DataLoaded(Me, EventArgs.Empty)
        LogEvent("Supplier data initialized with 100 records")
    End Sub

    ' Logging method
    Private Sub LogEvent(message As String)
        ' Each entry is a second-precision local timestamp, a colon and the message.
        Dim logEntry As String = $"{DateTime.Now:yyyy-MM-dd HH:mm:ss}: {message}"
        ' If the file append throws, the entry is not shown; the text box gets only the error
        ' text.
        Try
            File.AppendAllText(_logFilePath, logEntry & Environment.NewLine)
            ' Writes to a control, so every method that logs must run on the window's thread.
            txtLog.AppendText(logEntry & Environment.NewLine)
        Catch ex As Exception
            txtLog.AppendText($"Error logging: {ex.Message}" & Environment.NewLine)
        End Try
    End Sub

    ' Start background monitoring
    Private Sub StartBackgroundMonitoring()
        ' Each start makes a fresh thread. The field keeps only the latest, which the loop
        ' compares against to make older loops exit.
        Dim monitoringThread As New Thread(AddressOf MonitorComplianceLoop)
        _monitoringThread = monitoringThread
        ' A background thread, so an open loop does not keep the process alive after the window
        ' closes.
        monitoringThread.IsBackground = True
        monitoringThread.Start()
        btnStartMonitoring.Enabled = False
        btnStopMonitoring.Enabled = True
        lblStatus.Text = "Status: Monitoring Active"
        LogEvent("Background monitoring started")
    End Sub

    ' Stop monitoring
    Private Sub StopBackgroundMonitoring()
        ' Also cleared here because the loop reads this flag when it wakes from its sleep.
        _isMonitoringActive = False
        btnStartMonitoring.Enabled = True
        btnStopMonitoring.Enabled = False
        lblStatus.Text = "Status: Monitoring Stopped"
        LogEvent("Background monitoring stopped")
    End Sub

    ' Continuous compliance check loop
    Private Sub MonitorComplianceLoop()
        ' The flag is read once per pass, so after monitoring is turned off the thread ends only
        ' once its current sleep finishes. A loop that wakes after monitoring was stopped and
        ' started again ends too, so only the newest loop runs the checks.
        While IsMonitoringActive AndAlso Thread.CurrentThread Is _monitoringThread
            ' The check touches the controls, so it runs on the window's thread.
            Invoke(New Action(AddressOf CheckCompliance))
            ' The first check runs at once on start; later checks follow one full interval after
            ' the previous one ends.
            Thread.Sleep(_auditIntervalMinutes * 60 * 1000)
        End While
    End Sub

    ' Check compliance for all suppliers
    Private Sub CheckCompliance()
        ' Records when the pass began.
        _lastCheckTime = DateTime.Now
        ' Each supplier is checked on its own and can raise up to four events in one pass, one per
        ' failed test.
        For Each supplier In _supplierData.Values
            Dim violations As New List(Of String)

            ' Check working hours
            If supplier.WeeklyHours > MaxWorkingHours Then
                ' Strict comparison: exactly 60 hours passes. SUP025 with 65 hours is flagged
                ' under the default limit.
                violations.Add($"Excessive working hours: {supplier.WeeklyHours} hours")
                ' RaiseEvent runs handlers on the calling thread, so during monitoring they run on
                ' the window's thread, where the loop invokes the check. Severities 2, 3, 4 and 1
                ' equal the risk points
                ' IsSupplierHighRisk gives for the same checks.
                RaiseEvent ComplianceViolationDetected(Me, New ComplianceViolationEventArgs(supplier.SupplierID, "Excessive Hours", 2, $"Weekly hours exceed {MaxWorkingHours}"))
            End If

            ' Check wages
            If supplier.WagePerHour < MinWage Then
                ' Generated wages start at 15 or more and only rise, so with the default minimum
                ' only a raised MinWage triggers this.
                violations.Add($"Low wage: {supplier.WagePerHour:C}/hour")
                RaiseEvent ComplianceViolationDetected(Me, New ComplianceViolationEventArgs(supplier.SupplierID, "Low Wage", 3, $"Wage below {MinWage:C}"))
            End If

            ' Check safety incidents
            If supplier.SafetyIncidents > SafetyIncidentThreshold Then
                ' With the default threshold of 3, only suppliers with 4 incidents, such as
                ' SUP004, are flagged.
                violations.Add($"High safety incidents: {supplier.SafetyIncidents}")
                RaiseEvent ComplianceViolationDetected(Me, New ComplianceViolationEventArgs(supplier.SupplierID, "Safety Violation", 4, $"Safety incidents exceed {SafetyIncidentThreshold}"))
            End If

            ' Check compliance score
            If supplier.ComplianceScore < _complianceScoreThreshold Then
                ' Generated scores of 75 to 79 fall here, e.g. SUP025 with 75 + 0 = 75.
                violations.Add($"Low compliance score: {supplier.ComplianceScore}")
                RaiseEvent ComplianceViolationDetected(Me, New ComplianceViolationEventArgs(supplier.SupplierID, "Low Compliance", 1, $"Compliance score below {_complianceScoreThreshold}"))
            End If

            ' Log violations
            If violations.Any() Then
                ' One line per supplier, joining every failed check, so passing suppliers add
                ' nothing to the log.
                LogEvent($"Supplier {supplier.SupplierID}: {String.Join(", ", violations)}")
            End If
        Next
        ' The grid is rebuilt once after all suppliers, on the window's thread because the loop
        ' invokes this method.
        UpdateGridData()
        LogEvent("Compliance check completed")
    End Sub

    ' Update DataGridView with supplier data
    Private Sub UpdateGridData()
        ' A full rebuild: rows follow the dictionary's enumeration order and show current values.
        gridCompliance.Rows.Clear()
        For Each supplier In _supplierData.Values
            gridCompliance.Rows.Add(
                supplier.SupplierID,
                supplier.Name,
                supplier.Location,
                supplier.WeeklyHours,
                supplier.WagePerHour,
                supplier.SafetyIncidents,
                supplier.ComplianceScore,
                supplier.LastAuditDate
            )
        Next
        LogEvent("Grid data updated")
    End Sub

    ' Calculate average compliance score
    Private Function CalculateAverageComplianceScore() As Double
        ' An empty set returns 0 instead of dividing by zero.
        If _supplierData.Count = 0 Then Return 0
        Dim totalScore As Double = 0
        For i As Integer = 1 To _supplierData.Count
            ' Walks the values by position and sums them; scores 80 and 90 give 170, then 170 / 2
            ' = 85.
            totalScore += _supplierData.Values(i - 1).ComplianceScore
        Next
        Dim average As Double = totalScore / _supplierData.Count
        LogEvent($"Calculated average compliance score: {average:F2}")
        Return average
    End Function

    ' Identify supplier with most violations
    Private Function IdentifySupplierWithMostViolations() As String
        ' Starts at 0 with a strict comparison, so ties keep the earlier supplier, and with no
        ' counts above 0 the ID stays as initialised.
        Dim maxViolations As Integer = 0
        Dim supplierID As String = ""
        For Each supplier In _supplierData.Values
            ' Counts recorded ethical violations plus one per failed hours, wage or safety test;
            ' the score is not counted. With defaults, SUP024 (64 hours, 4 incidents) reaches 2.
            Dim violationCount As Integer = supplier.EthicalViolations.Count
            If supplier.WeeklyHours > MaxWorkingHours Then violationCount += 1
            If supplier.WagePerHour < MinWage Then violationCount += 1
            If supplier.SafetyIncidents > SafetyIncidentThreshold Then violationCount += 1
            If violationCount > maxViolations Then
                maxViolations = violationCount
                supplierID = supplier.SupplierID
            End If
        Next
        LogEvent($"Supplier with most violations: {supplierID} ({maxViolations} violations)")
        Return supplierID
    End Function

    ' Validate supplier data
    Private Function ValidateSupplierData(supplier As SupplierRecord) As Boolean
        ' Every test runs even after one fails, so each problem gets its own log line.
        Dim isValid As Boolean = True
        If String.IsNullOrEmpty(supplier.SupplierID) Then
            LogEvent("Validation failed: Supplier ID is empty")
            isValid = False
        End If
        If supplier.WeeklyHours < 0 Then
            LogEvent($"Validation failed for {supplier.SupplierID}: Negative weekly hours")
            isValid = False
        End If
        If supplier.WagePerHour < 0 Then
            LogEvent($"Validation failed for {supplier.SupplierID}: Negative wage")
            isValid = False
        End If
        If supplier.SafetyIncidents < 0 Then
            LogEvent($"Validation failed for {supplier.SupplierID}: Negative safety incidents")
            isValid = False
        End If
        ' Valid scores are 0 to 100 inclusive.
        If supplier.ComplianceScore < 0 OrElse supplier.ComplianceScore > 100 Then
            LogEvent($"Validation failed for {supplier.SupplierID}: Invalid compliance score")
            isValid = False
        End If
        LogEvent($"Validation for {supplier.SupplierID}: {If(isValid, "Passed", "Failed")}")
        Return isValid
    End Function

    ' Generate compliance report
    Private Function GenerateComplianceReport() As String
        Dim report As New StringBuilder()
        report.AppendLine("Labor Ethics Compliance Report")
        report.AppendLine($"Generated on: {DateTime.Now}")
        report.AppendLine($"Total Suppliers: {_supplierData.Count}")
        ' Computing the average also writes its own log line.
        report.AppendLine($"Average Compliance Score: {CalculateAverageComplianceScore():F2}")
        report.AppendLine("-----------------------------------")
        For i As Integer = 1 To _supplierData.Count
            Dim supplier = _supplierData.Values(i - 1)
            report.AppendLine($"Supplier ID: {supplier.SupplierID}")
            report.AppendLine($"Name: {supplier.Name}")
            report.AppendLine($"Location: {supplier.Location}")
            report.AppendLine($"Weekly Hours: {supplier.WeeklyHours}")
            report.AppendLine($"Wage/Hour: {supplier.WagePerHour:C}")
            report.AppendLine($"Safety Incidents: {supplier.SafetyIncidents}")
            ' Two decimals, to match the average shown above.
            report.AppendLine($"Compliance Score: {supplier.ComplianceScore:F2}")
            report.AppendLine($"Last Audit: {supplier.LastAuditDate}")
            report.AppendLine($"Violations: {String.Join(", ", supplier.EthicalViolations)}")
            report.AppendLine("-----------------------------------")
        Next
        Dim reportText As String = report.ToString()
        LogEvent("Compliance report generated")
        ' A fixed relative file name, overwritten on each call, written after the log line.
        File.WriteAllText("ComplianceReport.txt", reportText)
        Return reportText
    End Function

    ' Check if supplier is high risk
    Private Function IsSupplierHighRisk(supplierID As String) As Boolean
        ' An unknown ID logs a message and returns False, the same result as a low-risk supplier.
        If Not _supplierData.ContainsKey(supplierID) Then
            LogEvent($"Supplier {supplierID} not found")
            Return False
        End If
        Dim supplier = _supplierData(supplierID)
        Dim riskPoints As Integer = 0
        ' Risk points: hours 2, wage 3, safety 4, score 1, plus one per ethical violation; 5 or
        ' more is high risk. SUP024 gets 2 + 4 = 6 and is high risk. SUP010 gets only 1 for its
        ' violation.
        If supplier.WeeklyHours > MaxWorkingHours Then riskPoints += 2
        If supplier.WagePerHour < MinWage Then riskPoints += 3
        If supplier.SafetyIncidents > SafetyIncidentThreshold Then riskPoints += 4
        If supplier.ComplianceScore < _complianceScoreThreshold Then riskPoints += 1
        If supplier.EthicalViolations.Count > 0 Then riskPoints += supplier.EthicalViolations.Count
        Dim isHighRisk As Boolean = riskPoints >= 5
        LogEvent($"Supplier {supplierID} high risk check: {isHighRisk} (Risk Points: {riskPoints})")
        Return isHighRisk
    End Function

    ' Calculate compliance trend
    Private Function CalculateComplianceTrend() As Double
        ' The same sum and mean as CalculateAverageComplianceScore; with no suppliers the total
        ' stays 0 and is returned unchanged.
        Dim totalScore As Double = 0
        Dim count As Integer = 0
        For i As Integer = 1 To _supplierData.Count
            Dim supplier = _supplierData.Values(i - 1)
            totalScore += supplier.ComplianceScore
            count += 1
        Next
        ' The guard skips division when there are no suppliers.
        If count > 0 Then totalScore /= count
        LogEvent($"Compliance trend calculated: {totalScore:F2}")
        Return totalScore
    End Function

    ' Export supplier data to CSV
    Private Function ExportSupplierDataToCSV() As String
        Dim csv As New StringBuilder()
        ' The header order matches the field order written for each row below.
        csv.AppendLine("SupplierID,Name,Location,WeeklyHours,WagePerHour,SafetyIncidents,ComplianceScore,LastAuditDate")
        For Each supplier In _supplierData.Values
            ' The audit date keeps only year, month and day; the time is dropped.
            csv.AppendLine($"{supplier.SupplierID},{supplier.Name},{supplier.Location},{supplier.WeeklyHours},{supplier.WagePerHour},{supplier.SafetyIncidents},{supplier.ComplianceScore},{supplier.LastAuditDate:yyyy-MM-dd}")
        Next
        ' A relative file name, overwritten on each export.
        Dim fileName As String = "SupplierData.csv"
        File.WriteAllText(fileName, csv.ToString())
        LogEvent($"Supplier data exported to {fileName}")
        Return fileName
    End Function

    ' Update supplier data (simulation)
    Private Function UpdateSupplierData(supplierID As String) As Boolean
        If Not _supplierData.ContainsKey(supplierID) Then
            LogEvent($"Supplier {supplierID} not found for data update")
            Return False
        End If
        Dim supplier = _supplierData(supplierID)
        ' Rnd returns a value in [0, 1), so hours rise by less than 5, wage by less than 1, and
        ' incidents go up by one about one time in five.
        supplier.WeeklyHours += Rnd() * 5
        supplier.WagePerHour += Rnd() * 1
        supplier.SafetyIncidents += If(Rnd() > 0.8, 1, 0)
        ' The score is recalculated from the new values, replacing the earlier one rather than
        ' adjusting it.
        supplier.ComplianceScore = CalculateComplianceScore(supplier)
        supplier.LastAuditDate = DateTime.Now
        ' Needed because supplier is a copy of the structure; without this the changes would be
        ' lost.
        _supplierData(supplierID) = supplier
        UpdateGridData()
        LogEvent($"Simulated data update for supplier {supplierID}")
        Return True
    End Function

    ' Button event handlers
    Private Sub OnStartMonitoringClick(sender As Object, e As EventArgs)
        ' Goes through the property so the thread, buttons and status label all change together.
        IsMonitoringActive = True
    End Sub

    Private Sub OnStopMonitoringClick(sender As Object, e As EventArgs)
        IsMonitoringActive = False
    End Sub

    ' Calculate compliance score
    Private Function CalculateComplianceScore(supplier As SupplierRecord) As Double
        ' Starts at 100 and subtracts 2 per hour over the limit, 5 per unit of wage shortfall, 10
        ' per incident and 15 per ethical violation. SUP024 under the defaults: 100 − 8 − 40 = 52.
        Dim score As Double = 100.0
        If supplier.WeeklyHours > MaxWorkingHours Then
            score -= (supplier.WeeklyHours - MaxWorkingHours) * 2
        End If
        If supplier.WagePerHour < MinWage Then
            score -= (MinWage - supplier.WagePerHour) * 5
        End If
        score -= supplier.SafetyIncidents * 10
        score -= supplier.EthicalViolations.Count * 15
        ' Clamps to 0 to 100. The upper bound matters only if a negative incident or violation
        ' count would push the score above 100.
        If score < 0 Then score = 0
        If score > 100 Then score = 100
        Return score
    End Function

    Private Sub ProcessLargeDataset()
        Dim iteration As Integer
        ' Scores are captured before any pass, so every pass starts from the same values, not the
        ' one before.
        Dim storedScores = _supplierData.ToDictionary(Function(entry) entry.Key, Function(entry) entry.Value.ComplianceScore)
        For iteration = 1 To 1000
            ' Iterates a copied list so writing entries back inside the loop does not alter the
            ' collection being enumerated.
            For Each currentSupplier In _supplierData.Values.ToList()
                Dim tempScore As Double = storedScores(currentSupplier.SupplierID)
                Dim hoursOk As Boolean = currentSupplier.WeeklyHours <= MaxWorkingHours
                Dim wageOk As Boolean = currentSupplier.WagePerHour >= MinWage
                Dim safetyOk As Boolean = currentSupplier.SafetyIncidents <= SafetyIncidentThreshold
                Dim violationCount As Integer = currentSupplier.EthicalViolations.Count

                ' The log lines repeat on every one of the 1000 passes, so a failing supplier logs
                ' each failure 1000 times.
                If Not hoursOk Then
                    LogEvent($"Supplier {currentSupplier.SupplierID} hours check failed")
                    tempScore -= 5
                End If

                If Not wageOk Then
                    LogEvent($"Supplier {currentSupplier.SupplierID} wage check failed")
                    tempScore -= 10
                End If

                If Not safetyOk Then
                    LogEvent($"Supplier {currentSupplier.SupplierID} safety check failed")
                    tempScore -= 15
                End If

                If violationCount > 0 Then
                    LogEvent($"Supplier {currentSupplier.SupplierID} has {violationCount} violations")
                    ' Each ethical violation costs 5 points, so two violations remove 10.
                    tempScore -= violationCount * 5
                End If

                ' A copy of the structure, which is why it is stored back under its key on the
                ' next lines.
                Dim updatedSupplier = currentSupplier
                ' Every pass deducts from the score held before the first pass, so the penalties
                ' count once. For example, a supplier at 85 failing only hours ends at 80.
                updatedSupplier.ComplianceScore = If(tempScore < 0, 0, tempScore)
                _supplierData(currentSupplier.SupplierID) = updatedSupplier
            Next
        Next
        UpdateGridData()
        LogEvent("Supplier data processing completed")
    End Sub

    Private Sub ValidateAllSuppliers()
        Dim iteration As Integer
        ' Each of the 500 passes validates every supplier, and each validation logs at least one
        ' line of its own.
        For iteration = 1 To 500
            Dim supplierList = _supplierData.Values.ToList()
            Dim position As Integer = 0
            While position < supplierList.Count
                Dim supplier = supplierList(position)
                If Not ValidateSupplierData(supplier) Then
                    LogEvent($"Supplier {supplier.SupplierID} failed validation in iteration {iteration}")
                End If
                position += 1
            End While
        Next
        LogEvent("All suppliers validated")
    End Sub

    Private Sub GenerateDetailedAuditLog()
        Dim outerIndex As Integer
        ' With 100 suppliers this writes 500 × 100 = 50,000 audit entries before the closing line.
        For outerIndex = 1 To 500
            Dim supplierList = _supplierData.Values.ToList()
            For scanIndex As Integer = 0 To supplierList.Count - 1
                Dim supplier = supplierList(scanIndex)
                Dim logEntry As String = $"Audit {outerIndex} for {supplier.SupplierID}: Score={supplier.ComplianceScore}, Hours={supplier.WeeklyHours}, Wage={supplier.WagePerHour:C}, Incidents={supplier.SafetyIncidents}"
                LogEvent(logEntry)
            Next
        Next
        LogEvent("Detailed audit log generated")
    End Sub

    Private Sub SimulateComplianceChecks()
        Dim loopCounter As Integer
        ' Each IsSupplierHighRisk call logs its own result, so 100 suppliers over 500 passes add
        ' 50,000 lines before the flagged ones.
        For loopCounter = 1 To 500
            Dim supplierList = _supplierData.Values.ToList()
            Dim i As Integer = 0
            While i < supplierList.Count
                Dim supplier = supplierList(i)
                Dim isHighRisk As Boolean = IsSupplierHighRisk(supplier.SupplierID)
                If isHighRisk Then
                    LogEvent($"Iteration {loopCounter}: Supplier {supplier.SupplierID} flagged as high risk")
                End If
                i += 1
            End While
        Next
        LogEvent("Compliance checks simulation completed")
    End Sub

    ' Inner Classes
    Public Class ComplianceViolationEventArgs
        Inherits EventArgs
        Public Property SupplierID As String
        Public Property ViolationType As String
        ''' <summary>
        ''' CheckCompliance uses 1 to 4: 1 for score, 2 for hours, 3 for wage, 4 for safety.
        ''' </summary>
        Public Property Severity As Integer
        Public Property Details As String

        Public Sub New(supplierID As String, violationType As String, severity As Integer, details As String)
            Me.SupplierID = supplierID
            Me.ViolationType = violationType
            Me.Severity = severity
            Me.Details = details
        End Sub
    End Class

    Public Class StatusUpdatedEventArgs
        Inherits EventArgs
        Public Property Message As String

        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    ''' <summary>
    ''' A value type: assigning or reading it from the dictionary copies the fields.
    ''' EthicalViolations is a list reference, so all copies share one list.
    ''' </summary>
    Private Structure SupplierRecord
        Public SupplierID As String
        Public Name As String
        Public Location As String
        ''' <summary>
        ''' Double, so the fractional increments in UpdateSupplierData are kept.
        ''' </summary>
        Public WeeklyHours As Double
        Public WagePerHour As Double
        Public SafetyIncidents As Integer
        Public ComplianceScore As Double
        Public LastAuditDate As DateTime
        Public EthicalViolations As List(Of String)
    End Structure

End Class
