' Test helpers: a stand-in drawing written for each test, the panel that the TELVADEX command
' opens on it, and message boxes closed and read as they open, so that no test waits on a window.
Imports System.IO
Imports System.Reflection
Imports Autodesk.AutoCAD.Interop

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Harness
    ' The drawing most tests run on: the polyline is handle 1, the point handle 2.
    Public ReadOnly Sample As String() = {"STYLE Standard", "LWPOLYLINE 0,0 100,0 100,50", "POINT 30,10"}

    Public Function OpenDrawing(ParamArray lines As String()) As AcadDocument
        Dim path = IO.Path.GetTempFileName()
        File.WriteAllLines(path, lines)
        ' A new AutoCAD session: the plug-in attaches to it afresh.
        TheApp.Close()
        Return AcadApplication.Start(path).ActiveDocument
    End Function

    ' Runs TELVADEX as the host does and gives the panel that it opened.
    Public Function OpenPanel(ParamArray lines As String()) As UCszelv
        OpenDrawing(lines)
        Assert.True(Host.RunCommand(GetType(UCszelv).Assembly, "TELVADEX"))
        Return Application.OpenForms.Cast(Of Form).Last().Controls.OfType(Of UCszelv).Single()
    End Function

    Public Function Find(uc As UCszelv, name As String) As Object
        Return uc.Controls.Find(name, True).Single()
    End Function

    ' Types the lines on the console, then presses the button.
    Public Sub Click(uc As UCszelv, button As String, ParamArray typed As String())
        Console.SetIn(New StringReader(String.Join(vbLf, typed) & vbLf))
        Find(uc, button).PerformClick()
    End Sub

    Public Sub CloseForms()
        For Each f In Application.OpenForms.Cast(Of Form).ToArray()
            f.Close()
        Next
    End Sub
End Module

Public Class MessageBoxes
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Private WithEvents Clock As New Timer With {.Interval = 20, .Enabled = True}

    Private Sub Clock_Tick(sender As Object, e As EventArgs) Handles Clock.Tick
        For Each f In Application.OpenForms.Cast(Of Form).ToArray()
            If f.GetType().Name = "MessageBoxForm" Then
                Texts.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clock.Dispose()
    End Sub
End Class
