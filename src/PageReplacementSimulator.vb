''' <summary>
''' Simulates FIFO, LRU and optimal page replacement over a list of page numbers and hands the
''' results to an animation dialog. SetData parses the reference string and frame count and has to
''' run before any click handler, because pages is only assigned there. Each handler runs one
''' algorithm, which appends a snapshot of the frames to a shared steps list for every reference and
''' returns the fault count with a per-reference fault flag list. ShowAnimation then passes those
''' parallel lists, where flag i belongs to snapshot i, to AnimationForm.
''' </summary>
Public Class PageReplacementSimulator
    Private pages As List(Of Integer)
    Private pageFrameCount As Integer
    Private RdmPgs, PgsFrms

    Public Sub SetData(ByVal pageText As String, ByVal frameCount As Integer)
        ' Tokens are split on spaces, and repeated or trailing spaces are skipped; Integer.Parse
        ' throws on a non-numeric token.
        pages = pageText.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(AddressOf Integer.Parse).ToList()
        pageFrameCount = frameCount
        ' The raw text and frame count are also copied onto the Text of these two late-bound
        ' fields.
        RdmPgs.Text = pageText
        PgsFrms.Text = frameCount.ToString()
    End Sub

    Private Sub FifoClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim steps As New List(Of List(Of Integer))
        ' Item1 is the total fault count and Item2 holds one flag per reference, in the same order
        ' as the snapshots added to steps.
        Dim result = RunFifo(pages, pageFrameCount, steps)
        Dim faultFlags = result.Item2
        Dim faultCount = result.Item1

        ShowAnimation("FIFO Algorithm", faultCount, steps, faultFlags)
    End Sub

    Private Sub LruClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim steps As New List(Of List(Of Integer))
        Dim result = RunLru(pages, pageFrameCount, steps)
        Dim faultFlags = result.Item2
        Dim faultCount = result.Item1

        ShowAnimation("LRU Algorithm", faultCount, steps, faultFlags)
    End Sub

    Private Sub OptimalClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim steps As New List(Of List(Of Integer))
        Dim result = RunOptimal(pages, pageFrameCount, steps)
        Dim faultFlags = result.Item2
        Dim faultCount = result.Item1

        ShowAnimation("Optimal Algorithm", faultCount, steps, faultFlags)
    End Sub


    Private Function RunFifo(ByVal references As List(Of Integer), ByVal frameCount As Integer,
                ByRef steps As List(Of List(Of Integer))) As Tuple(Of Integer, List(Of Boolean))
        Dim faults As Integer = 0
        ' Queue order is load order, and a hit leaves it unchanged, so Dequeue always removes the
        ' page that was loaded earliest. With 3 frames and references 1 2 3 4, page 4 evicts 1 and
        ' leaves [2,3,4].
        Dim frames = New Queue(Of Integer)
        Dim faultFlags As New List(Of Boolean)
        For Each page In references
            Dim isFault As Boolean = False
            If Not frames.Contains(page) Then
                If frames.Count >= frameCount Then frames.Dequeue()
                frames.Enqueue(page)
                faults += 1
                isFault = True
            End If
            faultFlags.Add(isFault)
            ' ToList copies the queue, so later evictions don't alter snapshots that were already
            ' recorded.
            steps.Add(frames.ToList())
        Next
        Return Tuple.Create(Of Integer, List(Of Boolean))(faults, faultFlags)
    End Function

    Private Function RunLru(ByVal references As List(Of Integer), ByVal frameCount As Integer,
                ByRef steps As List(Of List(Of Integer))) As Tuple(Of Integer, List(Of Boolean))
        Dim faults As Integer = 0
        ' The list is kept from least to most recently used, so index 0 is always the eviction
        ' victim.
        Dim frames = New List(Of Integer)
        Dim faultFlags As New List(Of Boolean)
        For Each page In references
            Dim isFault As Boolean = False
            If Not frames.Contains(page) Then
                isFault = True
                faults += 1
                If frames.Count >= frameCount Then frames.RemoveAt(0)
                frames.Add(page)
            Else
                ' On a hit the page moves to the end. With 2 frames and references 1 2 1 3, the
                ' hit on 1 gives [2,1], and 3 then evicts 2, leaving [1,3].
                frames.Remove(page)
                frames.Add(page)
            End If
            faultFlags.Add(isFault)
            steps.Add(New List(Of Integer)(frames))
        Next
        Return Tuple.Create(Of Integer, List(Of Boolean))(faults, faultFlags)
    End Function

    Private Function RunOptimal(ByVal references As List(Of Integer), ByVal frameCount As Integer,
                ByRef steps As List(Of List(Of Integer))) As Tuple(Of Integer, List(Of Boolean))
        Dim faults As Integer = 0
        Dim frames = New List(Of Integer)
        Dim faultFlags As New List(Of Boolean)
        For index = 0 To references.Count - 1
            Dim page = references(index)
            Dim isFault As Boolean = False
            If Not frames.Contains(page) Then
                If frames.Count >= frameCount Then
                    Dim farthest = -1
                    Dim victim = -1
                    For frameIndex = 0 To frames.Count - 1
                        ' The index is taken within the references after the current one, and -1
                        ' means the page is never used again.
                        Dim nextUse = references.Skip(index + 1).ToList().IndexOf(frames(frameIndex))
                        If nextUse = -1 Then
                            victim = frameIndex
                            ' The first page that is never used again is evicted at once, without
                            ' checking the other frames.
                            Exit For
                        End If
                        ' Strict > keeps the earlier frame on a tie. With references 1 2 3 1 2 4
                        ' and 2 frames, page 3 finds 1 next at 0 and 2 next at 1, so it evicts 2.
                        If nextUse > farthest Then
                            farthest = nextUse
                            victim = frameIndex
                        End If
                    Next
                    frames.RemoveAt(victim)
                End If
                frames.Add(page)
                faults += 1
                isFault = True
            End If
            faultFlags.Add(isFault)
            steps.Add(New List(Of Integer)(frames))
        Next
        Return Tuple.Create(Of Integer, List(Of Boolean))(faults, faultFlags)
    End Function

    Private Sub ShowAnimation(ByVal title As String, ByVal faultCount As Integer,
            ByVal steps As List(Of List(Of Integer)), ByVal faultFlags As List(Of Boolean))
        With New AnimationForm
            ' The reference string is rebuilt with single spaces, and ShowDialog blocks until the
            ' form closes.
            .SetData(title, faultCount, steps, String.Join(" ", pages), faultFlags)
            .ShowDialog()
        End With
    End Sub
End Class
