Namespace Global.Miner
Partial Class Home
    Inherits Form

    ' Form Controls
    Private btnPrintStruk As Button
    Private btnTambahSewa As Button
    Private btnRefresh As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    ' Initialize components
    Private Sub InitializeComponent()
        ' Form properties
        Me.Text = "Home - Sewa Lapangan"
        Me.Size = New Size(900, 520)
        AddHandler Me.Load, AddressOf Home_Load

        ' Controls
        Dim searchLabel As New Label With {.Text = "Cari nama", .Location = New Point(20, 23), .Size = New Size(80, 20)}

        Dim searchBox As New TextBox With {.Name = "txtCari", .Location = New Point(100, 20), .Size = New Size(250, 20)}
        AddHandler searchBox.TextChanged, AddressOf txtCari_TextChanged
        txtCari = searchBox

        btnTambahSewa = New Button With {.Name = "btnTambahSewa", .Text = "Tambah Sewa", .Location = New Point(460, 16), .Size = New Size(130, 28)}
        AddHandler btnTambahSewa.Click, AddressOf btnTambahSewa_Click

        btnRefresh = New Button With {.Name = "btnRefresh", .Text = "Refresh", .Location = New Point(600, 16), .Size = New Size(120, 28)}
        AddHandler btnRefresh.Click, AddressOf btnRefresh_Click

        btnPrintStruk = New Button With {.Name = "btnPrintStruk", .Text = "Cetak Struk", .Location = New Point(730, 16), .Size = New Size(130, 28)}
        AddHandler btnPrintStruk.Click, AddressOf btnPrintStruk_Click

        Dim grid As New DataGridView With {.Name = "dgvSewa", .Location = New Point(20, 60), .Size = New Size(840, 400), .ReadOnly = True}
        AddHandler grid.CellFormatting, AddressOf dgvSewa_CellFormatting
        dgvSewa = grid

        Dim document As New System.Drawing.Printing.PrintDocument()
        AddHandler document.PrintPage, AddressOf PrintStruk_PrintPage
        PrintStruk = document

        PrintPreviewDialog1 = New PrintPreviewDialog()

        Me.Controls.AddRange({searchLabel, searchBox, btnTambahSewa, btnRefresh, btnPrintStruk, grid})
    End Sub

End Class
End Namespace
