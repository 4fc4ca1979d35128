''' <summary>
''' Shows a hero's stats on a form and changes them through button handlers; battle wins, practice
''' and refresh all end by calling UpdateStatus so the labels match the hero. Battles pick an enemy
''' from the hero's level and compare summed stats. A separate handler computes a trapezoid's area
''' from three text boxes.
''' </summary>
Public Class HeroPanel

    Private txtJyotei As Object
    Private txtMaxHealth As Object
    Private txtAttackDamage As Object
    Private txtLevel As Object
    Private joutei As Integer
    Private katei As Integer
    Private takasa As Integer
    Private menseki As Integer
    Private txtKatei As Object
    Private txtTakasa As Object
    Private lblMenseki As Object
    Private hero As Object = New Hero
    Private txtMoney As Object

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub UpdateStatus()
        txtMaxHealth.Text = "MAX HEALTH: " & hero.Health.ToString()
        txtAttackDamage.Text = "ATTACK: " & hero.Attack.ToString()
        txtLevel.Text = "LEVEL: " & hero.Level.ToString()
        txtMoney.Text = "MONEY: $" & hero.Money.ToString()
    End Sub

    Private Sub RefreshButton_Click(sender As Object, e As EventArgs)
        UpdateStatus() ' 更新ステータス表示
    End Sub

    Private Sub BattleButton_Click(sender As Object, e As EventArgs)
        Dim enemy As Object = Nothing

        ' レベルに応じた敵の選択
        Select Case hero.Level
            ' Only levels 1 and 2 get fixed enemies; any other level, including 0 or negatives,
            ' falls through to Dragon.
            Case 1
                enemy = New Slime
            Case 2
                enemy = New Goblin
            Case Else
                enemy = New Dragon
        End Select

        ' 戦闘処理
        Dim heroTotal As Integer = hero.MaxHealth + hero.Attack
        Dim enemyTotal As Integer = enemy.Health + enemy.Attack

        ' A tie counts as a win; a win adds 10 money and one level, which changes the enemy picked
        ' next time.
        If heroTotal >= enemyTotal Then
            MessageBox.Show("You won against the " & enemy.GetType().Name & "!")
            hero.Money += 10 ' 勝てば報酬を得る
            hero.Level += 1
            UpdateStatus() ' ステータス更新
        Else
            MessageBox.Show("You lost to the " & enemy.GetType().Name & "...")
        End If
    End Sub

    Private Sub PracticeButton_Click(sender As Object, e As EventArgs)
        hero.Practice()
        UpdateStatus() ' ステータス更新
    End Sub

    Private Sub CalculateButton_Click(sender As Object, e As EventArgs)
        ' Each box's text is converted implicitly to Integer, so non-numeric text throws here.
        joutei = txtJyotei.Text
        katei = txtKatei.Text
        takasa = txtTakasa.Text
        ' The halved value rounds to even when stored: 3, 4 and 3 give 21 / 2 = 10.5, kept as 10.
        menseki = ((joutei + katei) * takasa) / 2
        lblMenseki.Text = menseki
    End Sub


End Class
