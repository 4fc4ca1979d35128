Partial Class DashboardForm
    Inherits System.Windows.Forms.Form

    Private txtCari As Object

    ' Form Controls
    Private btnAdd As Button
    Private btnBack As Button
    Private btnPrint As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    ' Initialize components
    Private Sub InitializeComponent()
        ' Form properties
        Me.Size = New Size(1000, 560)
        AddHandler Me.Load, AddressOf DashboardForm_Load

        ' Controls
        Dim searchLabel As New Label With {.Text = "Cari nama", .Location = New Point(20, 23), .Size = New Size(80, 20)}

        Dim searchBox As New TextBox With {.Name = "txtCari", .Location = New Point(100, 20), .Size = New Size(250, 20)}
        AddHandler searchBox.TextChanged, AddressOf txtCari_TextChanged
        txtCari = searchBox

        btnAdd = New Button With {.Name = "btnAdd", .Text = "Tambah", .Location = New Point(600, 16), .Size = New Size(110, 28)}
        AddHandler btnAdd.Click, AddressOf btnAdd_Click

        btnPrint = New Button With {.Name = "btnPrint", .Text = "Cetak Laporan", .Location = New Point(720, 16), .Size = New Size(120, 28)}
        AddHandler btnPrint.Click, AddressOf btnPrint_Click

        btnBack = New Button With {.Name = "btnBack", .Text = "Kembali", .Location = New Point(850, 16), .Size = New Size(110, 28)}
        AddHandler btnBack.Click, AddressOf btnBack_Click

        Dim grid As New DataGridView With {.Name = "dgvSewa", .Location = New Point(20, 60), .Size = New Size(940, 440), .ReadOnly = True}
        AddHandler grid.CellFormatting, AddressOf dgvSewa_CellFormatting
        AddHandler grid.CellContentClick, AddressOf dgvSewa_CellContentClick
        dgvSewa = grid

        Me.Controls.AddRange({searchLabel, searchBox, btnAdd, btnPrint, btnBack, grid})
    End Sub

    ' The booking form, used to add and to edit
    Partial Class EditPemesananForm
        Inherits Form

        ' Form Controls
        Private btnSave As Button
        Private btnBack As Button

        Public Sub New()
            InitializeComponent()
        End Sub

        ' Initialize components
        Private Sub InitializeComponent()
            ' Form properties
            Me.Text = "Pemesanan Lapangan"
            Me.Size = New Size(420, 420)
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            AddHandler Me.Load, AddressOf EditPemesananForm_Load

            ' Labels
            Dim captions As String() = {"Nama", "No Telepon", "Tanggal", "Jam Mulai", "Lama Sewa", "Lapangan", "Status", "Total Harga"}
            For i As Integer = 0 To captions.Length - 1
                Me.Controls.Add(New Label With {.Text = captions(i), .Location = New Point(20, 23 + i * 36), .Size = New Size(100, 20)})
            Next

            ' Controls
            txtNama = New TextBox With {.Name = "txtNama", .Location = New Point(130, 20), .Size = New Size(250, 20)}
            txtTelepon = New TextBox With {.Name = "txtTelepon", .Location = New Point(130, 56), .Size = New Size(250, 20)}
            dtpTanggal = New DateTimePicker With {.Name = "dtpTanggal", .Location = New Point(130, 92), .Size = New Size(250, 20)}
            dtpJamMulai = New DateTimePicker With {.Name = "dtpJamMulai", .Location = New Point(130, 128), .Size = New Size(250, 20), .Format = DateTimePickerFormat.Time, .ShowUpDown = True}

            Dim duration As New ComboBox With {.Name = "cbLamaSewa", .Location = New Point(130, 164), .Size = New Size(250, 20), .DropDownStyle = ComboBoxStyle.DropDownList}
            duration.Items.AddRange({"1 Jam 0 Menit", "2 Jam 0 Menit", "3 Jam 0 Menit"})
            AddHandler duration.SelectedIndexChanged, AddressOf cbLamaSewa_SelectedIndexChanged
            cbLamaSewa = duration

            Dim field As New ComboBox With {.Name = "cmbLapangan", .Location = New Point(130, 200), .Size = New Size(250, 20), .DropDownStyle = ComboBoxStyle.DropDownList}
            field.Items.AddRange({"Lapangan 1", "Lapangan 2", "Lapangan 3"})
            cmbLapangan = field

            Dim status As New ComboBox With {.Name = "cmbStatus", .Location = New Point(130, 236), .Size = New Size(250, 20), .DropDownStyle = ComboBoxStyle.DropDownList}
            status.Items.AddRange({"Belum Bayar", "Sudah Bayar"})
            cmbStatus = status

            txtTotalHarga = New TextBox With {.Name = "txtTotalHarga", .Location = New Point(130, 272), .Size = New Size(250, 20), .ReadOnly = True}

            btnSave = New Button With {.Name = "btnSave", .Text = "Simpan", .Location = New Point(130, 320), .Size = New Size(120, 30)}
            AddHandler btnSave.Click, AddressOf btnSave_Click

            btnBack = New Button With {.Name = "btnBack", .Text = "Kembali", .Location = New Point(260, 320), .Size = New Size(120, 30)}
            AddHandler btnBack.Click, AddressOf btnBack_Click

            Me.Controls.AddRange(New Control() {txtNama, txtTelepon, dtpTanggal, dtpJamMulai, cbLamaSewa, cmbLapangan, cmbStatus, txtTotalHarga, btnSave, btnBack})
        End Sub
    End Class

End Class
