''' <summary>
''' Drives a HeroPanel window through its buttons and checks its four stat fields, the message boxes
''' its battles open and its calculation label. Controls are found by name anywhere in the window's
''' control tree. Modals answers each message box so that a click that opens one returns. The
''' fixture runs on an STA thread, which Windows Forms windows and modal boxes need. Each test opens
''' a new window and expects it to start at 100 health, 10 attack, level 1 and $0.
''' </summary>
<TestFixture, Apartment(ApartmentState.STA)>
Public Class HeroPanelTests

    Private Shared Function Status(window As HeroPanel) As String
        ' Joins the four stat fields in a fixed order with " | ", so that one comparison checks
        ' every stat; Find throws unless exactly one control has the name.
        Return String.Join(" | ", {"txtMaxHealth", "txtAttackDamage", "txtLevel", "txtMoney"}.Select(Function(name) Modals.Find(window, name).Text))
    End Function

    Private Shared Sub Click(window As HeroPanel, name As String)
        DirectCast(Modals.Find(window, name), Button).PerformClick()
    End Sub

    <Test>
    Public Sub RefreshShowsTheHero()
        Using window As New HeroPanel()
            window.Show()
            Click(window, "RefreshButton")
            Assert.That(Status(window), [Is].EqualTo("MAX HEALTH: 100 | ATTACK: 10 | LEVEL: 1 | MONEY: $0"))
        End Using
    End Sub

    <Test>
    Public Sub PracticeRaisesTheStats()
        Using window As New HeroPanel()
            window.Show()
            Click(window, "PracticeButton")
            ' One practice adds 10 health and 5 attack and leaves level and money alone.
            Assert.That(Status(window), [Is].EqualTo("MAX HEALTH: 110 | ATTACK: 15 | LEVEL: 1 | MONEY: $0"))
        End Using
    End Sub

    <Test>
    Public Sub BattleWinsTiesAndLosses()
        Using window As New HeroPanel(), boxes As New Modals()
            window.Show()
            ' Level 1 (110) against the Slime (55): a win
            Click(window, "BattleButton")
            Assert.That(boxes.Messages.Last(), Does.EndWith("You won against the Slime!"))
            ' A win adds one level and $10 and leaves health and attack unchanged; the fighting
            ' values in these comments are health plus attack, 100 + 10 = 110.
            Assert.That(Status(window), [Is].EqualTo("MAX HEALTH: 100 | ATTACK: 10 | LEVEL: 2 | MONEY: $10"))
            ' Level 2 (110) against the Goblin (125): a loss changes nothing
            Click(window, "BattleButton")
            Assert.That(boxes.Messages.Last(), Does.EndWith("You lost to the Goblin..."))
            Assert.That(Status(window), [Is].EqualTo("MAX HEALTH: 100 | ATTACK: 10 | LEVEL: 2 | MONEY: $10"))
            ' After practice (125) a tie counts as a win, and level 3 meets the Dragon
            Click(window, "PracticeButton")
            Click(window, "BattleButton")
            Assert.That(boxes.Messages.Last(), Does.EndWith("You won against the Goblin!"))
            Click(window, "BattleButton")
            Assert.That(boxes.Messages.Last(), Does.EndWith("You lost to the Dragon..."))
            Assert.That(Status(window), [Is].EqualTo("MAX HEALTH: 110 | ATTACK: 15 | LEVEL: 3 | MONEY: $20"))
        End Using
    End Sub

    <Test>
    Public Sub CalculateGivesTheTrapezoidArea()
        Using window As New HeroPanel()
            window.Show()
            Modals.Find(window, "txtJyotei").Text = "3"
            Modals.Find(window, "txtKatei").Text = "4"
            Modals.Find(window, "txtTakasa").Text = "3"
            Click(window, "CalculateButton")
            ' 10.5 is stored as 10
            Assert.That(Modals.Find(window, "lblMenseki").Text, [Is].EqualTo("10"))
            Modals.Find(window, "txtTakasa").Text = "high"
            ' The panel does not catch a non-numeric entry, so the InvalidCastException escapes
            ' through PerformClick.
            Assert.Throws(Of InvalidCastException)(Sub() Click(window, "CalculateButton"))
        End Using
    End Sub

End Class
