''' <summary>
''' Logging out asks for confirmation and goes ahead only on Yes. If the username field holds a
''' clsLogin, its two text boxes are cleared, and then the field is shown. A second button opens a
''' LabFlow.LabDataProcessor window; the profile handler creates a form without showing it.
''' </summary>
Public Class Form3
    Private ReadOnly username As Object
    Private Sub UserName_Click(sender As Object, e As EventArgs)
        Dim profileform As New Form
    End Sub

    Private Sub lOGbUT_Click(sender As Object, e As EventArgs)
        If MessageBox.Show("Are you sure you want to log out from this account?", "", MessageBoxButtons.YesNo) <> DialogResult.Yes Then Return

        Dim loginForm As LabFlow.LabDataProcessor.clsLogin = TryCast(username, LabFlow.LabDataProcessor.clsLogin)
        If TypeOf username Is LabFlow.LabDataProcessor.clsLogin Then
            loginForm.TextBox1.Clear()
            loginForm.TextBox2.Clear()
        End If

        username.Show()
    End Sub


    Private Sub Cbut_Click(sender As Object, e As EventArgs)
        Dim changeform As New LabFlow.LabDataProcessor()
        changeform.Show()
    End Sub
End Class
