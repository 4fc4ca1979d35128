' Shows a grid of bookings dated today or later for a logged-in user and prints a receipt for that
' user's latest booking. On load, the user id is checked against the database first, and only if
' it exists is the grid built and filled. The name filter and the status colouring act on rows
' already in the grid. The receipt path runs in a fixed order: the button handler reads one
' booking into a string dictionary, CetakStruk stores it in selectedPemesanan, and the print-page
' handler draws from that field when the preview renders.
Imports DrataNor
Imports MySql.Data.MySqlClient
Namespace Global.Miner
Public Class Home
    ''' <summary>
    ''' Used both to confirm the login on load and as the id_user filter when picking the booking to
    ''' print.
    ''' </summary>
    Public Property LoggedInUserId As Integer
    ''' <summary>
    ''' Declared as Object, so every grid member used below is resolved late at run time and is not
    ''' checked at compile time.
    ''' </summary>
    Public Property dgvSewa As Object
    Public Property PrintStruk As Object

    ' Di kelas Home - variabel untuk menyimpan data pemesanan yang akan dicetak
    Private selectedPemesanan As Dictionary(Of String, String)
    Private connString As String = "server=localhost;user id=root;password=;database=db_futsal"
    Private txtCari As Object
    Private PrintPreviewDialog1 As Object

    ''' <summary>
    ''' Stops before touching the grid if the lookup fails or the id has no row, so in those cases
    ''' the grid keeps its designer state and no bookings are loaded.
    ''' </summary>
    Private Sub Home_Load(sender As Object, e As EventArgs)
        Dim userExists As Boolean = False

        Using conn As New MySqlConnection(connString)
            Dim query As String = "SELECT COUNT(*) FROM user_login WHERE id = @id"
            Using cmd As New MySqlCommand(query, conn)
                cmd.Parameters.AddWithValue("@id", LoggedInUserId)

                Try
                    conn.Open()
                    ' COUNT(*) comes back as a number, and any count above zero counts as an
                    ' existing user.
                    userExists = Convert.ToInt32(cmd.ExecuteScalar()) > 0
                Catch ex As Exception
                    MessageBox.Show("Gagal menghubungi database: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' Returning here also skips the "user not found" message, so the user sees
                    ' only one error.
                    Return
                End Try
            End Using
        End Using

        If Not userExists Then
            MessageBox.Show("User tidak ditemukan di database. Silakan login kembali.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        InitializeDataGridView()
        LoadJadwalPemesanan()
        ' Clears the default first-row selection that the grid makes after rows are added.
        dgvSewa.ClearSelection()
    End Sub
    ''' <summary>
    ''' Rebuilds the columns from scratch; the column names given here are the keys that the
    ''' CellFormatting and filter handlers look up, so renaming one breaks them.
    ''' </summary>
    Private Sub InitializeDataGridView()
        With dgvSewa
            .Columns.Clear()
            .AllowUserToAddRows = False
            .RowHeadersVisible = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            .Columns.Add("ID", "ID")
            .Columns.Add("Nama", "Nama")
            .Columns.Add("Telepon", "No Telepon")
            .Columns.Add("Tanggal", "Tanggal")
            .Columns.Add("JamMulai", "Jam Mulai")
            .Columns.Add("JamSelesai", "Jam Selesai")
            .Columns.Add("Lapangan", "Lapangan")
            .Columns.Add("TotalHarga", "Total Harga")
            .Columns.Add("Status", "Status")
        End With
    End Sub


    Private Sub LoadJadwalPemesanan()
        ' Rows are cleared before each load, so repeated refreshes replace the list rather than
        ' append to it; rows come back visible, so an active name filter is not reapplied until
        ' the search text changes.
        dgvSewa.Rows.Clear()
        Using conn As New MySqlConnection(connString)
            ' Only bookings from today onward are listed, earliest date first; the query sets no
            ' order within a single date.
            Dim query As String = "SELECT id_pemesanan, nama, no_telepon, tanggal, jam_mulai, jam_selesai, lapangan, total_harga, status FROM pemesanan WHERE tanggal >= CURDATE() ORDER BY tanggal ASC"
            Using cmd As New MySqlCommand(query, conn)
                Try
                    conn.Open()
                    Using reader = cmd.ExecuteReader()
                        While reader.Read()
                            Dim id As String = reader("id_pemesanan").ToString()
                            Dim nama As String = reader("nama").ToString()
                            Dim telepon As String = reader("no_telepon").ToString()
                            Dim tanggal As String = Convert.ToDateTime(reader("tanggal")).ToString("dd/MM/yyyy")
                            ' Keeps the first five characters of the time value, so a time read as
                            ' "08:00:00" is shown as "08:00"; a value shorter than five characters
                            ' throws, and the Catch below reports it.
                            Dim jamMulai As String = reader("jam_mulai").ToString().Substring(0, 5)
                            Dim jamSelesai As String = reader("jam_selesai").ToString().Substring(0, 5)
                            Dim lapangan As String = "Lapangan " & reader("lapangan").ToString()
                            ' N0 groups thousands with no decimals under the current culture, so
                            ' 150000 is shown as "Rp. 150,000" with an en-US separator.
                            Dim totalHarga As String = "Rp. " & Convert.ToDecimal(reader("total_harga")).ToString("N0")
                            Dim status As String = reader("status").ToString()

                            dgvSewa.Rows.Add(id, nama, telepon, tanggal, jamMulai, jamSelesai, lapangan, totalHarga, status)
                        End While
                    End Using
                Catch ex As Exception
                    ' An error part-way through leaves the rows added before it in the grid.
                    MessageBox.Show("Gagal memuat data: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Runs for every cell, but only the Status column is restyled; status texts other than the two
    ''' exact matches keep the default style.
    ''' </summary>
    Private Sub dgvSewa_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs)
        If dgvSewa.Columns(e.ColumnIndex).Name = "Status" AndAlso e.Value IsNot Nothing Then
            Dim status As String = e.Value.ToString()

            If status = "Sudah Bayar" Then
                e.CellStyle.BackColor = Color.LightGreen
                e.CellStyle.ForeColor = Color.Black
            ElseIf status = "Belum Bayar" Then
                e.CellStyle.BackColor = Color.LightCoral
                e.CellStyle.ForeColor = Color.White
            End If
        End If
    End Sub

    Private Sub txtCari_TextChanged(sender As Object, e As EventArgs)
        ' Compared case-insensitively, and an empty filter matches every row because any string
        ' contains the empty string.
        Dim filter = txtCari.Text.ToLower()
        For Each row As DataGridViewRow In dgvSewa.Rows
            ' A null Nama cell is treated as empty text, so the row stays visible only while the
            ' filter is empty.
            Dim nama As String = (If(row.Cells("Nama").Value, "")).ToString().ToLower()
            row.Visible = nama.Contains(filter)
        Next
    End Sub

    Private Sub btnPrintStruk_Click(sender As Object, e As EventArgs)

        Using conn As New MySqlConnection(connString)
            ' Picks the single booking with the latest date for this user; if several share that
            ' date, the query does not decide which one is used.
            Dim query As String = "SELECT id_pemesanan, nama, no_telepon, tanggal, " &
                          "jam_mulai, jam_selesai, lapangan, total_harga " &
                          "FROM pemesanan WHERE id_user = @userId " &
                          "ORDER BY tanggal DESC LIMIT 1"

            Using cmd As New MySqlCommand(query, conn)
                cmd.Parameters.AddWithValue("@userId", LoggedInUserId)

                Try
                    conn.Open()
                    Using reader = cmd.ExecuteReader()
                        If reader.Read() Then
                            ' Buat dictionary untuk menyimpan data
                            Dim pemesanan As New Dictionary(Of String, String)
                            ' These keys are exactly the ones PrintStruk_PrintPage reads, and a
                            ' missing key there would throw when the page is drawn.
                            pemesanan.Add("tanggal", Convert.ToDateTime(reader("tanggal")).ToString("dd/MM/yyyy"))
                            pemesanan.Add("nama", reader("nama").ToString())
                            pemesanan.Add("no_telepon", reader("no_telepon").ToString())
                            pemesanan.Add("lapangan", "Lapangan " & reader("lapangan").ToString())
                            pemesanan.Add("jam_mulai", reader("jam_mulai").ToString().Substring(0, 5))
                            pemesanan.Add("jam_selesai", reader("jam_selesai").ToString().Substring(0, 5))
                            ' Kept as the raw database text; the print handler applies number
                            ' formatting later through FormatCurrency.
                            pemesanan.Add("total_harga", reader("total_harga").ToString())

                            ' Panggil fungsi print struk
                            CetakStruk(pemesanan)
                        Else
                            MessageBox.Show("Tidak ada pemesanan yang bisa dicetak.", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End Using
                Catch ex As Exception
                    MessageBox.Show("Gagal mengambil data pemesanan: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End Using
        End Using
    End Sub

    ' Fungsi untuk menyiapkan dan menampilkan pratinjau cetak
    Public Sub CetakStruk(pemesanan As Dictionary(Of String, String))
        ' Simpan data pemesanan untuk diakses oleh fungsi cetak
        selectedPemesanan = pemesanan

        ' Siapkan dokumen untuk pencetakan
        PrintStruk.DocumentName = "Struk Pemesanan"
        ' The preview dialog calls the document's page handler to draw, which is why
        ' selectedPemesanan is assigned before this.
        PrintPreviewDialog1.Document = PrintStruk

        ' Tampilkan pratinjau pencetakan
        PrintPreviewDialog1.ShowDialog()
    End Sub
    ' Fungsi utama yang dijalankan saat pencetakan dimulai
    Private Sub PrintStruk_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)
        ' Mendefinisikan font dan warna
        Dim titleFont As New Font("Arial", 16, FontStyle.Bold)
        ' All sizes are in the page's drawing units, and every vertical position is an offset from
        ' startY.
        Dim headerFont As New Font("Arial", 12, FontStyle.Bold)
        Dim subtitleFont As New Font("Arial", 10, FontStyle.Italic)
        Dim normalFont As New Font("Consolas", 10)
        Dim boldFont As New Font("Arial", 10, FontStyle.Bold)

        Dim brushBlack As New SolidBrush(Color.Black)
        Dim brushGray As New SolidBrush(Color.DimGray)
        Dim brushBlue As New SolidBrush(Color.FromArgb(0, 102, 204))

        ' Pen untuk garis dan border
        Dim penBorder As New Pen(Color.Black, 2)
        Dim penLight As New Pen(Color.LightGray, 1)

        ' Menentukan area cetak dan posisi tengah
        Dim pageWidth As Integer = e.PageBounds.Width
        ' With a Letter page 850 units wide, contentWidth is 750 and centerX is 425.
        Dim margin As Integer = 50 ' Margin kiri dan kanan
        Dim contentWidth As Integer = pageWidth - (margin * 2)
        ' The division gives a Double, and storing it in an Integer rounds it.
        Dim centerX As Integer = pageWidth / 2
        ' startY moves downward through the layout: 40, then 75 under the title, 105 for the first
        ' rule, 120 for the heading, and 150 for the first data row.
        Dim startY As Integer = 40

        ' PENDEKATAN STABIL: Gunakan konstanta, bukan variabel yang berubah-ubah
        Const itemSpacing As Integer = 25
        ' Gambar border keseluruhan
        e.Graphics.DrawRectangle(penBorder, margin, 30, contentWidth, 350)


        ' HEADER WITH LOGO AND BUSINESS INFO
        ' ===================================

        ' Gambar logo sederhana (bola kaki)
        e.Graphics.FillEllipse(brushBlack, margin + 15, startY, 30, 30)
        e.Graphics.DrawEllipse(Pens.White, margin + 20, startY + 5, 20, 20)
        e.Graphics.DrawLine(Pens.White, margin + 30, startY + 5, margin + 30, startY + 25)
        e.Graphics.DrawLine(Pens.White, margin + 20, startY + 15, margin + 40, startY + 15)

        ' Nama usaha dan alamat di sebelah logo
        e.Graphics.DrawString("SPORTIFY FUTSAL", titleFont, brushBlue, margin + 60, startY)
        ' Moves the address line below the 16-point title.
        startY += 35
        e.Graphics.DrawString("Jl. Sport Center No.1, Telp: 0812-3456-7890", subtitleFont, brushGray, margin + 60, startY)

        ' Gambar garis pemisah
        startY += 30
        e.Graphics.DrawLine(penLight, margin, startY, margin + contentWidth, startY)

        ' TITLE
        startY += 15
        ' The heading is shifted left by a fixed 60 units from the centre rather than by its
        ' measured width.
        e.Graphics.DrawString("BUKTI PEMESANAN", headerFont, brushBlack, centerX - 60, startY)

        ' MAIN CONTENT
        ' ===================================
        startY += 30
        ' Values start 120 units from the margin, leaving room for the icon and the label in front
        ' of them.
        Dim labelWidth As Integer = 120

        ' Tanggal - memberikan spasi antar baris
        DrawStrukRowImproved(e.Graphics, "📅", margin + 10, startY)
        e.Graphics.DrawString("Tanggal", normalFont, brushBlack, margin + 30, startY)
        e.Graphics.DrawString(": " & selectedPemesanan("tanggal"), normalFont, brushBlack, margin + labelWidth, startY)
        ' The five data rows sit at 150, 175, 200, 225 and 250, which puts the rule above the
        ' total at 275.
        startY += itemSpacing

        ' Nama
        DrawStrukRowImproved(e.Graphics, "👤", margin + 10, startY)
        e.Graphics.DrawString("Nama", normalFont, brushBlack, margin + 30, startY)
        e.Graphics.DrawString(": " & selectedPemesanan("nama"), normalFont, brushBlack, margin + labelWidth, startY)
        startY += itemSpacing

        ' No. Telepon
        DrawStrukRowImproved(e.Graphics, "📞", margin + 10, startY)
        e.Graphics.DrawString("No. Telp", normalFont, brushBlack, margin + 30, startY)
        ' This works out to margin + labelWidth, so the phone value lines up with the other
        ' values.
        e.Graphics.DrawString(": " & selectedPemesanan("no_telepon"), normalFont, brushBlack, margin + 30 + labelWidth - 30, startY)
        startY += itemSpacing

        ' Lapangan
        DrawStrukRowImproved(e.Graphics, "⚽", margin + 10, startY)
        e.Graphics.DrawString("Lapangan", normalFont, brushBlack, margin + 30, startY)
        e.Graphics.DrawString(": " & selectedPemesanan("lapangan"), normalFont, brushBlack, margin + labelWidth, startY)
        startY += itemSpacing

        ' Jam Sewa
        DrawStrukRowImproved(e.Graphics, "⏰", margin + 10, startY)
        e.Graphics.DrawString("Jam Sewa", normalFont, brushBlack, margin + 30, startY)
        e.Graphics.DrawString(": " & selectedPemesanan("jam_mulai") & " - " & selectedPemesanan("jam_selesai"), normalFont, brushBlack, margin + labelWidth, startY)
        startY += itemSpacing

        ' Garis pemisah untuk total
        e.Graphics.DrawLine(penLight, margin, startY, margin + contentWidth, startY)
        ' Leaves room below the rule, so the total row is drawn at 290.
        startY += 15

        ' Total Bayar (menggunakan warna biru) - diberikan jarak vertikal lebih
        DrawStrukRowImproved(e.Graphics, "💰", margin + 10, startY)
        e.Graphics.DrawString("Total Harga", normalFont, brushBlack, margin + 30, startY)
        e.Graphics.DrawString(": " & FormatCurrency(selectedPemesanan("total_harga")), normalFont, brushBlue, margin + labelWidth, startY)
        ' startY reaches 330, and the footer rule is drawn 10 above it at 320, between the total
        ' and the thank-you text.
        startY += 40 ' Menambah spasi setelah total harga

        ' FOOTER
        ' ===================================
        e.Graphics.DrawLine(penBorder, margin, startY - 10, margin + contentWidth, startY - 10)

        ' Thank you message
        e.Graphics.DrawString("TERIMA KASIH TELAH MEMESAN!", boldFont, brushBlack, centerX - 100, startY)
        ' The thank-you line is at 330 and the reminder at 350.
        startY += 20
        e.Graphics.DrawString("Tunjukkan struk ini saat akan bermain", subtitleFont, brushGray, centerX - 110, startY)

        ' Contoh: QR Code untuk validasi - ditempatkan di kanan bawah
        Dim qrSize As Integer = 60
        Dim qrX As Integer = margin + contentWidth - qrSize - 10
        ' The placeholder square spans 320 to 380 vertically, ending exactly at the bottom of the
        ' 350-high border drawn from y = 30.
        Dim qrY As Integer = startY - 30

        e.Graphics.DrawRectangle(penBorder, qrX, qrY, qrSize, qrSize)
        e.Graphics.DrawString("QR", normalFont, brushBlack, qrX + 25, qrY + 25)

        ' The fonts, brushes and pens made for this page are released with it
        For Each drawingObject As IDisposable In {titleFont, headerFont, subtitleFont, normalFont, boldFont, brushBlack, brushGray, brushBlue, penBorder, penLight}
            drawingObject.Dispose()
        Next
    End Sub

    ' Fungsi untuk menggambar baris data pada struk dengan teks yang sesuai posisi
    Private Sub DrawStrukRowImproved(graphics As Graphics, iconText As String, x As Integer, y As Integer)
        ' Teks ikon/simbol sebagai pengganti gambar (mendukung emoji)
        Using iconFont As New Font("Segoe UI Symbol", 12), iconBrush As New SolidBrush(Color.FromArgb(0, 102, 204))
            ' The 12-point icon is lifted 5 units so it sits level with the 10-point row text
            ' drawn at the same y.
            graphics.DrawString(iconText, iconFont, iconBrush, x, y - 5)
        End Using
    End Sub

    ' Fungsi untuk format mata uang
    Private Function FormatCurrency(value As String) As String
        ' A numeric string is formatted with grouped thousands and no decimals, e.g. "150000"
        ' becomes "150,000" with an en-US separator; any other text is returned unchanged.
        If IsNumeric(value) Then
            Return Format(CDec(value), "#,##0")
        Else
            Return value
        End If
    End Function
    ''' <summary>
    ''' The form gets the current user id, and the grid is reloaded only when the dialog returns OK,
    ''' so a cancelled dialog leaves the list as it was.
    ''' </summary>
    Private Sub btnTambahSewa_Click(sender As Object, e As EventArgs)
        ' Buka form TambahSewa
        Using tambahSewaForm As New DashboardForm.EditPemesananForm() With {.IdUser = LoggedInUserId}
            ' Jika form disewa berhasil disimpan (ada transaksi baru), refresh data grid view
            If tambahSewaForm.ShowDialog() = DialogResult.OK Then
                LoadJadwalPemesanan()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Goes through RefreshData, which only reloads the booking list.
    ''' </summary>
    Private Sub btnRefresh_Click(sender As Object, e As EventArgs)
        RefreshData()
    End Sub

    Private Sub RefreshData()
        ' Refresh data
        LoadJadwalPemesanan()
    End Sub

    ''' <summary>
    ''' Returns True only when a booking with this id belongs to the given user; it returns False
    ''' both for no match and for a database error, after showing the error.
    ''' </summary>
    Private Function CekPemesananId(id As String, userId As Integer) As Boolean
        Dim exists As Boolean

        Using conn As New MySqlConnection(connString)
            Dim query As String = "SELECT COUNT(*) FROM pemesanan WHERE id_pemesanan = @id AND user_id = @userId"
            Using cmd As New MySqlCommand(query, conn)
                cmd.Parameters.AddWithValue("@id", id)
                cmd.Parameters.AddWithValue("@userId", userId)

                Try
                    conn.Open()
                    ' As on load, any count above zero means a match.
                    exists = Convert.ToInt32(cmd.ExecuteScalar()) > 0
                Catch ex As Exception
                    MessageBox.Show("Gagal memverifikasi pemesanan: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    exists = False
                End Try
            End Using
        End Using

        Return exists
    End Function
End Class

End Namespace
