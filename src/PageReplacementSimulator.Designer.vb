Partial Class PageReplacementSimulator
    Inherits Form

    ' Form Controls
    Private btnFifo As Button
    Private btnLru As Button
    Private btnOptimal As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    ' Initialize components
    Private Sub InitializeComponent()
        ' Form properties
        Me.Text = "Page Replacement Simulator"
        Me.Size = New Size(520, 200)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False

        ' Header
        Dim pagesLabel As New Label With {.Text = "Reference string", .Location = New Point(20, 20), .Size = New Size(110, 20)}
        RdmPgs = New Label With {.Name = "RdmPgs", .Location = New Point(140, 20), .Size = New Size(350, 20)}
        Dim framesLabel As New Label With {.Text = "Frames", .Location = New Point(20, 50), .Size = New Size(110, 20)}
        PgsFrms = New Label With {.Name = "PgsFrms", .Location = New Point(140, 50), .Size = New Size(100, 20)}

        ' Controls
        btnFifo = New Button With {.Name = "btnFifo", .Text = "FIFO", .Location = New Point(20, 100), .Size = New Size(150, 30)}
        AddHandler btnFifo.Click, AddressOf FifoClick

        btnLru = New Button With {.Name = "btnLru", .Text = "LRU", .Location = New Point(180, 100), .Size = New Size(150, 30)}
        AddHandler btnLru.Click, AddressOf LruClick

        btnOptimal = New Button With {.Name = "btnOptimal", .Text = "Optimal", .Location = New Point(340, 100), .Size = New Size(150, 30)}
        AddHandler btnOptimal.Click, AddressOf OptimalClick

        Me.Controls.AddRange(New Control() {pagesLabel, RdmPgs, framesLabel, PgsFrms, btnFifo, btnLru, btnOptimal})
    End Sub

End Class
