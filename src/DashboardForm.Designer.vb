Partial Class DashboardForm
    Inherits System.Windows.Forms.Form

    Private ReadOnly txtCari As Object
End Class
