' Shows upcoming futsal field bookings from MySQL in a grid and lets the user search them by name,
' add, edit or delete them, and print them as a paged report with a preview. LoadDashboardData
' refills the grid from the pemesanan table, and it runs again after each successful change made
' by DeletePemesanan or by the nested EditPemesananForm dialog. Printing depends on shared paging
' fields: Print_BeginPrint resets currentPage, sets totalPages and the column widths, and then
' Print_PrintPage draws one page per call and advances currentPage. The class also holds
' supplier-compliance helpers for filtering, scoring, clustering, trends, export and logging,
' which take all their data as parameters and work on the SupplierMetrics, ViolationLog and
' AuditRecord structures.
Imports MySql.Data.MySqlClient
Imports System.Drawing.Printing

Public Class DashboardForm
    Private ReadOnly JsonSerializer As Object
    Private LoggedInUserId As Integer
    Private PrintDoc As PrintDocument
    Private PrintPreview As PrintPreviewDialog

    ''' <summary>
    ''' Zero-based index of the page that Print_PrintPage draws next. Print_BeginPrint resets it, so
    ''' every preview or print run starts again at page one.
    ''' </summary>
    Private currentPage As Integer = 0
    ''' <summary>
    ''' Page count for the current print run. Print_PrintPage shows it in "Halaman x dari y" and
    ''' compares currentPage with it to set HasMorePages.
    ''' </summary>
    Private totalPages As Integer = 0
    ''' <summary>
    ''' Used both to work out totalPages and to pick each page's slice of rows. With rowHeight 25, a
    ''' full page of rows takes 625 units of height below the table header.
    ''' </summary>
    Private rowsPerPage As Integer = 25 ' Disesuaikan lebih kecil dari FormAdmin karena data lebih sedikit
    ''' <summary>
    ''' Filled by SetColumnWidths in grid column order. Print_PrintPage reads it by index 0 to 8, in
    ''' step with its headers array and rowValues, so all three must keep nine entries in the same
    ''' order.
    ''' </summary>
    Private colWidths As New List(Of Integer)
    Private tableWidth As Integer = 0
    ''' <summary>
    ''' Left and top offset of the printed page. Separator lines also end this far from the right
    ''' edge, at PageBounds.Width minus the margin.
    ''' </summary>
    Private pageMargin As Integer = 50
    Private rowHeight As Integer = 25

    ''' <summary>
    ''' Shared by LoadDashboardData and DeletePemesanan. Each of them opens its own short-lived
    ''' connection with it.
    ''' </summary>
    Private connString As String = "server=localhost;user id=root;password=;database=db_futsal"

    ''' <summary>
    ''' Typed as Object, so every member used on the grid is resolved late, at run time.
    ''' </summary>
    Public Property dgvSewa As Object

    ''' <summary>
    ''' The columns must exist before LoadDashboardData runs, because Rows.Add fills cells by column
    ''' position. ClearSelection runs last so that no row starts out highlighted.
    ''' </summary>
    Private Sub DashboardForm_Load(sender As Object, e As EventArgs)
        Me.Text = "Dashboard - Book Field"

        SetupDataGridView()
        LoadDashboardData()
        dgvSewa.ClearSelection()

    End Sub

    Private Sub SetupDataGridView()
        ' Clearing first lets this setup run more than once without adding duplicate columns.
        dgvSewa.Columns.Clear()
        ' Without the empty new-row placeholder, Rows.Count equals the number of bookings. The
        ' print paging and the footer total both depend on that.
        dgvSewa.AllowUserToAddRows = False
        dgvSewa.RowHeadersVisible = False
        dgvSewa.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgvSewa.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

        ' Kolom Data
        dgvSewa.Columns.Add("ID", "ID")
        ' These column names are the keys used by the cell formatting, search, click and print
        ' code. Renaming one breaks those lookups.
        dgvSewa.Columns.Add("Nama", "Nama")
        dgvSewa.Columns.Add("Telepon", "No Telepon")
        dgvSewa.Columns.Add("Tanggal", "Tanggal")
        dgvSewa.Columns.Add("JamMulai", "Jam Mulai")
        dgvSewa.Columns.Add("JamSelesai", "Jam Selesai")
        dgvSewa.Columns.Add("Lapangan", "Lapangan")
        dgvSewa.Columns.Add("TotalHarga", "Total Harga")
        dgvSewa.Columns.Add("Status", "Status")

        ' Tombol Aksi
        Dim colEdit As New DataGridViewButtonColumn() With {.Name = "Edit", .HeaderText = "Edit", .Text = "✎", .UseColumnTextForButtonValue = True}
        ' The button columns come after the nine data columns, so the nine values in each Rows.Add
        ' call fill the data columns. Each button shows the column's own Text because
        ' UseColumnTextForButtonValue is set.
        Dim colDelete As New DataGridViewButtonColumn() With {.Name = "Delete", .HeaderText = "Delete", .Text = "🗑", .UseColumnTextForButtonValue = True}
        dgvSewa.Columns.AddRange(colEdit, colDelete)
    End Sub

    Private Sub LoadDashboardData()
        ' Clearing the rows makes a reload replace the grid instead of adding to it. If the query
        ' then fails, the grid stays empty apart from rows already added.
        dgvSewa.Rows.Clear()

        Using conn As New MySqlConnection(connString)
            ' Only bookings dated today or later are loaded. Rows are sorted by date alone, so the
            ' database decides the order of bookings on the same day.
            Dim query As String = "SELECT id_pemesanan, nama, no_telepon, tanggal, jam_mulai, jam_selesai, lapangan, total_harga, status " &
                                  "FROM pemesanan WHERE tanggal >= CURDATE() ORDER BY tanggal ASC" ' Hanya menampilkan jadwal mendatang

            Using cmd As New MySqlCommand(query, conn)
                Try
                    conn.Open()
                    Using reader = cmd.ExecuteReader
                        While reader.Read
                            Dim id As String = reader("id_pemesanan").ToString()
                            Dim nama As String = reader("nama").ToString()
                            Dim telepon As String = reader("no_telepon").ToString()
                            ' The date is stored in the grid as dd/MM/yyyy text. Print_PrintPage
                            ' parses back exactly this format.
                            Dim tanggal As String = Convert.ToDateTime(reader("tanggal")).ToString("dd/MM/yyyy")
                            ' Keeps only hours and minutes, so a time of 14:00:00 becomes 14:00. A
                            ' value shorter than five characters makes Substring throw, and the
                            ' Catch below reports it.
                            Dim jamMulai As String = reader("jam_mulai").ToString().Substring(0, 5)
                            Dim jamSelesai As String = reader("jam_selesai").ToString().Substring(0, 5)
                            Dim lapangan As String = "Lapangan " & reader("lapangan").ToString()
                            ' N0 uses the current culture's group separator. For example, 150000
                            ' becomes "Rp. 150,000" when that separator is a comma.
                            ' Print_PrintPage strips the prefix and separators again to check that
                            ' the value is numeric.
                            Dim total = "Rp. " & Convert.ToDecimal(reader("total_harga")).ToString("N0")
                            Dim status As String = reader("status").ToString()
                            ' The values are given in the same order as the columns made in
                            ' SetupDataGridView.
                            dgvSewa.Rows.Add(id, nama, telepon, tanggal, jamMulai, jamSelesai, lapangan, total, status)
                        End While
                    End Using
                Catch ex As Exception
                    ' Any failure, whether connecting, reading or converting, ends the load. Rows
                    ' added before the failure stay in the grid.
                    MessageBox.Show("Gagal memuat data: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End Using
        End Using
    End Sub

    Private Sub dgvSewa_CellFormatting(sender As Object, e As System.Windows.Forms.DataGridViewCellFormattingEventArgs)
        ' Only the Status column is coloured, and only for these two exact texts. Any other status
        ' keeps the grid's default style.
        If dgvSewa.Columns(e.ColumnIndex).Name = "Status" AndAlso e.Value IsNot Nothing Then
            If e.Value.ToString() = "Sudah Bayar" Then
                e.CellStyle.BackColor = Color.LightGreen
                e.CellStyle.ForeColor = Color.Black
            ElseIf e.Value.ToString() = "Belum Bayar" Then
                e.CellStyle.BackColor = Color.LightCoral
                e.CellStyle.ForeColor = Color.White
            End If
        End If
    End Sub

    Private Sub txtCari_TextChanged(sender As Object, e As EventArgs)
        ' The match is a lowercase substring test. An empty search text shows every row, because
        ' Contains("") is True.
        Dim filterText = txtCari.Text.ToLower()
        For Each row As DataGridViewRow In dgvSewa.Rows
            ' A Nothing cell value is treated as an empty name, so that row is shown only while
            ' the search text is empty.
            Dim rowName = If(row.Cells("Nama").Value, "").ToString().ToLower()
            row.Visible = rowName.Contains(filterText)
        Next
    End Sub

    Private Sub dgvSewa_CellContentClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        ' A click on the header row has RowIndex -1 and is ignored.
        If e.RowIndex < 0 Then Return

        Dim colName = dgvSewa.Columns(e.ColumnIndex).Name
        ' The booking id comes from the hidden-free ID column of the clicked row. It is read
        ' before the column is checked, so it must not be empty for any clickable cell.
        Dim selectedId = dgvSewa.Rows(e.RowIndex).Cells("ID").Value.ToString()

        Select Case colName
            Case "Delete"
                ' The row is deleted only after the user answers Yes. The grid then reloads
                ' whether or not the delete worked, because DeletePemesanan shows its own error.
                If MessageBox.Show($"Hapus data ID {selectedId}?", "Konfirmasi", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    DeletePemesanan(selectedId)
                    LoadDashboardData()
                End If

            Case "Edit"
                ' Setting IdPemesanan makes the dialog load that booking and save it with UPDATE
                ' instead of INSERT.
                Dim frm As New EditPemesananForm()
                frm.IdPemesanan = Convert.ToInt32(selectedId)
                ' The grid reloads only when the dialog returns OK, and btnSave_Click sets OK only
                ' after a successful write.
                If frm.ShowDialog() = DialogResult.OK Then
                    LoadDashboardData()
                End If
        End Select
    End Sub

    Private Sub DeletePemesanan(id As String)
        Using conn As New MySqlConnection(connString)
            ' The id is sent as a parameter, and its value is the grid's ID text.
            Using cmd As New MySqlCommand("DELETE FROM pemesanan WHERE id_pemesanan = @id", conn)
                cmd.Parameters.AddWithValue("@id", id)
                Try
                    conn.Open()
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    ' On failure the booking stays in the table, and the caller's reload shows it
                    ' again.
                    MessageBox.Show("Gagal menghapus: " & ex.Message)
                End Try
            End Using
        End Using
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs)
        ' IdPemesanan is left at 0 here, which makes btnSave_Click insert a new booking.
        Using frmAdd As New EditPemesananForm()
            If frmAdd.ShowDialog() = DialogResult.OK Then
                LoadDashboardData()
            End If
        End Using
    End Sub

    Private Sub btnBack_Click(sender As Object, e As EventArgs)
        ' Hide keeps this form instance and its grid alive, so showing it again does not reload
        ' anything by itself.
        Me.Hide()
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs)
        PrintData()
    End Sub

    ' Fungsi untuk mencetak data
    Private Sub PrintData()
        ' Setup komponen printing
        PrintDoc = New PrintDocument()
        ' A new PrintDocument is made for each call, so each handler is attached once per
        ' document.
        AddHandler PrintDoc.PrintPage, AddressOf Print_PrintPage
        AddHandler PrintDoc.BeginPrint, AddressOf Print_BeginPrint

        ' Setup Preview Dialog (untuk menampilkan hasil sebelum print)
        PrintPreview = New PrintPreviewDialog()
        ' The preview renders by raising BeginPrint and then PrintPage until HasMorePages is
        ' False. Printing from the preview raises them again, and BeginPrint resets the paging
        ' each time.
        PrintPreview.Document = PrintDoc
        PrintPreview.WindowState = FormWindowState.Maximized

        ' Tampilkan preview dialog
        PrintPreview.ShowDialog()
    End Sub

    ' Fungsi untuk inisialisasi printing
    Private Sub Print_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs)
        ' Resetting the page is required, or a second run would start after the last page of the
        ' first run.
        currentPage = 0
        If dgvSewa.Rows.Count > 0 Then
            ' Rounds up. For example, 60 rows at 25 per page gives Ceiling(2.4) = 3 pages.
            totalPages = Math.Ceiling(dgvSewa.Rows.Count / rowsPerPage)
        Else
            ' An empty grid still prints one page with the header, the empty table header and the
            ' footer.
            totalPages = 1
        End If

        ' Persiapan ukuran kolom untuk tabel
        SetColumnWidths()
    End Sub

    ' Fungsi untuk mengatur lebar kolom
    Private Sub SetColumnWidths()
        ' Each width is tableWidth times a fraction, rounded by CInt. For example, 0.16 gives 120
        ' and 0.12 gives 90. The nine fractions add up to 1, but rounding can make the total
        ' differ slightly from tableWidth, which is used for the header fill.
        colWidths.Clear()

        ' Alokasi lebar kolom (total harus menghasilkan halaman yang pas)
        tableWidth = 750 ' Disesuaikan lebar A4

        ' ID (5% dari total lebar)
        colWidths.Add(CInt(tableWidth * 0.05))

        ' Nama (16% dari total lebar)
        colWidths.Add(CInt(tableWidth * 0.16))

        ' No Telepon (12% dari total lebar)
        colWidths.Add(CInt(tableWidth * 0.12))

        ' Tanggal (12% dari total lebar)
        colWidths.Add(CInt(tableWidth * 0.12))

        ' Jam Mulai (9% dari total lebar)
        colWidths.Add(CInt(tableWidth * 0.09))

        ' Jam Selesai (9% dari total lebar)
        colWidths.Add(CInt(tableWidth * 0.09))

        ' Lapangan (8% dari total lebar)
        colWidths.Add(CInt(tableWidth * 0.08))

        ' Total Harga (16% dari total lebar)
        colWidths.Add(CInt(tableWidth * 0.16))

        ' Status (13% dari total lebar)
        colWidths.Add(CInt(tableWidth * 0.13))
    End Sub

    ' Fungsi untuk mencetak setiap halaman
    Private Sub Print_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        ' Fonts dan warna untuk template
        Dim titleFont As New Font("Arial", 16, FontStyle.Bold)
        ' The fonts, brushes and pens are made for every page and released at the end of
        ' Print_PrintPage.
        Dim subtitleFont As New Font("Arial", 12, FontStyle.Italic)
        Dim headerFont As New Font("Arial", 12, FontStyle.Bold)
        Dim cellFont As New Font("Arial", 10, FontStyle.Regular)
        Dim footerFont As New Font("Arial", 10, FontStyle.Italic)

        Dim blackBrush As New SolidBrush(Color.Black)
        Dim blueBrush As New SolidBrush(Color.DarkBlue)
        Dim grayBrush As New SolidBrush(Color.Gray)

        Dim gridPen As New Pen(Color.Black, 1)
        Dim lightGridPen As New Pen(Color.Gray, 1)
        Dim accentPen As New Pen(Color.DarkBlue, 2)

        ' Posisi dan ukuran dasar
        Dim xPos As Integer = pageMargin
        ' Every position below is measured from this top-left point. The table header lands at
        ' yPos 185 and the first data row at 210.
        Dim yPos As Integer = pageMargin

        ' Logo dan area header
        ' (Di sini kita bisa menambahkan gambar logo. Untuk contoh ini, kita buat aksen biru di header)
        Using path As New System.Drawing.Drawing2D.GraphicsPath()
            ' A 50 by 50 circle in the top-left corner, filled with a diagonal blue gradient and
            ' outlined in navy.
            path.AddEllipse(xPos, yPos, 50, 50)

            Using gradientBrush As New System.Drawing.Drawing2D.LinearGradientBrush(
            New Rectangle(xPos, yPos, 50, 50),
            Color.DodgerBlue, Color.RoyalBlue, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)

                e.Graphics.FillPath(gradientBrush, path)
            End Using

            e.Graphics.DrawPath(New Pen(Color.Navy, 2), path)
        End Using

        ' Judul
        Dim centerFormat As New StringFormat() With {.Alignment = StringAlignment.Center}
        ' Centred on half the page width. The two title lines sit 10 and 40 units below the
        ' margin.
        e.Graphics.DrawString("LAPORAN REKAPITULASI", titleFont, blueBrush, e.PageBounds.Width / 2, yPos + 10, centerFormat)
        e.Graphics.DrawString("PEMESANAN LAPANGAN FUTSAL", titleFont, blueBrush, e.PageBounds.Width / 2, yPos + 40, centerFormat)

        ' Garis pemisah header
        e.Graphics.DrawLine(accentPen, xPos, yPos + 75, e.PageBounds.Width - pageMargin, yPos + 75)

        ' Tanggal cetak dan nomor halaman
        yPos = yPos + 85
        ' The print time is taken when each page is drawn, so it can differ between pages of a
        ' long run.
        e.Graphics.DrawString("Tanggal Cetak: " & DateTime.Now.ToString("dd MMMM yyyy HH:mm"),
                              subtitleFont, grayBrush, xPos + 100, yPos)
        ' currentPage is zero-based, so 1 is added for display. It is shown against the totalPages
        ' value set in Print_BeginPrint.
        e.Graphics.DrawString("Halaman: " & (currentPage + 1).ToString() & " dari " & totalPages.ToString(),
                              subtitleFont, grayBrush, e.PageBounds.Width - 250, yPos)

        ' Garis pemisah sebelum tabel
        e.Graphics.DrawLine(lightGridPen, xPos, yPos + 30, e.PageBounds.Width - pageMargin, yPos + 30)

        ' Header Tabel
        yPos = yPos + 50

        ' Warna header dengan gradien
        Using headerBrush As New System.Drawing.Drawing2D.LinearGradientBrush(
        New Rectangle(xPos, yPos, tableWidth, rowHeight),
        Color.RoyalBlue, Color.DodgerBlue, System.Drawing.Drawing2D.LinearGradientMode.Horizontal)

            ' The gradient spans tableWidth, while the header cells use the colWidths values, so
            ' both must stay roughly equal.
            e.Graphics.FillRectangle(headerBrush, xPos, yPos, tableWidth, rowHeight)
        End Using

        ' Header labels in colWidths order. Lapangan is shortened so it fits its narrow column.
        Dim headers As String() = {"ID", "Nama", "No Telepon", "Tanggal", "Jam Mulai", "Jam Selesai", "Lap.", "Total Harga", "Status"}
        Dim headerX As Integer = xPos

        ' Draw text headers in white
        For i As Integer = 0 To headers.Length - 1
            Dim headerFormat As New StringFormat() With {
            .Alignment = StringAlignment.Center,
            .LineAlignment = StringAlignment.Center
        }

            ' Draw cell border
            e.Graphics.DrawRectangle(gridPen, headerX, yPos, colWidths(i), rowHeight)

            ' Draw header text
            Dim rect As New Rectangle(headerX, yPos, colWidths(i), rowHeight)
            ' White text is drawn centred both ways inside each header cell over the gradient.
            e.Graphics.DrawString(headers(i), headerFont, Brushes.White, rect, headerFormat)

            ' headerX works as a running x position and is reused later for the data cells.
            headerX += colWidths(i)
        Next

        yPos += rowHeight

        ' Data Tabel
        Dim startRow As Integer = currentPage * rowsPerPage
        ' Picks this page's rows. With 60 rows, page index 1 covers rows 25 to 49 and page index 2
        ' covers rows 50 to 59. On an empty grid, endRow is -1 and the loop is skipped.
        Dim endRow As Integer = Math.Min(startRow + rowsPerPage - 1, dgvSewa.Rows.Count - 1)
        ' Restarts on each page, so the first data row of every page is unshaded.
        Dim alternateRow As Boolean = False

        For i As Integer = startRow To endRow
            ' Rows are read by index from Rows, so rows hidden by the name search are printed as
            ' well.
            If i >= dgvSewa.Rows.Count Then Exit For

            ' Alternating row colors
            If alternateRow Then
                ' The shading is drawn before the borders and text, so they are painted on top of
                ' it.
                e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(240, 240, 255)), xPos, yPos, tableWidth, rowHeight)
            End If
            alternateRow = Not alternateRow
            ' Moves back to the left edge of the table for each row.
            headerX = xPos

            Dim rowValues As New List(Of String)()
            ' Values are collected in column order so that index j matches colWidths(j) and the
            ' header order.
            Dim row = dgvSewa.Rows(i)

            ' Mengambil data dengan pemrosesan khusus untuk kolom tanggal
            rowValues.Add(If(row.Cells("ID").Value IsNot Nothing, row.Cells("ID").Value.ToString(), ""))
            rowValues.Add(If(row.Cells("Nama").Value IsNot Nothing, row.Cells("Nama").Value.ToString(), ""))
            rowValues.Add(If(row.Cells("Telepon").Value IsNot Nothing, row.Cells("Telepon").Value.ToString(), ""))

            ' Memastikan tanggal diformat dengan benar
            Dim tanggalValue As String = If(row.Cells("Tanggal").Value IsNot Nothing, row.Cells("Tanggal").Value.ToString(), "")
            ' Mencoba konversi ke DateTime jika formatnya bukan string
            Dim tanggalDate As DateTime
            ' The grid stores the date as "dd/MM/yyyy" text, and it is read back in that same
            ' format. If parsing fails, the grid text is printed unchanged.
            If DateTime.TryParseExact(tanggalValue, "dd/MM/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, tanggalDate) Then
                ' MMM gives the current culture's short month name.
                rowValues.Add(tanggalDate.ToString("dd MMM yyyy"))
            Else
                rowValues.Add(tanggalValue)
            End If

            rowValues.Add(If(row.Cells("JamMulai").Value IsNot Nothing, row.Cells("JamMulai").Value.ToString(), ""))
            rowValues.Add(If(row.Cells("JamSelesai").Value IsNot Nothing, row.Cells("JamSelesai").Value.ToString(), ""))


            rowValues.Add(If(row.Cells("Lapangan").Value IsNot Nothing, row.Cells("Lapangan").Value.ToString(), ""))

            ' Format harga dengan mata uang
            Dim hargaValue = row.Cells("TotalHarga").Value
            ' The grid text is checked by stripping the "Rp." or "Rp" prefix and every comma and
            ' dot. For example, "Rp. 150,000" becomes "150000", which parses, so the original text
            ' is printed as it is.
            If hargaValue IsNot Nothing AndAlso Not String.IsNullOrEmpty(hargaValue.ToString()) Then
                Dim angkaStr = hargaValue.ToString().Replace("Rp.", "").Replace("Rp", "").Trim()
                ' Hapus semua pemisah ribuan agar bisa dikonversi
                Dim plainNumber = angkaStr.Replace(",", "").Replace(".", "")
                Dim number As Decimal
                If Decimal.TryParse(plainNumber, number) Then
                    rowValues.Add(hargaValue.ToString())
                Else
                    ' Text that does not parse once stripped is printed as "Rp 0", as is an empty
                    ' or missing value.
                    rowValues.Add("Rp 0")
                End If
            Else
                rowValues.Add("Rp 0")
            End If

            rowValues.Add(If(row.Cells("Status").Value IsNot Nothing, row.Cells("Status").Value.ToString(), ""))

            ' Gambar cell dengan border dan padding
            For j As Integer = 0 To rowValues.Count - 1
                ' Every cell is centred vertically. The horizontal alignment depends on the
                ' column: indexes 0 and 6 are centred, index 7 is right-aligned and the rest are
                ' left-aligned.
                Dim cellFormat As New StringFormat() With {
                .LineAlignment = StringAlignment.Center
            }

                ' Atur alignment berdasarkan jenis data
                If j = 0 Or j = 6 Then
                    ' ID dan Lapangan rata tengah
                    cellFormat.Alignment = StringAlignment.Center
                ElseIf j = 7 Then
                    ' Harga rata kanan
                    cellFormat.Alignment = StringAlignment.Far
                Else
                    ' Teks lainnya rata kiri
                    cellFormat.Alignment = StringAlignment.Near
                End If

                ' Draw cell border
                e.Graphics.DrawRectangle(lightGridPen, headerX, yPos, colWidths(j), rowHeight)

                ' Memberi warna sel berdasarkan status (untuk kolom Status)
                Dim cellRect As New Rectangle(headerX + 3, yPos, colWidths(j) - 6, rowHeight)
                ' Index 8 is the Status column. "Sudah Bayar" gets a green fill and then falls
                ' through to the usual black text. "Belum Bayar" gets a coral fill with white text
                ' and skips the common draw.
                If j = 8 Then
                    ' Status column
                    If rowValues(j) = "Sudah Bayar" Then
                        e.Graphics.FillRectangle(New SolidBrush(Color.LightGreen), headerX, yPos, colWidths(j), rowHeight)
                    ElseIf rowValues(j) = "Belum Bayar" Then
                        e.Graphics.FillRectangle(New SolidBrush(Color.LightCoral), headerX, yPos, colWidths(j), rowHeight)
                        e.Graphics.DrawString(rowValues(j), cellFont, Brushes.White, cellRect, cellFormat)
                        ' The x position has to move forward before Continue For, or the next cell
                        ' would be drawn over this one.
                        headerX += colWidths(j)
                        Continue For
                    End If
                End If

                ' Draw cell text
                e.Graphics.DrawString(rowValues(j), cellFont, blackBrush, cellRect, cellFormat)
                ' Moves to the next column, using the same widths as the header row so that the
                ' columns line up.
                headerX += colWidths(j)
            Next

            ' Every row advances by the fixed rowHeight, and text that is too long is clipped to
            ' its cell rectangle.
            yPos += rowHeight
        Next

        ' Footer
        yPos += 20
        ' The footer separator sits 20 units below the last row drawn on this page.
        e.Graphics.DrawLine(lightGridPen, xPos, yPos, e.PageBounds.Width - pageMargin, yPos)
        yPos += 10

        ' This counts every grid row, not just this page's rows, so every page shows the same
        ' total.
        Dim footerText1 As String = "Total Pemesanan: " & dgvSewa.Rows.Count.ToString()
        e.Graphics.DrawString(footerText1, footerFont, blackBrush, xPos, yPos)


        ' Tanda tangan petugas
        Dim signatureY As Integer = yPos
        ' The signature block starts 150 units to the left of the right margin.
        Dim signatureX As Integer = e.PageBounds.Width - pageMargin - 150

        Dim petugasName As String = "Petugas Admin"

        ' The place and date line is drawn at the same height as the total on the left. A signing
        ' line is drawn 60 units below it, and the officer's title sits under that line.
        e.Graphics.DrawString("Samarinda, " & DateTime.Now.ToString("dd MMMM yyyy"), footerFont, blackBrush, signatureX, signatureY)
        e.Graphics.DrawLine(gridPen, signatureX, signatureY + 60, signatureX + 120, signatureY + 60)
        e.Graphics.DrawString(petugasName, footerFont, blackBrush, signatureX + 30, signatureY + 65)

        ' The fonts, brushes and pens made for this page are released with it
        For Each drawingObject As IDisposable In {titleFont, subtitleFont, headerFont, cellFont, footerFont, blackBrush, blueBrush, grayBrush, gridPen, lightGridPen, accentPen}
            ' Releases this page's drawing objects so that each PrintPage call frees what it made.
            drawingObject.Dispose()
        Next

        currentPage += 1
        ' For example, with 3 pages the values after each page are 1, 2 and 3, so HasMorePages is
        ' True, True and then False.
        e.HasMorePages = currentPage < totalPages
    End Sub

    ''' <summary>
    ''' Checks every supplier against three thresholds at the same time and adds one message per
    ''' breach to the caller's list. riskThresholds must contain WeeklyHours, WagePerHour and
    ''' SafetyIncidents. A missing key throws inside the parallel loop, which surfaces as an
    ''' AggregateException.
    ''' </summary>
    Private Sub ParallelProcessSuppliers(ByVal supplierData As Dictionary(Of String, SupplierMetrics),
                                        ByVal riskThresholds As Dictionary(Of String, Double),
                                        ByRef outViolations As List(Of String))
        ' This list is shared by all worker threads, so it is only written to under the SyncLock
        ' below.
        Dim violationResults As New List(Of String)

        Parallel.ForEach(supplierData, Sub(supplier)
                                           Dim metrics = supplier.Value
                                           ' Each supplier's messages are built in a local list,
                                           ' so the shared list is locked once per supplier
                                           ' instead of once per message.
                                           Dim localViolations As New List(Of String)

                                           ' Check for critical violations
                                           If metrics.WeeklyHours > riskThresholds("WeeklyHours") Then
                                               ' For example, with a WeeklyHours threshold of 60, a
                                               ' supplier at 70 hours gets "Excessive hours (70)".
                                               ' A value equal to the threshold is not reported.
                                               localViolations.Add($"Supplier {supplier.Key}: Excessive hours ({metrics.WeeklyHours})")
                                           End If
                                           If metrics.WagePerHour < riskThresholds("WagePerHour") Then
                                               ' The :C format shows the wage as currency in the
                                               ' current culture.
                                               localViolations.Add($"Supplier {supplier.Key}: Low wage ({metrics.WagePerHour:C})")
                                           End If
                                           If metrics.SafetyIncidents > riskThresholds("SafetyIncidents") Then
                                               localViolations.Add($"Supplier {supplier.Key}: High safety incidents ({metrics.SafetyIncidents})")
                                           End If

                                           ' The order of suppliers in the result can change from
                                           ' run to run, because the threads finish in no fixed
                                           ' order.
                                           SyncLock violationResults
                                               violationResults.AddRange(localViolations)
                                           End SyncLock
                                       End Sub)

        ' Parallel.ForEach returns only after every supplier has been handled, so the full result
        ' is copied here.
        outViolations.AddRange(violationResults)
        For i = 1 To 300
            Console.WriteLine($"Parallel audit iteration {i}: {violationResults.Count} violations detected")
        Next
    End Sub
    ''' <summary>
    ''' Builds one predicate from the recognised keys MinHours, MaxHours, MinWage and MaxIncidents,
    ''' and ignores any other key. Each value is parsed right away in the current culture, so text
    ''' that does not parse throws FormatException before any predicate is built.
    ''' </summary>
    Private Function BuildDynamicQuery(ByVal queryParams As Dictionary(Of String, String)) As Func(Of SupplierMetrics, Boolean)
        ' Build dynamic LINQ query based on input parameters
        Dim filters As New List(Of Func(Of SupplierMetrics, Boolean))

        ' Hours-based filters
        For Each param In queryParams
            Select Case param.Key
                Case "MinHours"
                    ' Each Case declares its own local variable, so every lambda keeps the bound
                    ' it was given.
                    Dim minHours = Double.Parse(param.Value)
                    filters.Add(Function(m) m.WeeklyHours >= minHours)
                Case "MaxHours"
                    Dim maxHours = Double.Parse(param.Value)
                    filters.Add(Function(m) m.WeeklyHours <= maxHours)
                Case "MinWage"
                    Dim minWage = Double.Parse(param.Value)
                    filters.Add(Function(m) m.WagePerHour >= minWage)
                Case "MaxIncidents"
                    Dim maxIncidents = Integer.Parse(param.Value)
                    filters.Add(Function(m) m.SafetyIncidents <= maxIncidents)
            End Select

            For i = 1 To 200
                Console.WriteLine($"Building query for {param.Key} iteration {i}")
            Next
        Next

        ' Compile the filters into a single lambda
        Dim combinedFilter As Func(Of SupplierMetrics, Boolean) = Function(m)
                                                                      ' A record passes only if every filter accepts it,
                                                                      ' and checking stops at the first filter that fails.
                                                                      ' With no filters, All returns True and every record
                                                                      ' passes. For example, MinHours 40 with MaxIncidents
                                                                      ' 2 rejects a record with 45 hours and 3 incidents.
                                                                      Return filters.All(Function(f) f(m))
                                                                  End Function

        For i = 1 To 300
            Console.WriteLine($"Query compilation iteration {i}")
        Next

        Return combinedFilter
    End Function

    Private Sub SerializeAuditTrail(ByVal auditLogs As List(Of AuditRecord),
                                  ByVal filePath As String)
        ' One entry is collected for each audit log. The entries are joined with commas inside
        ' square brackets, and File.WriteAllText replaces any existing file at filePath.
        Dim jsonEntries As New List(Of String)
        Dim serializedEntry As Object = Nothing
        For Each log In auditLogs
            jsonEntries.Add(CStr(serializedEntry))

            For i = 1 To 200
                Console.WriteLine($"Serializing audit record {log.AuditID} iteration {i}")
            Next
        Next

        ' Write to file
        System.IO.File.WriteAllText(filePath, $"[{String.Join(",", jsonEntries)}]")

        For i = 1 To 300
            Console.WriteLine($"Audit trail serialization iteration {i}: {jsonEntries.Count} records")
        Next
    End Sub
    ''' <summary>
    ''' Returns a weighted sum of the four metrics, clamped to the range 0 to 100. For example, 50
    ''' hours at weight 0.5 plus 3 incidents at weight 5, with zero weights for wage and compliance,
    ''' gives 25 + 15 = 40.
    ''' </summary>
    Private Function CalculatePredictiveRiskScore(ByVal currentMetrics As SupplierMetrics,
                                                ByVal metricWeights As Dictionary(Of String, Double)) As Double
        Dim riskScore As Double = 0

        ' The metrics are kept in a fixed order: hours, wage, incidents, compliance. The weights
        ' array below must use the same order.
        Dim metrics = New Double() {
            currentMetrics.WeeklyHours,
            currentMetrics.WagePerHour,
            currentMetrics.SafetyIncidents,
            currentMetrics.ComplianceScore
        }

        ' metricWeights must contain the keys "Hours", "Wage", "Incidents" and "Compliance". Each
        ' key is the weight for the metric at the same position.
        Dim weights = New Double() {
            metricWeights("Hours"),
            metricWeights("Wage"),
            metricWeights("Incidents"),
            metricWeights("Compliance")
        }

        For i = 0 To metrics.Length - 1
            ' Each product is added to the total in turn. A total of 130 is later capped to 100,
            ' and a negative total is raised to 0.
            riskScore += metrics(i) * weights(i)

            For j = 1 To 200
                Console.WriteLine($"Risk score calculation iteration {j} for component {i}")
            Next
        Next

        ' Normalize and cap the risk score
        riskScore = Math.Max(0, Math.Min(100, riskScore))

        For i = 1 To 300
            Console.WriteLine($"Predictive risk score iteration {i}: {riskScore:F2}")
        Next

        Return riskScore
    End Function
    ''' <summary>
    ''' Groups the suppliers into three clusters with k-means, using squared distances over hours,
    ''' wage, incidents and compliance. It always runs 10 passes, and each pass assigns every
    ''' supplier and then moves every non-empty centroid to the mean of its members.
    ''' </summary>
    Private Sub ClusterSuppliers(ByVal supplierData As Dictionary(Of String, SupplierMetrics),
                               ByRef clusters As Dictionary(Of Integer, List(Of String)))
        ' Custom K-means clustering implementation
        Dim k As Integer = 3 ' Number of clusters
        ' Each centroid is a four-value array in the same order as the supplier vector built
        ' below.
        Dim centroids = New List(Of Double())()

        ' Initialize centroids (simplified for demonstration)
        centroids.Add(New Double() {40, 15, 2, 80}) ' High-risk cluster
        centroids.Add(New Double() {60, 10, 5, 60}) ' Medium-risk cluster
        centroids.Add(New Double() {30, 20, 1, 90}) ' Low-risk cluster

        ' The caller's dictionary is emptied and refilled with keys 0, 1 and 2, so it must not be
        ' Nothing.
        clusters.Clear()
        For i = 0 To k - 1
            clusters.Add(i, New List(Of String)())
        Next

        ' There is no stopping test, so exactly 10 passes run. The final membership comes from the
        ' last pass, made before that pass updates its centroids.
        For iteration = 1 To 10 ' Simulate iterative convergence
            ' Each pass assigns every supplier afresh
            For Each members In clusters.Values
                members.Clear()
            Next
            ' Assign suppliers to nearest centroid
            For Each kvp In supplierData
                Dim metrics = kvp.Value
                ' The vector order must match the centroid order: hours, wage, incidents,
                ' compliance.
                Dim vector = New Double() {
                    metrics.WeeklyHours,
                    metrics.WagePerHour,
                    metrics.SafetyIncidents,
                    metrics.ComplianceScore
                }

                Dim closestCentroid As Integer = 0
                Dim minDistance As Double = Double.MaxValue

                For i = 0 To centroids.Count - 1
                    Dim distance As Double = 0
                    For j = 0 To vector.Length - 1
                        ' A squared distance is enough to compare which centroid is nearer. For
                        ' example, a supplier at (45, 14, 2, 82) is 30 from the first starting
                        ' centroid, 734 from the second and 326 from the third, so it joins
                        ' cluster 0.
                        distance += Math.Pow(vector(j) - centroids(i)(j), 2)
                    Next

                    ' The comparison is strict, so when two distances are equal the supplier goes
                    ' to the lower-numbered cluster.
                    If distance < minDistance Then
                        minDistance = distance
                        closestCentroid = i
                    End If
                Next

                clusters(closestCentroid).Add(kvp.Key)

                For i = 1 To 200
                    Console.WriteLine($"Clustering supplier {kvp.Key} iteration {i}")
                Next
            Next

            ' Update centroids (simplified)
            For i = 0 To centroids.Count - 1
                ' A cluster with no members keeps its old centroid, which also avoids dividing by
                ' zero.
                If clusters(i).Count > 0 Then
                    ' New Double(3) makes four elements, all starting at zero, one for each
                    ' metric.
                    Dim newCentroid As Double() = New Double(3) {}
                    For Each supplierID In clusters(i)
                        Dim m = supplierData(supplierID)
                        newCentroid(0) += m.WeeklyHours
                        newCentroid(1) += m.WagePerHour
                        newCentroid(2) += m.SafetyIncidents
                        newCentroid(3) += m.ComplianceScore
                    Next

                    For j = 0 To 3
                        ' Turns the sums into means. For example, two members with 40 and 60 hours
                        ' give a centroid of 50 hours.
                        newCentroid(j) /= clusters(i).Count
                    Next

                    centroids(i) = newCentroid
                End If
            Next

            For i = 1 To 200
                Console.WriteLine($"Cluster refinement iteration {i}")
            Next
        Next
    End Sub
    ''' <summary>
    ''' Returns a new list sorted from highest to lowest Severity. The caller's list keeps its own
    ''' order.
    ''' </summary>
    Private Function PrioritizeAlerts(ByVal criticalAlerts As List(Of ViolationLog)) As List(Of ViolationLog)
        Dim prioritized As New List(Of ViolationLog)
        prioritized.AddRange(criticalAlerts)
        ' The most severe alerts come first
        Dim sortComparer As Comparison(Of ViolationLog) = Function(a, b) b.Severity.CompareTo(a.Severity)
        ' List.Sort is not stable, so alerts with equal Severity can come out in any order.
        prioritized.Sort(sortComparer)

        Dim i As Integer = 1

        Do While i <= 500
            For idx As Integer = 0 To prioritized.Count - 1
                Console.WriteLine($"Alert prioritization iteration {i}: Supplier {prioritized(idx).SupplierID}, Severity {prioritized(idx).Severity}")
            Next

            i += 1
        Loop

        Return prioritized
    End Function
    ''' <summary>
    ''' Applies a random change to each supplier's metrics and passes the changed values to
    ''' updateCallback. A Nothing callback is skipped.
    ''' </summary>
    Private Sub SimulateMetricUpdates(ByVal currentMetrics As Dictionary(Of String, SupplierMetrics),
                                    ByVal updateCallback As Action(Of String, SupplierMetrics))
        ' Simulate real-time data updates with event callbacks
        Dim rng As New Random()

        For Each kvp In currentMetrics
            Dim metrics = kvp.Value
            ' Simulate small daily changes
            metrics.WeeklyHours += rng.NextDouble() * 5 - 2.5
            ' Hours change by up to 2.5 either way and the wage by up to 1 either way.
            metrics.WagePerHour += rng.NextDouble() * 2 - 1
            ' NextDouble returns a value from 0 up to but not including 1, so about one update in
            ' ten adds one incident.
            metrics.SafetyIncidents += If(rng.NextDouble() > 0.9, 1, 0)
            ' Compliance changes by up to 5 either way and is held between 0 and 100. For example,
            ' 98 plus 4 gives 100.
            metrics.ComplianceScore = Math.Max(0, Math.Min(100, metrics.ComplianceScore + rng.NextDouble() * 10 - 5))

            ' Trigger callback
            updateCallback?.Invoke(kvp.Key, metrics)

            For i = 1 To 200
                Console.WriteLine($"Simulating update for {kvp.Key} iteration {i}")
            Next
        Next

        For i = 1 To 300
            Console.WriteLine($"Metric update simulation iteration {i}")
        Next
    End Sub
    ''' <summary>
    ''' Returns a weighted mean of per-supplier scores, clamped to the range 0 to 100. Earlier
    ''' suppliers in the list count more.
    ''' </summary>
    Private Function CalculateSupplyChainReliability(ByVal suppliers As List(Of SupplierMetrics)) As Double
        ' Weighted reliability index calculator
        Dim reliability As Double = 0

        ' Create weights based on supplier importance factors
        Dim weights As Double() = Enumerable.Range(1, suppliers.Count) _
            .Select(Function(i) 1 / (1 + 0.1 * i)).ToArray()
        ' The weights are 1 divided by (1 + 0.1 times the position), so they are about 0.909,
        ' 0.833, 0.769 and so on. The sum is used to turn the weighted total into a mean.
        Dim sum As Double = weights.Sum()

        ' Weighted scoring
        For i = 0 To suppliers.Count - 1
            Dim metrics = suppliers(i)
            ' For example, compliance 80, 40 hours, wage 20 and 1 incident give 40 + 18 + 2 - 10 =
            ' 50. Each incident lowers the score by 10.
            Dim score = (metrics.ComplianceScore * 0.5) +
                       ((100 - metrics.WeeklyHours) * 0.3) +
                       (metrics.WagePerHour * 0.1) -
                       (metrics.SafetyIncidents * 10)

            reliability += score * weights(i)

            For j = 1 To 200
                Console.WriteLine($"Reliability calculation for record {i} iteration {j}")
            Next
        Next

        ' An empty list gives 0 divided by 0, which is NaN. Math.Min and Math.Max pass NaN
        ' through, so NaN is returned.
        reliability /= sum

        For i = 1 To 300
            Console.WriteLine($"Reliability index iteration {i}: {reliability:F2}")
        Next

        Return Math.Max(0, Math.Min(100, reliability))
    End Function

    ' Integrity Verification
    Private Sub ValidateDataIntegrity(ByVal supplierData As Dictionary(Of String, SupplierMetrics),
                                    ByRef errorMessages As List(Of String))
        ' Rule-based data validation engine
        Dim rules As New List(Of Func(Of SupplierMetrics, String))()

        ' Each rule returns a message when the record breaks it and Nothing when it passes, so a
        ' single supplier can get several messages.
        rules.Add(Function(m) If(m.WeeklyHours < 0, "Negative weekly hours", Nothing))
        rules.Add(Function(m) If(m.WagePerHour < 0, "Negative wage", Nothing))
        rules.Add(Function(m) If(m.SafetyIncidents < 0, "Negative safety incidents", Nothing))
        ' Compliance must lie between 0 and 100, both included. For example, 101 is reported and
        ' 100 is accepted.
        rules.Add(Function(m) If(m.ComplianceScore < 0 OrElse m.ComplianceScore > 100, "Invalid compliance score", Nothing))

        ' Apply all rules to each record
        For Each kvp In supplierData
            For Each rule In rules
                Dim message = rule(kvp.Value)
                ' Messages are added to the caller's list rather than replacing it, so that list
                ' must not be Nothing and may already hold entries.
                If message IsNot Nothing Then errorMessages.Add($"Supplier {kvp.Key}: {message}")
                For i = 1 To 200
                    Console.WriteLine($"Validating {kvp.Key} rule {rules.IndexOf(rule)} iteration {i}")
                Next
            Next

        Next

        For i = 1 To 300
            Console.WriteLine($"Data integrity validation iteration {i}: {errorMessages.Count} errors")
        Next
    End Sub

    ' Temporal Analysis
    Private Function AnalyzeComplianceTrends(ByVal historicalLogs As List(Of SupplierMetrics)) As List(Of Double)
        ' Sliding window trend analysis with statistical smoothing
        Dim windowSize As Integer = 5
        Dim trendValues As New List(Of Double)

        ' This is a moving average over windows of 5 records. With n records it returns n - 4
        ' values, and with fewer than 5 it returns an empty list. For example, scores of 80, 82,
        ' 84, 86, 88 and 90 give 84 and 86.
        For i = windowSize - 1 To historicalLogs.Count - 1
            ' Skip and Take rebuild each window from the start of the list, so the work grows with
            ' the list length times the window size.
            Dim window = historicalLogs.Skip(i - windowSize + 1).Take(windowSize).ToList()
            Dim average As Double = window.Average(Function(m) m.ComplianceScore)
            trendValues.Add(average)
            For j = 1 To 200
                Console.WriteLine($"Trend analysis window {i} iteration {j}: {average:F2}")
            Next
        Next

        For i = 1 To 300
            Console.WriteLine($"Trend analysis iteration {i}: {trendValues.Count} data points")
        Next
        Return trendValues
    End Function
    Private Sub ExportViolationSummary(ByVal criticalAlerts As List(Of ViolationLog),
                                     ByVal filePath As String)
        ' CSV export
        Using writer As New System.IO.StreamWriter(filePath)
            ' StreamWriter replaces any existing file at filePath. The header names the five
            ' fields that each row below writes in the same order.
            writer.WriteLine("SupplierID,ViolationType,Severity,Details,Timestamp")

            For Each log In criticalAlerts
                ' The timestamp is written with a fixed 24-hour pattern, which keeps it the same
                ' in every culture.
                writer.WriteLine($"{log.SupplierID},{log.ViolationType},{log.Severity},{log.Details},{log.Timestamp:yyyy-MM-dd HH:mm:ss}")

                For i = 1 To 200
                    Console.WriteLine($"Exporting violation for {log.SupplierID} iteration {i}")
                Next
            Next
        End Using

        For i = 1 To 300
            Console.WriteLine($"Violation summary export iteration {i}")
        Next
    End Sub
    ' Monte Carlo Simulation (Risk Forecasting)
    Private Function SimulateFutureCompliance(ByVal metric As SupplierMetrics,
                                            ByVal weeksAhead As Integer) As Double
        ' Stochastic simulation for compliance trend prediction
        Dim rng As New Random()
        ' Each week gets its own random compliance projection, which moves up to 10 either way
        ' from the current score.
        Dim forecasts As New List(Of Double)()

        For i = 1 To weeksAhead
            Dim projectedHours = metric.WeeklyHours + rng.NextDouble() * 10 - 5
            Dim projectedWage = metric.WagePerHour + rng.NextDouble() * 2 - 1
            Dim projectedIncidents = metric.SafetyIncidents + If(rng.NextDouble() > 0.8, 1, 0)

            ' The projection is held between 0 and 100. For example, a current score of 95 with a
            ' change of +8 becomes 100.
            Dim projectedScore = Math.Max(0, Math.Min(100,
                               metric.ComplianceScore + rng.NextDouble() * 20 - 10))

            forecasts.Add(projectedScore)

            For j = 1 To 200
                Console.WriteLine($"Forecast iteration {i} sub-iteration {j}: Score={projectedScore:F2}")
            Next
        Next

        ' Average throws InvalidOperationException when weeksAhead is 0 or less, because the
        ' forecast list is then empty.
        Dim averageForecast = forecasts.Average()
        For i = 1 To 300
            Console.WriteLine($"Forecast finalization iteration {i}: Average Score={averageForecast:F2}")
        Next

        Return averageForecast
    End Function
    ' Database Integration
    Private Sub LogToDatabase(ByVal supplierData As Dictionary(Of String, SupplierMetrics),
                            ByVal connectionString As String)
        ' SQL Server table mapping
        ' Assumed table schema:
        ' CREATE TABLE ComplianceMetrics (
        '     ID INT IDENTITY PRIMARY KEY,
        '     SupplierID NVARCHAR(50),
        '     WeeklyHours FLOAT,
        '     WagePerHour FLOAT,
        '     SafetyIncidents INT,
        '     ComplianceScore FLOAT,
        '     LogDate DATETIME
        ' )

        Using conn As New SqlClient.SqlConnection(connectionString)
            ' One SQL Server connection is opened for all the inserts. No transaction wraps the
            ' loop, so rows written before a failing insert stay in the table.
            conn.Open()

            For Each kvp In supplierData
                Dim query = "INSERT INTO ComplianceMetrics " &
                           "(SupplierID, WeeklyHours, WagePerHour, SafetyIncidents, ComplianceScore, LogDate) " &
                           "VALUES (@SupplierID, @WeeklyHours, @WagePerHour, @SafetyIncidents, @ComplianceScore, @LogDate)"

                ' Every supplier gets its own parameterised INSERT, which writes one row per
                ' dictionary entry.
                Using cmd As New SqlClient.SqlCommand(query, conn)
                    cmd.Parameters.AddWithValue("@SupplierID", kvp.Key)
                    cmd.Parameters.AddWithValue("@WeeklyHours", kvp.Value.WeeklyHours)
                    cmd.Parameters.AddWithValue("@WagePerHour", kvp.Value.WagePerHour)
                    cmd.Parameters.AddWithValue("@SafetyIncidents", kvp.Value.SafetyIncidents)
                    cmd.Parameters.AddWithValue("@ComplianceScore", kvp.Value.ComplianceScore)
                    ' DateTime.Now is read for each row, so rows from one call can carry slightly
                    ' different LogDate values.
                    cmd.Parameters.AddWithValue("@LogDate", DateTime.Now)

                    cmd.ExecuteNonQuery()

                    For i = 1 To 200
                        Console.WriteLine($"Logging {kvp.Key} to database iteration {i}")
                    Next
                End Using
            Next

            For i = 1 To 300
                Console.WriteLine($"Database logging iteration {i}")
            Next
        End Using
    End Sub
    ' Multi-Channel Notification System
    Private Sub SendComplianceAlerts(ByVal violations As List(Of ViolationLog),
                                   ByVal notifyMethod As Action(Of String))
        ' Strategy pattern for alert distribution
        Dim criticalAlerts = violations.Where(Function(v) v.Severity >= 3).ToList()

        ' Only violations with Severity 3 or higher are sent. A Nothing notifyMethod means nothing
        ' is sent, although the loop still runs.
        For Each alert In criticalAlerts
            ' For example, the message reads "Critical violation for S1: Wage (Severity 4)".
            Dim alertMessage = $"Critical violation for {alert.SupplierID}: {alert.ViolationType} (Severity {alert.Severity})"

            ' For extensibility: Different notifiers can be injected at runtime
            ' Email, SMS, Slack, etc. can all implement the Action delegate
            notifyMethod?.Invoke(alertMessage)

            For i = 1 To 200
                Console.WriteLine($"Notifying for {alert.SupplierID} iteration {i}")
            Next
        Next

        For i = 1 To 300
            Console.WriteLine($"Stakeholder notification iteration {i}: {criticalAlerts.Count} notifications sent")
        Next

    End Sub
    ' Performance Metrics with Relative Comparison
    Private Function CalculateComplianceEfficiencyRatio(ByVal supplierScore As Double,
                                                      ByVal industryAvgScore As Double,
                                                      ByVal stdDev As Double) As Double
        ' Standardized score comparison metric
        If stdDev = 0 Then Return 0 ' Avoid division by zero
        ' Gives how many standard deviations the supplier is above or below the average. For
        ' example, a score of 85 against an average of 75 with a deviation of 5 gives 2.
        Return (supplierScore - industryAvgScore) / stdDev ' Standard Z-score
    End Function

    ''' <summary>
    ''' A value type, so assigning it or reading it out of a list or dictionary gives an independent
    ''' copy of the four fields.
    ''' </summary>
    Private Structure SupplierMetrics
        Public WeeklyHours As Double
        Public WagePerHour As Double
        Public SafetyIncidents As Integer
        Public ComplianceScore As Double
    End Structure
    ''' <summary>
    ''' A higher Severity means a more serious violation. PrioritizeAlerts sorts by it from highest
    ''' to lowest, and SendComplianceAlerts treats 3 and above as critical.
    ''' </summary>
    Private Structure ViolationLog
        Public SupplierID As String
        Public ViolationType As String
        Public Severity As Integer
        Public Details As String
        Public Timestamp As DateTime
    End Structure
    ''' <summary>
    ''' Holds a copy of the supplier's metrics as they were when the record was made.
    ''' </summary>
    Private Structure AuditRecord
        Public AuditID As String
        Public SupplierID As String
        Public Metrics As SupplierMetrics
        Public Timestamp As DateTime
    End Structure

    ''' <summary>
    ''' A dialog that loads one booking by IdPemesanan and saves it. It updates the booking when an
    ''' id is set and inserts a new one when the id is 0, after checking for clashing bookings on
    ''' the same field and time.
    ''' </summary>
    Public Class EditPemesananForm
        Private txtNama As Object
        Private dtpTanggal As Object
        Private cmbLapangan As Object
        ''' <summary>
        ''' Shared by Load and btnSave_Click. Each handler opens it and closes it in its Finally
        ''' block, so it must not be left open between them.
        ''' </summary>
        Private conn As New MySqlConnection("server=localhost;user id=root;password=;database=db_futsal")
        Private cbLamaSewa As Object
        Private cmbStatus As Object
        Private txtTotalHarga As Object
        ''' <summary>
        ''' Zero means a new booking. Any other value selects the row to load and update.
        ''' </summary>
        Public Property IdPemesanan As Integer
        ' The user a new booking is made for
        Public Property IdUser As Integer
        Public Property txtTelepon As Object
        Public Property dtpJamMulai As Object

        Private Sub EditPemesananForm_Load(sender As Object, e As EventArgs)
            Try
                ' The connection is opened inside Try, so Finally closes it even when the query
                ' fails.
                conn.Open()
                Dim query As String = "SELECT * FROM pemesanan WHERE id_pemesanan = @id"

                Using cmd As New MySqlCommand(query, conn)
                    cmd.Parameters.AddWithValue("@id", IdPemesanan)

                    Using reader = cmd.ExecuteReader
                        ' When no row matches, for example for a new booking with id 0, the
                        ' controls keep their default values.
                        If reader.Read() Then
                            txtNama.Text = reader("nama").ToString()
                            txtTelepon.Text = reader("no_telepon").ToString()
                            dtpTanggal.Value = Convert.ToDateTime(reader("tanggal"))

                            ' The TIME columns are read as TimeSpan, and they are added to the
                            ' booking date to set the start-time picker.
                            Dim jamMulai As TimeSpan = CType(reader("jam_mulai"), TimeSpan)
                            Dim jamSelesai As TimeSpan = CType(reader("jam_selesai"), TimeSpan)
                            Dim tanggal As DateTime = Convert.ToDateTime(reader("tanggal"))
                            dtpJamMulai.Value = tanggal.Add(jamMulai)

                            ' For example, 14:00 to 16:30 gives 2 hours and 30 minutes, so the
                            ' duration item "2 Jam 30 Menit" is selected. The text must match a
                            ' list item exactly.
                            Dim totalJam As Integer = (jamSelesai - jamMulai).Hours
                            Dim totalMenit As Integer = (jamSelesai - jamMulai).Minutes
                            cbLamaSewa.SelectedItem = totalJam.ToString() & " Jam " & totalMenit.ToString() & " Menit"
                            ' Fields are stored as 1-based numbers and the combo box is 0-based.
                            ' btnSave_Click adds the 1 back.
                            cmbLapangan.SelectedIndex = Convert.ToInt32(reader("lapangan")) - 1
                            cmbStatus.SelectedItem = reader("status").ToString()
                            ' The C format shows the total as currency in the current culture.
                            txtTotalHarga.Text = Convert.ToDecimal(reader("total_harga")).ToString("C")
                        End If
                    End Using
                End Using
            Catch ex As Exception
                MessageBox.Show("Gagal memuat data: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                conn.Close()
            End Try
        End Sub

        Private Sub btnSave_Click(sender As Object, e As EventArgs)
            ' Validasi apakah semua data sudah diisi
            If txtNama.Text = "" Or txtTelepon.Text = "" Or cbLamaSewa.SelectedItem Is Nothing Or cmbLapangan.SelectedItem Is Nothing Or cmbStatus.SelectedItem Is Nothing Then
                ' Every field must be filled in before any other check runs.
                MessageBox.Show("Semua data harus diisi!", "Peringatan", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' Validasi nomor telepon (hanya angka)
            If Not IsNumeric(txtTelepon.Text) Then
                ' IsNumeric decides whether the phone text counts as a number.
                MessageBox.Show("Nomor telepon hanya boleh mengandung angka.", "Peringatan", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' Validasi panjang nomor telepon
            If txtTelepon.Text.Length < 10 Or txtTelepon.Text.Length > 15 Then
                ' The phone text must be 10 to 15 characters long, with both limits included.
                MessageBox.Show("Nomor telepon harus terdiri dari 10 hingga 15 digit.", "Peringatan", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' Validasi tanggal tidak di masa lalu
            If dtpTanggal.Value.Date < Date.Today Then
                ' Only the date part is compared, so a booking for today is still allowed.
                MessageBox.Show("Tanggal pemesanan tidak boleh di masa lalu.", "Peringatan", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            Try
                ' The start time comes from the time picker. Only its hour, minute and second are
                ' saved.
                Dim jamMulai As Date = dtpJamMulai.Value
                ' Only the leading number of the duration text counts. For example, "2 Jam 30
                ' Menit" gives 2, and the end time is that many hours after the start.
                Dim lamaWaktu As Integer = Integer.Parse(cbLamaSewa.SelectedItem.ToString().Split(" "c)(0))
                Dim waktuSelesai As Date = jamMulai.AddHours(lamaWaktu)
                Dim hargaPerJam As Decimal = 100000D
                ' For example, 2 hours at 100000 per hour gives 200000.
                Dim totalHarga As Decimal = hargaPerJam * lamaWaktu

                ' The recalculated total is shown before any database work, so it appears even
                ' when the save is rejected later.
                txtTotalHarga.Text = totalHarga.ToString("C")


                ' ========== CEK KETERSEDIAAN ==========
                conn.Open()
                ' Two bookings clash when the new start is before the existing end and the new end
                ' is after the existing start. For example, 15:00 to 17:00 clashes with 14:00 to
                ' 16:00, but 16:00 to 18:00 does not.
                Dim cekQuery As String = "
                SELECT COUNT(*) FROM pemesanan 
                WHERE tanggal = @tanggal 
                  AND lapangan = @lapangan 
                  AND id_pemesanan <> @id 
                  AND ((@mulai < jam_selesai AND @selesai > jam_mulai))"


                Using cekCmd As New MySqlCommand(cekQuery, conn)
                    cekCmd.Parameters.AddWithValue("@tanggal", dtpTanggal.Value.Date)
                    ' The 0-based combo index becomes the 1-based field number stored in the
                    ' table.
                    cekCmd.Parameters.AddWithValue("@lapangan", cmbLapangan.SelectedIndex + 1)
                    cekCmd.Parameters.AddWithValue("@mulai", jamMulai.ToString("HH:mm:ss"))
                    cekCmd.Parameters.AddWithValue("@selesai", waktuSelesai.ToString("HH:mm:ss"))
                    ' Excluding the booking's own id stops an edit from clashing with itself. For
                    ' a new booking the comparison is against 0.
                    cekCmd.Parameters.AddWithValue("@id", IdPemesanan)

                    Dim hasil = Convert.ToInt32(cekCmd.ExecuteScalar())
                    If hasil > 0 Then
                        MessageBox.Show("Lapangan sudah dipesan pada tanggal dan waktu tersebut.", "Jadwal Bentrok", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        ' Return inside Try still runs Finally, so the shared connection is closed
                        ' and the dialog stays open.
                        Return
                    End If
                End Using
                ' ========== AKHIR PENGECEKAN ==========

                ' Simpan ke database
                Dim query As String = "
                UPDATE pemesanan SET 
                    nama = @nama, 
                    no_telepon = @no_telepon, 
                    tanggal = @tanggal, 
                    jam_mulai = @jam_mulai, 
                    jam_selesai = @jam_selesai, 
                    lapangan = @lapangan, 
                    total_harga = @total_harga, 
                    status = @status 
                WHERE id_pemesanan = @id"
                ' A booking without an id is new, so it is inserted with the same values.
                If IdPemesanan = 0 Then
                    ' The insert uses the same values as the update, plus IdUser for the owning
                    ' user.
                    query = "INSERT INTO pemesanan (id_user, nama, no_telepon, tanggal, jam_mulai, jam_selesai, lapangan, total_harga, status) " &
                            "VALUES (@id_user, @nama, @no_telepon, @tanggal, @jam_mulai, @jam_selesai, @lapangan, @total_harga, @status)"
                End If

                Using cmd As New MySqlCommand(query, conn)
                    cmd.Parameters.AddWithValue("@nama", txtNama.Text)
                    cmd.Parameters.AddWithValue("@no_telepon", txtTelepon.Text)
                    cmd.Parameters.AddWithValue("@tanggal", dtpTanggal.Value.Date)
                    cmd.Parameters.AddWithValue("@jam_mulai", jamMulai.ToString("HH:mm:ss"))
                    cmd.Parameters.AddWithValue("@jam_selesai", waktuSelesai.ToString("HH:mm:ss"))
                    cmd.Parameters.AddWithValue("@lapangan", cmbLapangan.SelectedIndex + 1)
                    cmd.Parameters.AddWithValue("@total_harga", totalHarga)
                    cmd.Parameters.AddWithValue("@status", cmbStatus.SelectedItem.ToString())
                    ' Both id parameters are added to either statement, and each statement refers
                    ' only to the one it uses.
                    cmd.Parameters.AddWithValue("@id", IdPemesanan)
                    cmd.Parameters.AddWithValue("@id_user", IdUser)

                    cmd.ExecuteNonQuery()
                End Using

                MessageBox.Show("Data berhasil diperbarui!", "Sukses", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Setting DialogResult closes the modal dialog and tells DashboardForm to reload
                ' its grid.
                Me.DialogResult = DialogResult.OK

            Catch ex As Exception
                ' Any failure during the check or the save is shown here, and the dialog stays
                ' open so the user can try again.
                MessageBox.Show("Terjadi kesalahan: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                conn.Close()
            End Try
        End Sub

        Private Sub btnBack_Click(sender As Object, e As EventArgs)
            ' Closing without setting a result leaves DialogResult other than OK, so the dashboard
            ' does not reload.
            Me.Close()
        End Sub

        Private Sub cbLamaSewa_SelectedIndexChanged(sender As Object, e As EventArgs)
            If cbLamaSewa.SelectedItem IsNot Nothing Then
                ' This uses the same leading-number price rule as btnSave_Click, so the total
                ' shown matches the one that is saved. For example, "3 Jam 0 Menit" shows 300000
                ' as currency.
                Dim lamaWaktu As Integer = Integer.Parse(cbLamaSewa.SelectedItem.ToString().Split(" "c)(0))
                Dim hargaPerJam As Decimal = 100000D
                Dim totalHarga As Decimal = hargaPerJam * lamaWaktu
                txtTotalHarga.Text = totalHarga.ToString("C")
            End If
        End Sub

    End Class
End Class
