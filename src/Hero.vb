''' <summary>
''' The hero of the hero panel. It starts at level 1 with no money.
''' </summary>
Public Class Hero
    Public Property MaxHealth As Integer = 100
    Public Property Health As Integer = 100
    Public Property Attack As Integer = 10
    Public Property Level As Integer = 1
    Public Property Money As Integer = 0

    ' 練習で体力と攻撃力が上がる
    Public Sub Practice()
        MaxHealth += 10
        Health = MaxHealth
        Attack += 5
    End Sub
End Class

' レベル1の敵
Public Class Slime
    Public Property Health As Integer = 50
    Public Property Attack As Integer = 5
End Class

' レベル2の敵
Public Class Goblin
    Public Property Health As Integer = 110
    Public Property Attack As Integer = 15
End Class

' レベル3以上の敵
Public Class Dragon
    Public Property Health As Integer = 200
    Public Property Attack As Integer = 40
End Class
