''' <summary>
''' Opens a PageReplacementSimulator with a reference string and a frame count, clicks one
''' algorithm's button and reads the result dialog that the click opens: its title, reference label,
''' fault total and list of steps. Run gives Modals a handler that copies these and closes the
''' dialog so the click returns. Tests check the FIFO, LRU and Optimal totals on one 20-page string
''' with three frames, each algorithm's choice of page to evict on short strings, and rejected
''' input.
''' </summary>
<TestFixture, Apartment(ApartmentState.STA)>
Public Class PageReplacementTests

    ''' <summary>
    ''' With three frames this string gives 15 faults under FIFO, 12 under LRU and 9 under Optimal.
    ''' </summary>
    Private Const References As String = "7 0 1 2 0 3 0 4 2 3 0 3 2 1 2 0 1 7 0 1"

    ' Opens the simulator as the start does, clicks one algorithm and reads its finished run.
    Private Shared Function Run(pages As String, frames As Integer, buttonName As String) As String()
        Dim shown As String() = Nothing
        Using window As New PageReplacementSimulator(), boxes As New Modals()
            window.SetData(pages, frames)
            window.Show()
            Assert.That(Modals.Find(window, "RdmPgs").Text, [Is].EqualTo(pages))
            Assert.That(Modals.Find(window, "PgsFrms").Text, [Is].EqualTo(frames.ToString()))
            boxes.OnDialog = Function(dialog)
                                 Dim faults As String = Modals.Find(dialog, "lblFaults").Text
                                 ' A dialog whose fault label is still empty stays open, and
                                 ' Modals looks at it again on its next timer tick.
                                 If faults = "" Then Return False
                                 Dim steps As ListBox = Modals.Find(dialog, "lstSteps")
                                 Dim header As String() = {dialog.Text, Modals.Find(dialog, "lblPages").Text, faults}
                                 ' The array holds the title, the two labels, then one step per
                                 ' reference, so the first step is at index 3.
                                 shown = header.Concat(steps.Items.Cast(Of String)).ToArray()
                                 Return True
                             End Function
            DirectCast(Modals.Find(window, buttonName), Button).PerformClick()
        End Using
        Return shown
    End Function

    <Test>
    Public Sub FifoShowsFifteenFaults()
        Dim shown = Run(References, 3, "btnFifo")
        Assert.That(shown.Take(3), [Is].EqualTo({"FIFO Algorithm", "Reference string: " & References, "Total page faults: 15"}))
        Assert.That(shown.Skip(3).Count(), [Is].EqualTo(20))
        Assert.That(shown(3), [Is].EqualTo("7: [7] Fault"))
        ' Fifth reference: 7, 0 and 1 fill the frames, 2 evicts 7, the oldest, so 0 finds [0 1 2]
        ' and hits.
        Assert.That(shown(7), [Is].EqualTo("0: [0 1 2] Hit"))
    End Sub

    <Test>
    Public Sub LruShowsTwelveFaults()
        Dim shown = Run(References, 3, "btnLru")
        Assert.That(shown.Take(3), [Is].EqualTo({"LRU Algorithm", "Reference string: " & References, "Total page faults: 12"}))
    End Sub

    <Test>
    Public Sub OptimalShowsNineFaults()
        Dim shown = Run(References, 3, "btnOptimal")
        Assert.That(shown.Take(3), [Is].EqualTo({"Optimal Algorithm", "Reference string: " & References, "Total page faults: 9"}))
    End Sub

    <Test>
    Public Sub ReplacementRules()
        ' FIFO: the hit on 1 does not save it, it was loaded first
        Assert.That(Run("1 2 1 3", 2, "btnFifo").Last(), [Is].EqualTo("3: [2 3] Fault"))
        ' LRU: the hit on 1 moves it to the end, so 2 goes
        Assert.That(Run("1 2 1 3", 2, "btnLru").Skip(3), [Is].EqualTo({"1: [1] Fault", "2: [1 2] Fault", "1: [2 1] Hit", "3: [1 3] Fault"}))
        ' Optimal: 1 is used again, 2 never is, so 2 goes
        Assert.That(Run("1 2 3 1", 2, "btnOptimal")(5), [Is].EqualTo("3: [1 3] Fault"))
        ' Optimal: neither is used again, so the earliest frame goes
        Assert.That(Run("1 2 3", 2, "btnOptimal").Last(), [Is].EqualTo("3: [2 3] Fault"))
    End Sub

    <Test>
    Public Sub BadInputThrows()
        Using window As New PageReplacementSimulator()
            ' A page that is not a number fails in SetData itself, before the window is shown.
            Assert.Throws(Of FormatException)(Sub() window.SetData("1 x", 3))
        End Using
        Assert.Throws(Of InvalidOperationException)(Sub() Run("1 2", 0, "btnFifo"))
    End Sub

End Class
