Partial Class HeroPanel
    Inherits Form

    ' Form Controls
    Private RefreshButton As Button
    Private BattleButton As Button
    Private PracticeButton As Button
    Private CalculateButton As Button

    ' Initialize components
    Private Sub InitializeComponent()
        ' Form properties
        Me.Text = "Hero Panel"
        Me.Size = New Size(460, 360)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False

        ' Status
        txtMaxHealth = New Label With {.Name = "txtMaxHealth", .Location = New Point(20, 20), .Size = New Size(200, 20)}
        txtAttackDamage = New Label With {.Name = "txtAttackDamage", .Location = New Point(20, 45), .Size = New Size(200, 20)}
        txtLevel = New Label With {.Name = "txtLevel", .Location = New Point(20, 70), .Size = New Size(200, 20)}
        txtMoney = New Label With {.Name = "txtMoney", .Location = New Point(20, 95), .Size = New Size(200, 20)}

        RefreshButton = New Button With {.Name = "RefreshButton", .Text = "Refresh", .Location = New Point(240, 20), .Size = New Size(180, 28)}
        AddHandler RefreshButton.Click, AddressOf RefreshButton_Click

        BattleButton = New Button With {.Name = "BattleButton", .Text = "Battle", .Location = New Point(240, 55), .Size = New Size(180, 28)}
        AddHandler BattleButton.Click, AddressOf BattleButton_Click

        PracticeButton = New Button With {.Name = "PracticeButton", .Text = "Practice", .Location = New Point(240, 90), .Size = New Size(180, 28)}
        AddHandler PracticeButton.Click, AddressOf PracticeButton_Click

        ' Trapezoid: upper base, lower base and height
        Dim upperLabel As New Label With {.Text = "Upper base", .Location = New Point(20, 153), .Size = New Size(100, 20)}
        txtJyotei = New TextBox With {.Name = "txtJyotei", .Location = New Point(130, 150), .Size = New Size(100, 20)}
        Dim lowerLabel As New Label With {.Text = "Lower base", .Location = New Point(20, 183), .Size = New Size(100, 20)}
        txtKatei = New TextBox With {.Name = "txtKatei", .Location = New Point(130, 180), .Size = New Size(100, 20)}
        Dim heightLabel As New Label With {.Text = "Height", .Location = New Point(20, 213), .Size = New Size(100, 20)}
        txtTakasa = New TextBox With {.Name = "txtTakasa", .Location = New Point(130, 210), .Size = New Size(100, 20)}

        CalculateButton = New Button With {.Name = "CalculateButton", .Text = "Calculate area", .Location = New Point(240, 178), .Size = New Size(180, 28)}
        AddHandler CalculateButton.Click, AddressOf CalculateButton_Click

        Dim areaLabel As New Label With {.Text = "Area", .Location = New Point(20, 253), .Size = New Size(100, 20)}
        lblMenseki = New Label With {.Name = "lblMenseki", .Location = New Point(130, 253), .Size = New Size(100, 20)}

        Me.Controls.AddRange(New Control() {txtMaxHealth, txtAttackDamage, txtLevel, txtMoney, RefreshButton, BattleButton, PracticeButton, upperLabel, txtJyotei, lowerLabel, txtKatei, heightLabel, txtTakasa, CalculateButton, areaLabel, lblMenseki})
    End Sub

End Class
