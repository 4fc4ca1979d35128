Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Partial Public Class Form1

    Dim FNAME As String
    ''' <summary>
    ''' Set on load, shown in uid_T, and repeated in the success message once both rows are written.
    ''' </summary>
    Dim UID As Integer
    Private Label6 As Object
    Private CheckBox1 As Object
    Private phoneNum_t As Object
    Private email_T As Object
    Private RePass_T As Object
    Private Label12 As Object
    Private password_T As Object
    Private Fname_T As Object
    Private ComboBox1 As Object
    Private ComboBox2 As Object
    Private answer_T As Object

    Private Sub Form1_Load(sender As Object, e As EventArgs)
        'Generating user ID
        Label12.Text = "Please remember your userID"
        ' The match label stays hidden until the retype box gets text (see RePass_T_TextChanged).
        Label6.Visible = False
        Dim rng As Random = New Random
        ' Next excludes its upper bound, so the ID falls between 1000 and 9998. It is compared
        ' with existing New_Login rows only when the form is submitted.
        UID = rng.Next(1000, 9999)
        uid_T.Text = UID

    End Sub
    'sign up
    Private Sub Signup_Click(sender As Object, e As EventArgs)
        Dim SignUpPage As New Form1()
        SignUpPage.Show()

    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs)
        ' Ticking the box turns off masking on the first password box only; the retype box stays
        ' masked.
        password_T.UseSystemPasswordChar = Not CheckBox1.Checked
    End Sub

    Public Function IsValidEmail(email As String) As Boolean
        Dim pattern As String = "^([\w\.\-]+)@([\w\-]+)((\.(\w){2,})+)$"
        Dim emailRegex As Regex = New Regex(pattern)
        Return emailRegex.IsMatch(email)
    End Function

    ''' <summary>
    ''' Any non-letter, including a space or hyphen, fails the check, so "Ann Lee" is rejected. An
    ''' empty string returns True. Char.IsLetter accepts letters of any alphabet.
    ''' </summary>
    Private Function IsStringAllLetters(input As Object) As Boolean
        ' Loop through each character in the string
        For Each c As Char In input
            ' If the character is not a letter, return false
            If Not Char.IsLetter(c) Then
                Return False
            End If
        Next

        ' If the loop completes without finding a non-letter character, return true
        Return True
    End Function

    ''' <summary>
    ''' Text made only of whitespace counts as empty. SelectedIndex -1 means nothing was picked in
    ''' the gender or question combo box.
    ''' </summary>
    Private Function AllFieldsFilled() As Boolean
        ' Every field that is stored must hold text or a chosen item
        Dim textFields As Object() = {Fname_T, password_T, RePass_T, phoneNum_t, email_T, answer_T}
        For Each field In textFields
            If String.IsNullOrWhiteSpace(field.Text) Then
                Return False
            End If
        Next

        Return ComboBox1.SelectedIndex <> -1 AndAlso ComboBox2.SelectedIndex <> -1
    End Function

    ''' <summary>
    ''' The checks run in order and stop at the first failure with a message. Rows are written only
    ''' when all of them pass.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs)
        ' This trimmed copy is used only by the phone checks; the stored value is read again from
        ' the text box.
        Dim PhoneNum As String = phoneNum_t.Text.Trim()
        ' Check if textboxes are empty
        If Not AllFieldsFilled() Then

            MessageBox.Show("Please fill in all the required fields.")
            Return
        End If
        ' RePass_T_TextChanged keeps this flag: 1 means the retype box last equaled the password.
        If passwordsMatch <> 1 Then
            MessageBox.Show("Password missmatched!")
            Return
        End If

        ' AllFieldsFilled has already rejected blank phone text, so the trimmed value has a first
        ' character to index. That character must be a digit from 4 to 9.
        Dim validStartingDigits As String() = {"4", "5", "6", "7", "8", "9"}
        ' Check if phoneNumber starts with a valid digit
        If IsNothing(PhoneNum) OrElse Not validStartingDigits.Contains(PhoneNum(0)) Then
            MessageBox.Show("Please enter a valid phone number!")
            Return
        End If
        ' Check if phone number has 10 digits
        If PhoneNum.Length <> 10 Then
            MessageBox.Show("Please enter a valid phone number with 10 digits.")
            Return
        End If
        'Check if phone number has repeating digits
        If PhoneNum.Distinct().Count() = 1 Then
            ' Distinct leaves a single character only when all ten are the same, so 5555555555 is
            ' rejected while 5555555556 passes.
            MessageBox.Show("Please enter a valid phone number without repeating digits.")
            Return
        End If

        If Not IsStringAllLetters(Fname_T.Text) Then
            MessageBox.Show("Please enter a valid name without numeric keys or special characters.")
            Return
        End If

        Dim selectedDate As Date = DateTimePicker1.Value
        Dim age As Integer = CalculateAge(selectedDate)
        ' Both bounds are inclusive on CalculateAge's result. Someone who turned 45 today passes;
        ' someone who turns 15 tomorrow does not.
        If age < 15 OrElse age > 45 Then
            MessageBox.Show("Date of birth must correspond to an age between 15 and 45.")
            Return
        End If

        If Not IsValidEmail(email_T.Text) Then
            MessageBox.Show("Please enter a valid email!")
            Return
        End If

        ' The Using block closes the connection on every exit, including the early Return after
        ' the ID check.
        Using connection As New SqlConnection("Data Source=db-server.example\SQLEXPRESS;Initial Catalog=TMS;Integrated Security=True")
            connection.Open()

            ' Check whether the user ID already exists
            Dim queryAccounts As String = "SELECT COUNT(*) FROM New_Login WHERE User_ID = @UserID"
            Using commandCheck As New SqlCommand(queryAccounts, connection)
                commandCheck.Parameters.AddWithValue("@UserID", uid_T.Text)
                ' COUNT(*) yields a single value, which ExecuteScalar returns and is converted to
                ' Integer.
                Dim userCount As Integer = Convert.ToInt32(commandCheck.ExecuteScalar())

                If userCount > 0 Then
                    MessageBox.Show("Username already exists. Please choose a different username.")
                    Return
                End If
            End Using

            Try
                ' Insert data into accounts table
                Dim insertQueryAccounts As String = "INSERT INTO New_Login(Full_Name, User_ID, email, phone, DOB, gender) VALUES (@Fullname, @UserID, @email, @phone, @DOB, @gender)"
                ' Each value is passed as a parameter, not spliced into the SQL text. The phone is
                ' read untrimmed from the box, and gender is the selected item object.
                Using commandAccounts As New SqlCommand(insertQueryAccounts, connection)
                    commandAccounts.Parameters.AddWithValue("@Fullname", Fname_T.Text)
                    commandAccounts.Parameters.AddWithValue("@UserID", uid_T.Text)
                    commandAccounts.Parameters.AddWithValue("@email", email_T.Text)
                    commandAccounts.Parameters.AddWithValue("@phone", phoneNum_t.Text)
                    commandAccounts.Parameters.AddWithValue("@DOB", DateTimePicker1.Value)
                    commandAccounts.Parameters.AddWithValue("@gender", ComboBox1.SelectedItem)
                    commandAccounts.ExecuteNonQuery()
                End Using

                ' Insert data into login table
                Dim insertQueryLogin As String = "INSERT INTO ULOGIN(UID, PASSWORD, QUESTION, ANSWER) VALUES (@UserID, @PASSWORD, @QUESTION, @ANSWER)"
                ' The same ID links this row to the New_Login row. RePass_T can be stored as the
                ' password because submission requires it to match password_T.
                Using commandLogin As New SqlCommand(insertQueryLogin, connection)
                    commandLogin.Parameters.AddWithValue("@UserID", uid_T.Text)
                    commandLogin.Parameters.AddWithValue("@PASSWORD", RePass_T.Text)
                    commandLogin.Parameters.AddWithValue("@QUESTION", ComboBox2.SelectedItem)
                    commandLogin.Parameters.AddWithValue("@ANSWER", answer_T.Text)
                    commandLogin.ExecuteNonQuery()
                End Using

                MessageBox.Show("User information inserted successfully.")
                MessageBox.Show("Remember your user id,your user id is: " & UID)
                Dim accountInfoForm As New LabFlow.LabDataProcessor.clsLogin()
                accountInfoForm.Show()

            Catch ex As Exception
                ' This Catch covers only the two inserts and the opening of the clsLogin window.
                ' The connection open and the count query sit outside this Try.
                MessageBox.Show("An error occurred: " & ex.Message)
            End Try
        End Using

    End Sub

    'Date of Birth calculator
    Private Function CalculateAge(dob As Date) As Integer
        ' Subtracting years alone counts one too many while this year's birthday is still ahead.
        ' AddYears moves the birth date into the current year to test that: a year difference of
        ' 24 with the birthday next month gives 23.
        Dim today As Date = Date.Today
        Dim age As Integer = today.Year - dob.Year

        If today < dob.AddYears(age) Then
            age = age - 1
        End If

        Return age
    End Function

    Private Sub Clear_Click(sender As Object, e As EventArgs)
        ' Fields reset only on Yes; any other answer leaves them as typed.
        If MessageBox.Show("Are you sure you want to reset?", "", MessageBoxButtons.YesNo) = DialogResult.Yes Then
            ResetFields()
        End If
    End Sub
    ''' <summary>
    ''' UID and uid_T are not touched, so the same generated ID stays on the form after a reset.
    ''' </summary>
    Private Sub ResetFields()
        ' Reset values to default state
        Fname_T.Clear()

        password_T.Clear()

        RePass_T.Clear()

        phoneNum_t.Clear()

        email_T.Clear()
        answer_T.Clear()
        ComboBox1.SelectedIndex = -1
        ComboBox2.SelectedIndex = -1

        DateTimePicker1.Value = Date.Today

    End Sub

    Property uid_T As Object

    Property DateTimePicker1 As Object

    ''' <summary>
    ''' Starts at 1 and is changed only in RePass_T_TextChanged. Clearing the retype box hides the
    ''' label but keeps the last value.
    ''' </summary>
    Dim passwordsMatch As Integer = 1

    Private Sub RePass_T_TextChanged(sender As Object, e As EventArgs)
        If RePass_T.Text = "" Then
            Label6.Visible = False
        Else

            ' An exact, case-sensitive comparison with the current contents of password_T.
            If RePass_T.Text = password_T.Text Then
                Label6.Text = "Password matched"
                Label6.ForeColor = Color.Green
                Label6.Visible = True
                passwordsMatch = 1

            Else
                Label6.Text = "Password not matched"
                Label6.ForeColor = Color.Red
                Label6.Visible = True
                passwordsMatch = 0
            End If
        End If
    End Sub

    Private Sub ComboBox2_SelectedIndexChanged_1(sender As Object, e As EventArgs)

    End Sub

    Private Sub DateTimePicker1_ValueChanged(sender As Object, e As EventArgs)
        Dim SelectedDate As Date = DateTimePicker1.Value
        ' These are fixed calendar bounds, separate from the age check at submission, which is
        ' measured from today. A pick outside them is replaced with the lower bound.
        Dim MinBirthDate As New Date(1979, 1, 1)
        Dim MaxBirthDate As New Date(2009, 12, 31)
        If SelectedDate < MinBirthDate OrElse SelectedDate > MaxBirthDate Then
            MessageBox.Show("User should be born between 1st jan of 1979-31st dec of 2009")
            DateTimePicker1.Value = MinBirthDate
        End If
    End Sub

    ''' <summary>
    ''' Expects at least one character after trimming, since PhoneNum(0) is read. The checks only
    ''' show messages and never return early, and every path reaches Return 1.
    ''' </summary>
    Private Function phonenumval(PhoneNum As String) As Integer
        PhoneNum = PhoneNum.Trim()
        Dim validStartingDigits As String() = {"4", "5", "6", "7", "8", "9"}
        ' Check if phoneNumber starts with a valid digit
        If Not validStartingDigits.Contains(PhoneNum(0)) Then
            MessageBox.Show("Please enter a valid phone number!")

        End If

        ' Check if phone number has 10 digits
        If PhoneNum.Length = 10 Then
            ' The repeated-digit check runs only for numbers exactly ten characters long.
            If PhoneNum.Distinct().Count() = 1 Then
                MessageBox.Show("Please enter a valid phone number!")



            End If

        End If

        Return 1
    End Function

    Private Sub Resetbutton_TextChanged(sender As Object, e As EventArgs)
        Dim Reset As New Form
        Reset.Show()

    End Sub

    Private Sub phoneNum_t_TextChanged(sender As Object, e As EventArgs)

    End Sub
    Private Sub email_T_TextChanged(sender As Object, e As EventArgs)

        ' Assigning Text moves the caret, so its position is saved before lowercasing and restored
        ' after. Any nested pass finds the text already lowercase.
        Dim EmailVal As Integer = email_T.SelectionStart
        email_T.Text = email_T.Text.ToLower()
        email_T.SelectionStart = EmailVal
    End Sub

End Class
