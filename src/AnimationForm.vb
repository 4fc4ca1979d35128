''' <summary>
''' Shows one run of the page replacement simulator: each reference in turn on a timer, with the
''' frames after it and whether it faulted, then the total faults.
''' </summary>
Public Class AnimationForm
    Inherits Form

    Private lblTitle As Label
    Private lblPages As Label
    Private lstSteps As ListBox
    Private lblFaults As Label
    Private tmrStep As Timer

    ''' <summary>
    ''' The animation pairs step i with references(i), frameSteps(i) and faults(i), so these three
    ''' need one entry per reference, in the same order.
    ''' </summary>
    Private references As String()
    Private frameSteps As List(Of List(Of Integer))
    Private faults As List(Of Boolean)
    Private totalFaults As Integer
    Private stepIndex As Integer = 0

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Size = New Size(420, 480)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False

        lblTitle = New Label With {.Name = "lblTitle", .Location = New Point(20, 15), .Size = New Size(360, 22), .Font = New Font("Arial", 12, FontStyle.Bold)}
        lblPages = New Label With {.Name = "lblPages", .Location = New Point(20, 45), .Size = New Size(360, 20)}
        lstSteps = New ListBox With {.Name = "lstSteps", .Location = New Point(20, 75), .Size = New Size(360, 310)}
        lblFaults = New Label With {.Name = "lblFaults", .Location = New Point(20, 395), .Size = New Size(360, 20)}

        tmrStep = New Timer With {.Interval = 200}
        AddHandler tmrStep.Tick, AddressOf tmrStep_Tick
        AddHandler Me.Shown, Sub() tmrStep.Start()
        AddHandler Me.FormClosed, Sub() tmrStep.Stop()

        Me.Controls.AddRange(New Control() {lblTitle, lblPages, lstSteps, lblFaults})
    End Sub

    Public Sub SetData(ByVal title As String, ByVal faultCount As Integer,
            ByVal steps As List(Of List(Of Integer)), ByVal pagesText As String, ByVal faultFlags As List(Of Boolean))
        Me.Text = title
        lblTitle.Text = title
        lblPages.Text = "Reference string: " & pagesText
        ' The split is on single spaces, so "7 0 1" gives three references. A doubled space would
        ' give an empty entry and shift each later label against its frame step.
        references = pagesText.Split(" "c)
        frameSteps = steps
        faults = faultFlags
        totalFaults = faultCount
    End Sub

    ' One reference a tick; the total follows the last one.
    Private Sub tmrStep_Tick(sender As Object, e As EventArgs)
        ' Each tick adds one line. The tick after the last step stops the timer and shows the
        ' total. At 200 ms a tick, ten references take about two seconds before the total appears.
        If stepIndex < frameSteps.Count Then
            lstSteps.Items.Add($"{references(stepIndex)}: [{String.Join(" ", frameSteps(stepIndex))}] {If(faults(stepIndex), "Fault", "Hit")}")
            stepIndex += 1
        Else
            tmrStep.Stop()
            lblFaults.Text = "Total page faults: " & totalFaults
        End If
    End Sub
End Class
