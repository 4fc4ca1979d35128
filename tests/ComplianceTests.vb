''' <summary>
''' These tests drive the labor compliance monitor window only through its controls: Part takes the
''' first direct child control of a type, and ButtonOf takes the one button with a given caption.
''' They check that startup loads 100 suppliers into the list and grid and writes the startup line
''' to both the log box and ComplianceLog.txt. The Start and Stop buttons swap their enabled states
''' and the status label. The three limits reject bad values and change which suppliers a check
''' reports. After Start, the log is polled with Modals.WaitFor until "Compliance check completed"
''' appears, and the log text is passed as the failure message.
''' </summary>
<TestFixture, Apartment(ApartmentState.STA)>
Public Class ComplianceTests

    Private Shared Function Part(Of T As Control)(window As Form) As T
        ' Only direct children of the form are searched, and the first match is taken, so the
        ' order the window adds its controls matters.
        Return window.Controls.OfType(Of T)().First()
    End Function

    Private Shared Function ButtonOf(window As Form, text As String) As Button
        ' Single throws unless exactly one button has this caption.
        Return window.Controls.OfType(Of Button)().Single(Function(b) b.Text = text)
    End Function

    <Test>
    Public Sub OpensWithTheSuppliersAndTheStartUpLog()
        Using window As New ComplianceMonitorForm()
            Dim suppliers = Part(Of ListBox)(window).Items
            Assert.That(suppliers.Count, [Is].EqualTo(100))
            Assert.That(suppliers(0), [Is].EqualTo("SUP001"))
            Assert.That(suppliers(99), [Is].EqualTo("SUP100"))
            ' The grid's placeholder row for new entries is left out, so only supplier rows are
            ' counted.
            Assert.That(Part(Of DataGridView)(window).Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow), [Is].EqualTo(100))
            Assert.That(Part(Of TextBox)(window).Text, Does.Contain("Supplier data initialized with 100 records"))
            ' The log file is read by a relative name, so from the working directory of the test
            ' run.
            Assert.That(IO.File.ReadAllText("ComplianceLog.txt"), Does.Contain("Supplier data initialized with 100 records"))
        End Using
    End Sub

    <Test>
    Public Sub StartMonitoringRunsACheck()
        Using window As New ComplianceMonitorForm()
            window.Show()
            ButtonOf(window, "Start Monitoring").PerformClick()
            Dim log = Part(Of TextBox)(window)
            Assert.That(Modals.WaitFor(Function() log.Text.Contains("Compliance check completed")), log.Text)
            ' Supplier 10: 50 hours, wage 15, no incidents, score 85, so the wage and hours pass.
            Assert.That(log.Text, Does.Contain("Supplier SUP089: Excessive working hours: 69 hours, High safety incidents: 4"))
            ' With the default limits, no complaint line is logged for SUP010.
            Assert.That(log.Text, Does.Not.Contain("Supplier SUP010:"))
            Assert.That(window.Controls.OfType(Of Label).First().Text, [Is].EqualTo("Status: Monitoring Active"))
            Assert.That(ButtonOf(window, "Start Monitoring").Enabled, [Is].False)
            Assert.That(ButtonOf(window, "Stop Monitoring").Enabled, [Is].True)
        End Using
    End Sub

    <Test>
    Public Sub StopMonitoringSwapsTheButtonsBack()
        Using window As New ComplianceMonitorForm()
            window.Show()
            ButtonOf(window, "Start Monitoring").PerformClick()
            ButtonOf(window, "Stop Monitoring").PerformClick()
            Assert.That(window.Controls.OfType(Of Label).First().Text, [Is].EqualTo("Status: Monitoring Stopped"))
            Assert.That(ButtonOf(window, "Start Monitoring").Enabled, [Is].True)
            Assert.That(ButtonOf(window, "Stop Monitoring").Enabled, [Is].False)
        End Using
    End Sub

    <Test>
    Public Sub LimitsChangeTheRulesAndRejectBadValues()
        Using window As New ComplianceMonitorForm()
            ' A maximum of 0 hours, a negative wage or a negative incident threshold each throws
            ' ArgumentException.
            Assert.Throws(Of ArgumentException)(Sub() window.MaxWorkingHours = 0)
            Assert.Throws(Of ArgumentException)(Sub() window.MinWage = -1)
            Assert.Throws(Of ArgumentException)(Sub() window.SafetyIncidentThreshold = -1)
            ' The limits are set before Start. With a 70-hour maximum and a threshold of 4,
            ' SUP089's 69 hours and 4 incidents are no longer reported, while a minimum wage of 20
            ' now makes SUP010's wage of 15 low.
            window.MaxWorkingHours = 70
            window.MinWage = 20
            window.SafetyIncidentThreshold = 4
            window.Show()
            ButtonOf(window, "Start Monitoring").PerformClick()
            Dim log = Part(Of TextBox)(window)
            Assert.That(Modals.WaitFor(Function() log.Text.Contains("Compliance check completed")), log.Text)
            Assert.That(log.Text, Does.Not.Contain("Excessive working hours"))
            Assert.That(log.Text, Does.Not.Contain("High safety incidents"))
            Assert.That(log.Text, Does.Contain("Supplier SUP010: Low wage"))
        End Using
    End Sub

End Class
