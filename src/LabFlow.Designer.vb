Partial Class LabFlow

    ' The password recovery window
    Partial Class LabDataProcessor
        Inherits Form

        ' Form Controls
        Private ShowQuestion As Button
        Private ShowPassword As Button
        Private OpenMainForm As Button

        Public Sub New()
            InitializeComponent()
        End Sub

        ' Initialize components
        Private Sub InitializeComponent()
            ' Form properties
            Me.Text = "Forgot Password"
            Me.Size = New Size(420, 300)
            Me.FormBorderStyle = FormBorderStyle.FixedSingle
            Me.MaximizeBox = False

            ' Controls
            Dim userIdLabel As New Label With {.Text = "User ID", .Location = New Point(20, 23), .Size = New Size(100, 20)}
            TextBox1 = New TextBox With {.Name = "TextBox1", .Location = New Point(130, 20), .Size = New Size(150, 20)}

            ShowQuestion = New Button With {.Name = "ShowQuestion", .Text = "Show question", .Location = New Point(290, 17), .Size = New Size(100, 26)}
            AddHandler ShowQuestion.Click, AddressOf ShowQuestion_Click

            Label2 = New Label With {.Name = "Label2", .Location = New Point(20, 60), .Size = New Size(370, 20), .Visible = False}

            Dim answerLabel As New Label With {.Text = "Answer", .Location = New Point(20, 103), .Size = New Size(100, 20)}
            TextBox2 = New TextBox With {.Name = "TextBox2", .Location = New Point(130, 100), .Size = New Size(150, 20)}

            ShowPassword = New Button With {.Name = "ShowPassword", .Text = "Show password", .Location = New Point(290, 97), .Size = New Size(100, 26)}
            AddHandler ShowPassword.Click, AddressOf ShowPassword_Click

            Label4 = New Label With {.Name = "Label4", .Location = New Point(20, 140), .Size = New Size(370, 20), .Visible = False}

            OpenMainForm = New Button With {.Name = "OpenMainForm", .Text = "Main", .Location = New Point(20, 200), .Size = New Size(100, 30)}
            AddHandler OpenMainForm.Click, AddressOf OpenMainForm_Click

            Me.Controls.AddRange(New Control() {userIdLabel, TextBox1, ShowQuestion, Label2, answerLabel, TextBox2, ShowPassword, Label4, OpenMainForm})
        End Sub

        ' The login window
        Partial Class clsLogin
            Inherits Form

            ' Form Controls
            Private Login As Button
            Private ForgetPassword As Button
            Private Button2 As Button

            Public Sub New()
                InitializeComponent()
            End Sub

            ' Initialize components
            Private Sub InitializeComponent()
                ' Form properties
                Me.Text = "Login"
                Me.Size = New Size(360, 250)
                Me.FormBorderStyle = FormBorderStyle.FixedSingle
                Me.MaximizeBox = False
                AddHandler Me.Load, AddressOf Login_Load

                ' Controls
                Dim userIdLabel As New Label With {.Text = "User ID", .Location = New Point(20, 23), .Size = New Size(90, 20)}
                TextBox1 = New TextBox With {.Name = "TextBox1", .Location = New Point(120, 20), .Size = New Size(200, 20)}

                Dim passwordLabel As New Label With {.Text = "Password", .Location = New Point(20, 63), .Size = New Size(90, 20)}
                TextBox2 = New TextBox With {.Name = "TextBox2", .Location = New Point(120, 60), .Size = New Size(200, 20), .UseSystemPasswordChar = True}

                Dim showPassword As New CheckBox With {.Name = "CheckBox1", .Text = "Show password", .Location = New Point(120, 90), .Size = New Size(200, 20)}
                AddHandler showPassword.CheckedChanged, AddressOf Checkbox1_Checkedchanged
                CheckBox1 = showPassword

                Login = New Button With {.Name = "Login", .Text = "Login", .Location = New Point(20, 140), .Size = New Size(95, 30)}
                AddHandler Login.Click, AddressOf Login_Click

                ForgetPassword = New Button With {.Name = "ForgetPassword", .Text = "Forgot password", .Location = New Point(122, 140), .Size = New Size(105, 30)}
                AddHandler ForgetPassword.Click, AddressOf ForgetPassword_Click

                Button2 = New Button With {.Name = "Button2", .Text = "Sign up", .Location = New Point(234, 140), .Size = New Size(86, 30)}
                AddHandler Button2.Click, AddressOf Button2_Click

                Me.Controls.AddRange(New Control() {userIdLabel, TextBox1, passwordLabel, TextBox2, CheckBox1, Login, ForgetPassword, Button2})
            End Sub
        End Class
    End Class

End Class
