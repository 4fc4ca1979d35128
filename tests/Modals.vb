Imports System.Reflection

''' <summary>
''' Records and closes the message boxes and dialogs that a click opens, as a user would, so that
''' the click returns. Mono's message box is a modal form whose text is in msgbox_text.
''' </summary>
Public NotInheritable Class Modals
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    ' The button a message box is answered with
    Public Property Answer As String = "OK"
    ' Acts on any other modal window on each look; True closes it.
    Public Property OnDialog As Func(Of Form, Boolean)
    ' The windows a click opened without a dialog; Dispose closes them with the rest
    Public ReadOnly Opened As New List(Of Form)

    Private ReadOnly timer As New Windows.Forms.Timer With {.Interval = 50}
    Private ReadOnly before As List(Of Form)

    Public Sub New()
        before = Application.OpenForms.Cast(Of Form)().ToList()
        AddHandler timer.Tick, AddressOf Look
        timer.Start()
    End Sub

    Private Sub Look(sender As Object, e As EventArgs)
        Dim windows = Application.OpenForms.Cast(Of Form)().ToList()
        Dim box = windows.FirstOrDefault(Function(w) w.GetType().Name = "MessageBoxForm")
        If box IsNot Nothing Then
            Dim text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
            Messages.Add(box.Text & ": " & text)
            Dim button = box.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = Answer)
            If button IsNot Nothing Then button.PerformClick() Else box.Close()
            Return
        End If
        For Each window In windows.Except(before)
            If Not window.Modal Then
                If Not Opened.Contains(window) Then Opened.Add(window)
            ElseIf OnDialog IsNot Nothing AndAlso OnDialog(window) Then
                window.Close()
            End If
        Next
    End Sub

    ' Pumps messages until the condition holds or ten seconds pass.
    Public Shared Function WaitFor(condition As Func(Of Boolean)) As Boolean
        Dim deadline = DateTime.Now.AddSeconds(10)
        While Not condition() AndAlso DateTime.Now < deadline
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        Return condition()
    End Function

    ' A control of a window, by name
    Public Shared Function Find(window As Control, name As String) As Object
        Return window.Controls.Find(name, True).Single()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Stop()
        For Each window In Application.OpenForms.Cast(Of Form)().Except(before).ToList()
            window.Dispose()
        Next
    End Sub
End Class
