Public Class RiportStation
    Inherits System.Windows.Forms.Form

    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView

    ' The six columns that xdatariport fills from each label record, before its added block
    ' columns.
    Public Sub New()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        ' A report: it has no row for new entries.
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.Columns.Add("Station", "Station")
        Me.DataGridView1.Columns.Add("Side", "Side")
        Me.DataGridView1.Columns.Add("X", "X")
        Me.DataGridView1.Columns.Add("Y", "Y")
        Me.DataGridView1.Columns.Add("Offset", "Offset")
        Me.DataGridView1.Columns.Add("Object", "Object")
        Me.Controls.Add(Me.DataGridView1)
        Me.Name = "RiportStation"
        Me.Text = "Station report"
        Me.ClientSize = New System.Drawing.Size(640, 320)
    End Sub

End Class
