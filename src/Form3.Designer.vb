Partial Class Form3
    Inherits Form

    ' The menu after login keeps the login window it came from.
    Public Sub New(loginWindow As Object)
        username = loginWindow
        InitializeComponent()
    End Sub

    ' Initialize components
    Private Sub InitializeComponent()
        ' Form properties
        Me.Text = "Account"
        Me.Size = New Size(300, 220)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False

        ' Controls
        Dim UserName As New Button With {.Name = "UserName", .Text = "Profile", .Location = New Point(20, 20), .Size = New Size(240, 30)}
        AddHandler UserName.Click, AddressOf UserName_Click

        Dim Cbut As New Button With {.Name = "Cbut", .Text = "Change password", .Location = New Point(20, 60), .Size = New Size(240, 30)}
        AddHandler Cbut.Click, AddressOf Cbut_Click

        Dim lOGbUT As New Button With {.Name = "lOGbUT", .Text = "Log out", .Location = New Point(20, 100), .Size = New Size(240, 30)}
        AddHandler lOGbUT.Click, AddressOf lOGbUT_Click

        Me.Controls.AddRange({UserName, Cbut, lOGbUT})
    End Sub

End Class
