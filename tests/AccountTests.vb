Imports LoginWindow = DrataNor.LabFlow.LabDataProcessor.clsLogin
Imports PasswordWindow = DrataNor.LabFlow.LabDataProcessor

''' <summary>
''' Windows Forms controls and their modal boxes need a single-threaded apartment, so the fixture
''' runs its tests on an STA thread.
''' </summary>
<TestFixture, Apartment(ApartmentState.STA)>
Public Class AccountTests

    ' A sign-up window as the start opens it, filled with valid input
    Private Shared Function SignUp() As Form1
        ' The id is read from the shown window. Any rows already holding that id are then deleted
        ' from both tables, so the id the window proposes is free for this test.
        Dim window As New Form1()
        window.Show()
        Dim uid = Modals.Find(window, "uid_T").Text
        Db.Execute("TMS", "DELETE FROM New_Login WHERE User_ID = @p0", uid)
        Db.Execute("TMS", "DELETE FROM ULOGIN WHERE UID = @p0", uid)
        Modals.Find(window, "Fname_T").Text = "Ana"
        Modals.Find(window, "password_T").Text = "Secret1"
        Modals.Find(window, "RePass_T").Text = "Secret1"
        Modals.Find(window, "phoneNum_t").Text = "9876543210"
        Modals.Find(window, "email_T").Text = "ana@example.com"
        Modals.Find(window, "DateTimePicker1").Value = New Date(2000, 5, 1)
        ' Index 1 is the gender stored as "Female", which is what the stored-row check in the
        ' first test expects.
        Modals.Find(window, "ComboBox1").SelectedIndex = 1
        Modals.Find(window, "ComboBox2").SelectedIndex = 0
        Modals.Find(window, "answer_T").Text = "Rex"
        Return window
    End Function

    ' A stored account with id 5000 and password Secret1
    Private Shared Sub StoreAccount()
        ' Deleting before inserting keeps this repeatable: two calls still leave a single ULOGIN
        ' row for 5000.
        Db.Execute("TMS", "DELETE FROM ULOGIN WHERE UID = @p0", "5000")
        Db.Execute("TMS", "INSERT INTO ULOGIN (UID, PASSWORD, QUESTION, ANSWER) VALUES (@p0, @p1, @p2, @p3)", "5000", "Secret1", "What is your pet's name?", "Rex")
    End Sub

    Private Shared Sub Click(window As Form, name As String)
        ' The cast fails if the named control is not a Button. PerformClick raises its Click
        ' handler as a user click would.
        DirectCast(Modals.Find(window, name), Button).PerformClick()
    End Sub

    ' A login window as a user fills it in
    Private Shared Function FilledLogin(uid As String, password As String) As LoginWindow
        Dim window As New LoginWindow()
        window.Show()
        Modals.Find(window, "TextBox1").Text = uid
        Modals.Find(window, "TextBox2").Text = password
        Return window
    End Function

    Private Shared Sub LogIn(uid As String, password As String)
        ' The login window is filled first and clicked at once. Nothing here closes it, so the
        ' tests that use this rely on their Modals block.
        Click(FilledLogin(uid, password), "Login")
    End Sub

    <Test>
    Public Sub SignUpStoresTheAccountAndOpensTheLogin()
        ' Both the Modals instance and the window are disposed when the block ends. The window is
        ' filled with valid input before any click.
        Using boxes As New Modals(), window = SignUp()
            Dim uid = Modals.Find(window, "uid_T").Text
            ' The id the sign-up window proposes must be exactly four digits.
            Assert.That(uid, Does.Match("^[0-9]{4}$"))
            Click(window, "Button1")
            ' A successful sign-up shows two messages in this order: the insert confirmation, then
            ' the reminder that repeats the id.
            Assert.That(boxes.Messages, [Is].EqualTo({": User information inserted successfully.", ": Remember your user id,your user id is: " & uid}))
            Assert.That(Db.Scalar("TMS", "SELECT CONCAT(Full_Name, email, phone, gender) FROM New_Login WHERE User_ID = @p0", uid), [Is].EqualTo("Anaana@example.com9876543210Female"))
            Assert.That(Db.Scalar("TMS", "SELECT CONCAT(PASSWORD, ANSWER) FROM ULOGIN WHERE UID = @p0", uid), [Is].EqualTo("Secret1Rex"))
            ' The login window is polled for with WaitFor instead of being checked once.
            Assert.That(Modals.WaitFor(Function() boxes.Opened.OfType(Of LoginWindow).Any()), [Is].True)
        End Using
    End Sub

    <Test>
    Public Sub SignUpChecksEachField()
        ' Each case breaks one field of the otherwise valid form and names the message expected
        ' last. "secret1" differs from "Secret1" only in case. "3876543210" has ten digits but
        ' starts with 3. "987654321" has nine digits. "9999999999" repeats one digit. A birth year
        ' of 2012 is outside the 15–45 age range. The last case inserts the window's own id into
        ' New_Login first, so the id is already taken.
        Dim cases As New List(Of Tuple(Of Action(Of Form1), String)) From {
            Tuple.Create(Of Action(Of Form1), String)(Sub(w) Modals.Find(w, "answer_T").Text = " ", "Please fill in all the required fields."),
            Tuple.Create(Of Action(Of Form1), String)(Sub(w) Modals.Find(w, "ComboBox1").SelectedIndex = -1, "Please fill in all the required fields."),
            Tuple.Create(Of Action(Of Form1), String)(Sub(w) Modals.Find(w, "RePass_T").Text = "secret1", "Password missmatched!"),
            Tuple.Create(Of Action(Of Form1), String)(Sub(w) Modals.Find(w, "phoneNum_t").Text = "3876543210", "Please enter a valid phone number!"),
            Tuple.Create(Of Action(Of Form1), String)(Sub(w) Modals.Find(w, "phoneNum_t").Text = "987654321", "Please enter a valid phone number with 10 digits."),
            Tuple.Create(Of Action(Of Form1), String)(Sub(w) Modals.Find(w, "phoneNum_t").Text = "9999999999", "Please enter a valid phone number without repeating digits."),
            Tuple.Create(Of Action(Of Form1), String)(Sub(w) Modals.Find(w, "Fname_T").Text = "Ana2", "Please enter a valid name without numeric keys or special characters."),
            Tuple.Create(Of Action(Of Form1), String)(Sub(w) Modals.Find(w, "DateTimePicker1").Value = New Date(2012, 1, 1), "Date of birth must correspond to an age between 15 and 45."),
            Tuple.Create(Of Action(Of Form1), String)(Sub(w) Modals.Find(w, "email_T").Text = "ana@example", "Please enter a valid email!"),
            Tuple.Create(Of Action(Of Form1), String)(Sub(w) Db.Execute("TMS", "INSERT INTO New_Login (User_ID) VALUES (@p0)", Modals.Find(w, "uid_T").Text), "Username already exists. Please choose a different username.")}
        ' Every case gets a fresh window and Modals, so one case's edit never carries into the
        ' next.
        For Each check In cases
            Using boxes As New Modals(), window = SignUp()
                check.Item1.Invoke(window)
                Click(window, "Button1")
                Assert.That(boxes.Messages.Last(), [Is].EqualTo(": " & check.Item2))
                ' Finding no ULOGIN row for the id shows that a refused sign-up stored nothing.
                Assert.That(Db.Scalar("TMS", "SELECT COUNT(*) FROM ULOGIN WHERE UID = @p0", Modals.Find(window, "uid_T").Text), [Is].EqualTo(0))
            End Using
        Next
    End Sub

    <Test>
    Public Sub SignUpShowsMatchingPasswordsAndBirthDateLimits()
        Using boxes As New Modals(), window = SignUp()
            Dim label = Modals.Find(window, "Label6")
            ' SignUp fills both password boxes with "Secret1", so Label6 already shows the match
            ' in green. Typing "Secret" flips it to red without any click.
            Assert.That({label.Text, label.ForeColor}, [Is].EqualTo({"Password matched", Color.Green}))
            Modals.Find(window, "RePass_T").Text = "Secret"
            Assert.That({label.Text, label.ForeColor}, [Is].EqualTo({"Password not matched", Color.Red}))
            ' 1970 is before the allowed range. Exactly one message appears, and the picker is
            ' moved to 1 January 1979.
            Modals.Find(window, "DateTimePicker1").Value = New Date(1970, 1, 1)
            Assert.That(boxes.Messages.Single(), Does.Contain("User should be born between"))
            Assert.That(Modals.Find(window, "DateTimePicker1").Value, [Is].EqualTo(New Date(1979, 1, 1)))
        End Using
    End Sub

    <Test>
    Public Sub ClearResetsTheFields()
        ' The "Yes" answer confirms the reset prompt, which is the first message shown.
        Using boxes As New Modals() With {.Answer = "Yes"}, window = SignUp()
            Click(window, "Clear")
            Assert.That(boxes.Messages.First(), [Is].EqualTo(": Are you sure you want to reset?"))
            For Each name In {"Fname_T", "password_T", "RePass_T", "phoneNum_t", "email_T", "answer_T"}
                ' The box name is passed as the assertion message, so a failure names the box that
                ' was not cleared.
                Assert.That(Modals.Find(window, name).Text, [Is].Empty, name)
            Next
            Assert.That(Modals.Find(window, "ComboBox1").SelectedIndex, [Is].EqualTo(-1))
            Assert.That(Modals.Find(window, "ComboBox2").SelectedIndex, [Is].EqualTo(-1))
        End Using
    End Sub

    <Test>
    Public Sub ShowPasswordTogglesAndEmailIsLowered()
        Using boxes As New Modals(), window = SignUp(), login As New LoginWindow()
            login.Show()
            ' Both windows have a CheckBox1 that drives their password box, so one loop checks
            ' each in turn: hidden, shown, hidden again.
            For Each pair In {Tuple.Create(Of Form, String)(window, "password_T"), Tuple.Create(Of Form, String)(login, "TextBox2")}
                Dim box As TextBox = Modals.Find(pair.Item1, pair.Item2)
                Assert.That(box.UseSystemPasswordChar, [Is].True)
                Modals.Find(pair.Item1, "CheckBox1").Checked = True
                Assert.That(box.UseSystemPasswordChar, [Is].False)
                Modals.Find(pair.Item1, "CheckBox1").Checked = False
                Assert.That(box.UseSystemPasswordChar, [Is].True)
            Next
            ' Mixed-case email text is lowered as soon as it is set, with no click needed.
            Modals.Find(window, "email_T").Text = "Ana@Example.COM"
            Assert.That(Modals.Find(window, "email_T").Text, [Is].EqualTo("ana@example.com"))
        End Using
    End Sub

    ' Two login windows open, filled before either logs in
    Private Shared Function TwoLoginWindows() As LoginWindow()
        ' Both windows are filled before either logs in. Each must then read its own boxes, or the
        ' second fill would overwrite the first window's credentials.
        Return {FilledLogin("5000", "Secret1"), FilledLogin("5001", "Other2")}
    End Function

    <Test>
    Public Sub EachLoginWindowLogsInWithItsOwnBoxes()
        StoreAccount()
        Db.Execute("TMS", "DELETE FROM ULOGIN WHERE UID = @p0", "5001")
        ' Account 5001 is stored with no question or answer, which is enough for a login.
        Db.Execute("TMS", "INSERT INTO ULOGIN (UID, PASSWORD) VALUES (@p0, @p1)", "5001", "Other2")
        Using boxes As New Modals()
            For Each window In TwoLoginWindows()
                Click(window, "Login")
            Next
            ' Each window logs in once, giving two success messages and two menu windows.
            Assert.That(boxes.Messages, [Is].EqualTo({": Login Succesfully", ": Login Succesfully"}))
            Assert.That(Modals.WaitFor(Function() boxes.Opened.OfType(Of Form3).Count() = 2), [Is].True)
        End Using
    End Sub

    <Test>
    Public Sub LoginRefusesWrongPasswordsCaseChangesAndEmptyBoxes()
        StoreAccount()
        Using boxes As New Modals()
            ' "Secret2" is wrong. "secret1" differs only in case, so it is refused as well. An
            ' empty password gets the fill-in message instead of the invalid-login one.
            LogIn("5000", "Secret2")
            LogIn("5000", "secret1")
            LogIn("5000", "")
            Assert.That(boxes.Messages, [Is].EqualTo({
                ": Invalid login. Please enter valid credentials and try again.",
                ": Invalid login. Please enter valid credentials and try again.",
                ": please fill the credentials"}))
            ' No menu window opens for any refused attempt.
            Assert.That(boxes.Opened.OfType(Of Form3), [Is].Empty)
        End Using
    End Sub

    <Test>
    Public Sub PasswordRecoveryShowsTheQuestion()
        StoreAccount()
        Using boxes As New Modals(), window As New PasswordWindow()
            window.Show()
            ' Three clicks in a row: no id, the unknown id "0001", then the stored 5000. Only the
            ' first two show messages, and the third puts the question into Label2.
            Click(window, "ShowQuestion")
            Modals.Find(window, "TextBox1").Text = "0001"
            Click(window, "ShowQuestion")
            Modals.Find(window, "TextBox1").Text = "5000"
            Click(window, "ShowQuestion")
            Assert.That(boxes.Messages, [Is].EqualTo({": Please enter a user ID.", ": No question found for the provided user ID."}))
            Assert.That(Modals.Find(window, "Label2").Text, [Is].EqualTo("Question: What is your pet's name?"))
        End Using
    End Sub

    <Test>
    Public Sub PasswordRecoveryShowsThePasswordForTheRightAnswer()
        StoreAccount()
        Using boxes As New Modals(), window As New PasswordWindow()
            window.Show()
            Modals.Find(window, "TextBox1").Text = "5000"
            ' The first click has no answer and the second a wrong one; both leave Label4 hidden.
            ' Only "Rex" reveals the stored password.
            Click(window, "ShowPassword")
            Modals.Find(window, "TextBox2").Text = "Tom"
            Click(window, "ShowPassword")
            Assert.That(Modals.Find(window, "Label4").Visible, [Is].False)
            Modals.Find(window, "TextBox2").Text = "Rex"
            Click(window, "ShowPassword")
            Assert.That(boxes.Messages, [Is].EqualTo({": Please enter the answer.", ": please enter valid answer for the question that is linked with the user id."}))
            Assert.That(Modals.Find(window, "Label4").Text, [Is].EqualTo("your password is: Secret1"))
        End Using
    End Sub

    <Test>
    Public Sub MenuLogsOutToTheLoginWindowAndOpensThePasswordWindow()
        Using boxes As New Modals()
            Dim logins = TwoLoginWindows()
            ' The menu window takes the login window it returns to. The login is hidden here to
            ' match what a successful login leaves behind.
            Dim login = logins(0), menu As New Form3(login)
            login.Hide()
            menu.Show()
            ' Answering "No" to the logout prompt leaves the login window hidden and still filled.
            boxes.Answer = "No"
            Click(menu, "lOGbUT")
            Assert.That(Modals.Find(login, "TextBox1").Text & Modals.Find(login, "TextBox2").Text, [Is].EqualTo("5000Secret1"))
            Assert.That(login.Visible, [Is].False)
            ' After "Yes", only the login window the menu was given is cleared and shown. The
            ' second login window keeps "5001Other2".
            boxes.Answer = "Yes"
            Click(menu, "lOGbUT")
            Assert.That(boxes.Messages, [Is].EqualTo({": Are you sure you want to log out from this account?", ": Are you sure you want to log out from this account?"}))
            Assert.That(Modals.Find(login, "TextBox1").Text & Modals.Find(login, "TextBox2").Text, [Is].Empty)
            Assert.That(Modals.Find(logins(1), "TextBox1").Text & Modals.Find(logins(1), "TextBox2").Text, [Is].EqualTo("5001Other2"))
            Assert.That(login.Visible, [Is].True)
            ' Cbut opens the password window. The test waits until a visible instance of it
            ' appears.
            Click(menu, "Cbut")
            Assert.That(Modals.WaitFor(Function() boxes.Opened.OfType(Of PasswordWindow).Any(Function(w) w.Visible)), [Is].True)
        End Using
    End Sub

End Class
