Partial Class ComplianceMonitorForm
    Inherits Form

    ' Form Controls
    Private WithEvents btnStartMonitoring As Button
    Private WithEvents btnStopMonitoring As Button
    Private lstSuppliers As ListBox
    Private lblStatus As Label
    Private txtLog As TextBox
    Private gridCompliance As DataGridView

    ' Initialize components
    Private Sub InitializeComponent()
        ' Form properties
        Me.Text = "Labor Ethics Compliance Monitor"
        Me.Size = New Size(800, 600)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False

        ' Controls
        btnStartMonitoring = New Button()
        btnStartMonitoring.Text = "Start Monitoring"
        btnStartMonitoring.Location = New Point(20, 20)
        btnStartMonitoring.Size = New Size(120, 30)
        AddHandler btnStartMonitoring.Click, AddressOf OnStartMonitoringClick

        btnStopMonitoring = New Button()
        btnStopMonitoring.Text = "Stop Monitoring"
        btnStopMonitoring.Location = New Point(150, 20)
        btnStopMonitoring.Size = New Size(120, 30)
        btnStopMonitoring.Enabled = False
        AddHandler btnStopMonitoring.Click, AddressOf OnStopMonitoringClick

        lblStatus = New Label()
        lblStatus.Text = "Status: Idle"
        lblStatus.Location = New Point(20, 60)
        lblStatus.Size = New Size(300, 20)

        lstSuppliers = New ListBox()
        lstSuppliers.Location = New Point(20, 90)
        lstSuppliers.Size = New Size(200, 400)

        txtLog = New TextBox()
        txtLog.Multiline = True
        txtLog.ScrollBars = ScrollBars.Vertical
        txtLog.Location = New Point(230, 90)
        txtLog.Size = New Size(540, 200)
        txtLog.ReadOnly = True

        gridCompliance = New DataGridView()
        gridCompliance.Location = New Point(230, 300)
        gridCompliance.Size = New Size(540, 250)
        gridCompliance.AutoGenerateColumns = False
        InitializeDataGridView()

        Me.Controls.AddRange({btnStartMonitoring, btnStopMonitoring, lblStatus, lstSuppliers, txtLog, gridCompliance})
    End Sub

End Class
