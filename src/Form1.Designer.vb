Partial Class Form1
    Inherits Form

    ' Form Controls
    Private Button1 As Button
    Private Clear As Button
    Private Signup As Button
    Private Resetbutton As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    ' Initialize components
    Private Sub InitializeComponent()
        ' Form properties
        Me.Text = "Sign Up"
        Me.Size = New Size(460, 560)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        AddHandler Me.Load, AddressOf Form1_Load

        ' Labels
        Dim captions As String() = {"Full name", "User ID", "Password", "Re-type password", "Phone", "Email", "Date of birth", "Gender", "Security question", "Answer"}
        For i As Integer = 0 To captions.Length - 1
            Me.Controls.Add(New Label With {.Text = captions(i), .Location = New Point(20, 23 + i * 40), .Size = New Size(130, 20)})
        Next

        ' Controls
        Fname_T = New TextBox With {.Name = "Fname_T", .Location = New Point(160, 20), .Size = New Size(260, 20)}

        uid_T = New TextBox With {.Name = "uid_T", .Location = New Point(160, 60), .Size = New Size(100, 20), .ReadOnly = True}

        Label12 = New Label With {.Name = "Label12", .Location = New Point(270, 63), .Size = New Size(170, 20)}

        Dim passwordBox As New TextBox With {.Name = "password_T", .Location = New Point(160, 100), .Size = New Size(260, 20), .UseSystemPasswordChar = True}
        AddHandler passwordBox.TextChanged, AddressOf RePass_T_TextChanged
        password_T = passwordBox

        Dim rePassBox As New TextBox With {.Name = "RePass_T", .Location = New Point(160, 140), .Size = New Size(260, 20), .UseSystemPasswordChar = True}
        AddHandler rePassBox.TextChanged, AddressOf RePass_T_TextChanged
        RePass_T = rePassBox

        Label6 = New Label With {.Name = "Label6", .Location = New Point(160, 163), .Size = New Size(160, 15)}

        Dim showPassword As New CheckBox With {.Name = "CheckBox1", .Text = "Show", .Location = New Point(330, 160), .Size = New Size(90, 20)}
        AddHandler showPassword.CheckedChanged, AddressOf CheckBox1_CheckedChanged
        CheckBox1 = showPassword

        Dim phoneBox As New TextBox With {.Name = "phoneNum_t", .Location = New Point(160, 180), .Size = New Size(260, 20)}
        AddHandler phoneBox.TextChanged, AddressOf phoneNum_t_TextChanged
        phoneNum_t = phoneBox

        Dim emailBox As New TextBox With {.Name = "email_T", .Location = New Point(160, 220), .Size = New Size(260, 20)}
        AddHandler emailBox.TextChanged, AddressOf email_T_TextChanged
        email_T = emailBox

        Dim birthDate As New DateTimePicker With {.Name = "DateTimePicker1", .Location = New Point(160, 260), .Size = New Size(260, 20), .Value = New Date(2000, 1, 1)}
        AddHandler birthDate.ValueChanged, AddressOf DateTimePicker1_ValueChanged
        DateTimePicker1 = birthDate

        Dim gender As New ComboBox With {.Name = "ComboBox1", .Location = New Point(160, 300), .Size = New Size(260, 20), .DropDownStyle = ComboBoxStyle.DropDownList}
        gender.Items.AddRange({"Male", "Female"})
        ComboBox1 = gender

        Dim question As New ComboBox With {.Name = "ComboBox2", .Location = New Point(160, 340), .Size = New Size(260, 20), .DropDownStyle = ComboBoxStyle.DropDownList}
        question.Items.AddRange({"What is your pet's name?", "In which city were you born?", "What is your favourite food?"})
        AddHandler question.SelectedIndexChanged, AddressOf ComboBox2_SelectedIndexChanged_1
        ComboBox2 = question

        answer_T = New TextBox With {.Name = "answer_T", .Location = New Point(160, 380), .Size = New Size(260, 20)}

        Button1 = New Button With {.Name = "Button1", .Text = "Register", .Location = New Point(20, 440), .Size = New Size(95, 30)}
        AddHandler Button1.Click, AddressOf Button1_Click

        Clear = New Button With {.Name = "Clear", .Text = "Clear", .Location = New Point(125, 440), .Size = New Size(95, 30)}
        AddHandler Clear.Click, AddressOf Clear_Click

        Signup = New Button With {.Name = "Signup", .Text = "New sign-up", .Location = New Point(230, 440), .Size = New Size(95, 30)}
        AddHandler Signup.Click, AddressOf Signup_Click

        Resetbutton = New Button With {.Name = "Resetbutton", .Text = "Reset", .Location = New Point(335, 440), .Size = New Size(85, 30)}
        AddHandler Resetbutton.TextChanged, AddressOf Resetbutton_TextChanged

        Me.Controls.AddRange(New Control() {Fname_T, uid_T, Label12, password_T, RePass_T, Label6, CheckBox1, phoneNum_t, email_T, DateTimePicker1, ComboBox1, ComboBox2, answer_T, Button1, Clear, Signup, Resetbutton})
    End Sub

End Class
