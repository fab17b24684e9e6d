Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime

Public Class Commands

    ' AutoCAD runs this for the TELVADEX command: the panel opens in a modeless window.
    <CommandMethod("TELVADEX")>
    Public Sub ShowPanel()
        Dim panel As New UCszelv()
        Dim window As New Form With {.Text = "TelvaDex", .ClientSize = panel.Size}
        window.Controls.Add(panel)
        Application.ShowModelessDialog(window)
    End Sub

End Class
