Imports System.Drawing.Printing
Imports System.Reflection
Imports BookingForm = DrataNor.DashboardForm.EditPemesananForm

<TestFixture, Apartment(ApartmentState.STA)>
Public Class FutsalTests

    ' A day far enough ahead to hold only the tests' bookings
    Private Shared ReadOnly Later As Date = Date.Today.AddDays(300)

    ' A new name, so each test finds its own rows
    Private Shared Function NewName() As String
        ' The name is "Uji " plus the first 8 hex digits of a new GUID. The prefix lets setup
        ' remove every test booking with one LIKE.
        Return "Uji " & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    <SetUp>
    Public Sub RemoveTestBookings()
        ' Runs before each test and deletes only rows named "Uji …", so the other rows in
        ' pemesanan stay.
        Db.Execute("db_futsal", "DELETE FROM pemesanan WHERE nama LIKE @p0", "Uji %")
    End Sub

    Private Shared Function NewUser() As Integer
        ' An empty row takes every column's default. The newest id is then read back as MAX(id).
        Db.Execute("db_futsal", "INSERT INTO user_login () VALUES ()")
        Return CInt(Db.Scalar("db_futsal", "SELECT MAX(id) FROM user_login"))
    End Function

    Private Shared Sub StoreBooking(name As String, day As Date, start As String, finish As String, Optional field As Integer = 1, Optional user As Integer = 0)
        ' Phone, price 200000 and status "Belum Bayar" are fixed. The user id is 0 unless one is
        ' given.
        Db.Execute("db_futsal", "INSERT INTO pemesanan (id_user, nama, no_telepon, tanggal, jam_mulai, jam_selesai, lapangan, total_harga, status) VALUES (@p0, @p1, '081234567890', @p2, @p3, @p4, @p5, 200000, 'Belum Bayar')",
                   user, name, day, start, finish, field)
    End Sub

    Private Shared Function Rows(window As Form) As List(Of DataGridViewRow)
        ' Both the dashboard and the home window name their grid dgvSewa, so these helpers serve
        ' both.
        Return DirectCast(Modals.Find(window, "dgvSewa"), DataGridView).Rows.Cast(Of DataGridViewRow).ToList()
    End Function

    Private Shared Function RowOf(window As Form, name As String) As DataGridViewRow
        ' SingleOrDefault returns Nothing when no row has the name and throws if two rows do.
        Return Rows(window).SingleOrDefault(Function(r) r.Cells("Nama").Value.ToString() = name)
    End Function

    ' Fills the booking dialog once and saves it; closes it if it stays open after that.
    Private Shared Function Book(name As String, phone As String, day As Date, hour As Integer, duration As Integer, field As Integer,
                                 Optional seen As Dictionary(Of String, String) = Nothing) As Func(Of Form, Boolean)
        ' Each Book call gets its own saved flag. The returned function fills one booking dialog
        ' once, and every later call for that dialog returns True.
        Dim saved As Boolean = False
        Return Function(dialog)
                   ' Any form other than the booking dialog gets False and is left alone.
                   If Not TypeOf dialog Is BookingForm Then Return False
                   If saved Then Return True
                   ' The dialog's values are recorded before they are overwritten, so an edit test
                   ' can check what the dialog opened with.
                   If seen IsNot Nothing Then
                       For Each control As String In {"txtNama", "txtTelepon", "cbLamaSewa", "cmbLapangan", "cmbStatus"}
                           seen(control) = Modals.Find(dialog, control).Text
                       Next
                   End If
                   Modals.Find(dialog, "txtNama").Text = name
                   Modals.Find(dialog, "txtTelepon").Text = phone
                   Modals.Find(dialog, "dtpTanggal").Value = day
                   ' The start time is the booking day at the given hour, so hour 20 gives 20:00.
                   Modals.Find(dialog, "dtpJamMulai").Value = day.Date.AddHours(hour)
                   ' Duration and field are 1-based, so a duration of 2 becomes index 1 and field
                   ' 3 becomes index 2. Status index 1 is what the store records as "Sudah Bayar".
                   Modals.Find(dialog, "cbLamaSewa").SelectedIndex = duration - 1
                   Modals.Find(dialog, "cmbLapangan").SelectedIndex = field - 1
                   Modals.Find(dialog, "cmbStatus").SelectedIndex = 1
                   saved = True
                   ' BeginInvoke queues the Save click, so it runs after this function has
                   ' returned to its caller.
                   dialog.BeginInvoke(New Action(AddressOf DirectCast(Modals.Find(dialog, "btnSave"), Button).PerformClick))
                   Return False
               End Function
    End Function

    ' Renders the previewed document again and counts its pages.
    Private Shared Function PreviewPages(counted As List(Of Integer)) As Func(Of Form, Boolean)
        Return Function(dialog)
                   Dim preview = TryCast(dialog, PrintPreviewDialog)
                   If preview Is Nothing Then Return False
                   ' PreviewPrintController renders the document in memory. GetPreviewPageInfo
                   ' then returns one entry per rendered page.
                   Dim controller As New PreviewPrintController()
                   preview.Document.PrintController = controller
                   preview.Document.Print()
                   counted.Add(controller.GetPreviewPageInfo().Length)
                   Return True
               End Function
    End Function

    Private Shared Function Dashboard() As DashboardForm
        Dim window As New DashboardForm()
        window.Show()
        Return window
    End Function

    Private Shared Function Home(user As Integer) As Miner.Home
        Dim window As New Miner.Home With {.LoggedInUserId = user}
        window.Show()
        Return window
    End Function

    Private Shared Sub ClickCell(window As DashboardForm, row As DataGridViewRow, column As String)
        Dim grid = row.DataGridView
        ' OnCellContentClick is non-public, so reflection raises it for the given column and row,
        ' as a click on that cell's content would.
        grid.GetType().GetMethod("OnCellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New DataGridViewCellEventArgs(grid.Columns(column).Index, row.Index)})
    End Sub

    <Test>
    Public Sub DashboardListsBookingsFromTodayOn()
        Dim name = NewName()
        StoreBooking(name, Date.Today, "08:00", "10:00")
        ' The booking dated yesterday checks that the dashboard leaves out earlier days.
        StoreBooking(name & " lalu", Date.Today.AddDays(-1), "08:00", "10:00")
        Using boxes As New Modals(), window = Dashboard()
            Dim grid = DirectCast(Modals.Find(window, "dgvSewa"), DataGridView)
            Dim colours As New List(Of Color)
            AddHandler grid.CellFormatting, Sub(s, e) colours.Add(e.CellStyle.BackColor)
            Dim row = RowOf(window, name)
            ' Cells 1 to 8 hold, in order: name, phone, date as dd/MM/yyyy, start, end, "Lapangan
            ' 1", the price as "Rp. " with 200000 in N0 format, and the status.
            Assert.That(Enumerable.Range(1, 8).Select(Function(i) row.Cells(i).Value), [Is].EqualTo({name, "081234567890", Date.Today.ToString("dd/MM/yyyy"), "08:00", "10:00", "Lapangan 1", "Rp. " & 200000D.ToString("N0"), "Belum Bayar"}))
            Assert.That(RowOf(window, name & " lalu"), [Is].Null)
            ' Reading FormattedValue raises CellFormatting for the Status cell, so the last colour
            ' recorded is that cell's colour.
            Dim formatted = row.Cells("Status").FormattedValue
            Assert.That(colours.Last(), [Is].EqualTo(Color.LightCoral))
        End Using
    End Sub

    <Test>
    Public Sub SearchFiltersByNameIgnoringCase()
        Dim name = NewName()
        StoreBooking(name, Later, "08:00", "09:00")
        StoreBooking(NewName(), Later, "09:00", "10:00")
        Dim user = NewUser()
        Using boxes As New Modals(), dashboardWindow = Dashboard(), homeWindow = Home(user)
            For Each window As Form In {dashboardWindow, homeWindow}
                ' The search text is in upper case, yet it still finds the mixed-case name. Each
                ' window is searched in turn.
                Modals.Find(window, "txtCari").Text = name.ToUpper()
                Assert.That(Rows(window).Where(Function(r) r.Visible).Select(Function(r) r.Cells("Nama").Value), [Is].EqualTo({name}))
                Modals.Find(window, "txtCari").Text = ""
                ' Clearing the search makes every row visible again.
                Assert.That(Rows(window).All(Function(r) r.Visible), [Is].True)
            Next
        End Using
    End Sub

    <Test>
    Public Sub DashboardAddsABooking()
        Dim name = NewName()
        Using boxes As New Modals(), window = Dashboard()
            ' A booking at 20:00 for 2 hours on field 3 ends at 22:00, and the store reads back "3
            ' 200000.00 Sudah Bayar".
            boxes.OnDialog = Book(name, "081234567890", Later, 20, 2, 3)
            DirectCast(Modals.Find(window, "btnAdd"), Button).PerformClick()
            Assert.That(boxes.Messages, [Is].EqualTo({"Sukses: Data berhasil diperbarui!"}))
            Assert.That(RowOf(window, name).Cells("JamSelesai").Value, [Is].EqualTo("22:00"))
            Assert.That(Db.Scalar("db_futsal", "SELECT CONCAT(lapangan, ' ', total_harga, ' ', status) FROM pemesanan WHERE nama = @p0", name), [Is].EqualTo("3 200000.00 Sudah Bayar"))
        End Using
    End Sub

    <Test>
    Public Sub DashboardEditsABooking()
        Dim name = NewName()
        StoreBooking(name, Later, "06:00", "08:00", 2)
        Using boxes As New Modals(), window = Dashboard()
            Dim seen As New Dictionary(Of String, String)
            boxes.OnDialog = Book(name & " baru", "0812345678", Later, 6, 1, 2, seen)
            ' The dialog opens with the stored values; a 06:00–08:00 booking shows "2 Jam 0
            ' Menit". It is then saved as one hour from 06:00, so it ends at 07:00.
            ClickCell(window, RowOf(window, name), "Edit")
            Assert.That(seen.Values, [Is].EqualTo({name, "081234567890", "2 Jam 0 Menit", "Lapangan 2", "Belum Bayar"}))
            Assert.That(RowOf(window, name & " baru").Cells("JamSelesai").Value, [Is].EqualTo("07:00"))
            ' The edited booking replaces the old one, so no row with the old name remains.
            Assert.That(RowOf(window, name), [Is].Null)
        End Using
    End Sub

    <Test>
    Public Sub OverlappingBookingsClash()
        Dim name = NewName()
        Dim day = Later.AddDays(1)
        StoreBooking(name, day, "10:00", "12:00", 3)
        Using boxes As New Modals(), window = Dashboard()
            ' The stored booking is 10:00–12:00 on field 3, and each attempt lasts two hours.
            ' 11–13 and 9–11 overlap it and clash. 12–14 starts just as it ends and is accepted,
            ' and so is 10–12 on field 2.
            For Each attempt In {Tuple.Create(11, 3, True), Tuple.Create(9, 3, True), Tuple.Create(12, 3, False), Tuple.Create(10, 2, False)}
                Dim booked = NewName()
                boxes.Messages.Clear()
                boxes.OnDialog = Book(booked, "081234567890", day, attempt.Item1, 2, attempt.Item2)
                DirectCast(Modals.Find(window, "btnAdd"), Button).PerformClick()
                ' Each attempt clears the messages first, so exactly one message is expected:
                ' either the clash warning or the success notice.
                Assert.That(boxes.Messages.Single(), [Is].EqualTo(If(attempt.Item3, "Jadwal Bentrok: Lapangan sudah dipesan pada tanggal dan waktu tersebut.", "Sukses: Data berhasil diperbarui!")))
                Assert.That(RowOf(window, booked) Is Nothing, [Is].EqualTo(attempt.Item3))
            Next
        End Using
    End Sub

    <Test>
    Public Sub BookingChecksItsFields()
        Using boxes As New Modals(), window = Dashboard()
            ' Each attempt breaks one rule: an empty name, a letter in the phone, 9 digits, 16
            ' digits (the limit is 10 to 15), and a date in the past.
            For Each attempt In {Tuple.Create("", "081234567890", Later, "Peringatan: Semua data harus diisi!"),
                                 Tuple.Create(NewName(), "08123456789a", Later, "Peringatan: Nomor telepon hanya boleh mengandung angka."),
                                 Tuple.Create(NewName(), "081234567", Later, "Peringatan: Nomor telepon harus terdiri dari 10 hingga 15 digit."),
                                 Tuple.Create(NewName(), "0812345678901234", Later, "Peringatan: Nomor telepon harus terdiri dari 10 hingga 15 digit."),
                                 Tuple.Create(NewName(), "081234567890", Date.Today.AddDays(-1), "Peringatan: Tanggal pemesanan tidak boleh di masa lalu.")}
                boxes.Messages.Clear()
                boxes.OnDialog = Book(attempt.Item1, attempt.Item2, attempt.Item3, 15, 1, 1)
                DirectCast(Modals.Find(window, "btnAdd"), Button).PerformClick()
                Assert.That(boxes.Messages, [Is].EqualTo({attempt.Item4}))
                ' No row with the attempted name is stored after a warning.
                Assert.That(Db.Scalar("db_futsal", "SELECT COUNT(*) FROM pemesanan WHERE nama = @p0", attempt.Item1), [Is].EqualTo(0))
            Next
        End Using
    End Sub

    <Test>
    Public Sub DashboardDeletesAfterYes()
        Dim name = NewName()
        StoreBooking(name, Later, "06:00", "07:00")
        Using boxes As New Modals(), window = Dashboard()
            boxes.Answer = "Yes"
            ' The "Yes" answer confirms the delete prompt, which begins "Konfirmasi: Hapus data
            ' ID".
            ClickCell(window, RowOf(window, name), "Delete")
            Assert.That(boxes.Messages.Single(), Does.StartWith("Konfirmasi: Hapus data ID"))
            Assert.That(RowOf(window, name), [Is].Null)
            Assert.That(Db.Scalar("db_futsal", "SELECT COUNT(*) FROM pemesanan WHERE nama = @p0", name), [Is].EqualTo(0))
        End Using
    End Sub

    <Test>
    Public Sub DashboardPrintsTwentyFiveRowsAPage()
        ' 26 bookings are more than one page of 25. If the grid holds exactly these rows,
        ' Ceiling(26 / 25) gives 2 pages.
        For i As Integer = 1 To 26
            StoreBooking(NewName(), Later, "05:00", "06:00")
        Next
        Using boxes As New Modals(), window = Dashboard()
            Dim pages As New List(Of Integer)
            boxes.OnDialog = PreviewPages(pages)
            DirectCast(Modals.Find(window, "btnPrint"), Button).PerformClick()
            ' The expected count comes from the rows the grid actually holds, so other bookings on
            ' the same days only add pages.
            Assert.That(pages.Single(), [Is].EqualTo(CInt(Math.Ceiling(Rows(window).Count / 25))))
        End Using
    End Sub

    <Test>
    Public Sub DashboardBackHidesTheWindow()
        Using boxes As New Modals(), window = Dashboard()
            ' After Back the window is hidden, not disposed, so its Visible can still be read.
            DirectCast(Modals.Find(window, "btnBack"), Button).PerformClick()
            Assert.That(window.Visible, [Is].False)
        End Using
    End Sub

    <Test>
    Public Sub HomeRefusesAnUnknownUser()
        ' Id -1 matches no user, so the window shows one error and builds no grid columns.
        Using boxes As New Modals(), window = Home(-1)
            Assert.That(boxes.Messages, [Is].EqualTo({"Error: User tidak ditemukan di database. Silakan login kembali."}))
            Assert.That(DirectCast(Modals.Find(window, "dgvSewa"), DataGridView).Columns.Count, [Is].EqualTo(0))
        End Using
    End Sub

    <Test>
    Public Sub HomeListsAndRefreshesBookings()
        Dim name = NewName()
        StoreBooking(name, Later, "07:00", "08:00")
        Using boxes As New Modals(), window = Home(NewUser())
            Assert.That(RowOf(window, name).Cells("TotalHarga").Value, [Is].EqualTo("Rp. " & 200000D.ToString("N0")))
            Dim added = NewName()
            StoreBooking(added, Later, "08:00", "09:00")
            ' A booking stored after the window loaded stays hidden until Refresh reloads the
            ' grid.
            Assert.That(RowOf(window, added), [Is].Null)
            DirectCast(Modals.Find(window, "btnRefresh"), Button).PerformClick()
            Assert.That(RowOf(window, added), [Is].Not.Null)
        End Using
    End Sub

    <Test>
    Public Sub HomeAddsABookingForItsUser()
        Dim name = NewName()
        Dim user = NewUser()
        Using boxes As New Modals(), window = Home(user)
            boxes.OnDialog = Book(name, "081234567890", Later, 18, 3, 2)
            DirectCast(Modals.Find(window, "btnTambahSewa"), Button).PerformClick()
            Assert.That(RowOf(window, name).Cells("JamSelesai").Value, [Is].EqualTo("21:00"))
            ' The stored id_user is the id of the home window's user.
            Assert.That(Db.Scalar("db_futsal", "SELECT id_user FROM pemesanan WHERE nama = @p0", name), [Is].EqualTo(user))
        End Using
    End Sub

    <Test>
    Public Sub HomePrintsTheLatestReceipt()
        Dim user = NewUser()
        Using boxes As New Modals(), window = Home(user)
            ' With no bookings for this user, the first click shows only an info message. Once one
            ' booking exists, the second click previews a receipt of exactly one page.
            DirectCast(Modals.Find(window, "btnPrintStruk"), Button).PerformClick()
            Assert.That(boxes.Messages, [Is].EqualTo({"Info: Tidak ada pemesanan yang bisa dicetak."}))
            StoreBooking(NewName(), Later, "07:00", "08:00", 1, user)
            Dim pages As New List(Of Integer)
            boxes.OnDialog = PreviewPages(pages)
            DirectCast(Modals.Find(window, "btnPrintStruk"), Button).PerformClick()
            Assert.That(pages, [Is].EqualTo({1}))
        End Using
    End Sub

End Class
