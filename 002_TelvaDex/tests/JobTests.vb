Imports System.IO
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

' Each job as a user runs it: TELVADEX on a drawing, the panel's buttons, picks typed on the console.
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' Boxes starts a 20 ms timer that closes every message box it finds open and keeps its text,
    ''' so a test reads Boxes.Texts in order and never blocks on a dialog.
    ''' </summary>
    Private ReadOnly Boxes As New MessageBoxes()
    Private Const NoPolyline = "Please select one polyline !!!"

    ''' <summary>
    ''' xUnit calls Dispose after each test. Stopping the timer first means no tick fires while the
    ''' forms are being closed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Boxes.Dispose()
        CloseForms()
    End Sub

    ''' <summary>
    ''' The active document of the running application, which is the drawing that OpenDrawing last
    ''' started.
    ''' </summary>
    Private Shared Function Doc() As AcadDocument
        Return AcadApplication.Running.ActiveDocument
    End Function

    Private Shared Function Labels() As String()
        Return Doc().Entities.OfType(Of AcadText).Select(Function(t) t.TextString).ToArray()
    End Function

    ''' <summary>
    ''' Returns element 1 of the values array for the given application name, or Nothing when the
    ''' entity carries no xdata under that name.
    ''' </summary>
    Private Shared Function XData(e As AcadObject, Optional app As String = "TelmetorStation") As String
        Dim codes As Object = Nothing, values As Object = Nothing
        e.GetXData(app, codes, values)
        Return If(values Is Nothing, Nothing, CStr(values(1)))
    End Function

    ''' <summary>
    ''' The drawing's printed listing, searched for entity lines such as "CIRCLE 20,0,0 radius 0.5".
    ''' </summary>
    Private Shared Function Printed() As String
        Dim w As New StringWriter()
        Doc().Print(w)
        Return w.ToString()
    End Function

    ' The panel over the drawing, with its polyline (handle 1) selected and a tick length of 5.
    Private Shared Function Ready(ParamArray lines As String()) As UCszelv
        ' With no lines given, the test uses Sample. Typing "1" for Button2 selects handle 1, the
        ' polyline, and TextBox4 sets a tick length of 5.
        Dim uc = OpenPanel(If(lines.Length = 0, Sample, lines))
        Click(uc, "Button2", "1")
        Find(uc, "TextBox4").Text = "5"
        Return uc
    End Function

    <Fact>
    Public Sub SelectTakesOnePolylineOnly()
        ' Handle 2 is the point, and an empty line selects nothing. Each attempt gives the same
        ' message and leaves Label11 unchanged.
        Dim uc = OpenPanel(Sample)
        Click(uc, "Button2", "2")
        Click(uc, "Button2", "")
        Assert.Equal({NoPolyline, NoPolyline}, Boxes.Texts)
        Assert.Equal("Not selected", Find(uc, "Label11").Text)
        Click(uc, "Button2", "1")
        Assert.Equal("Selected", Find(uc, "Label11").Text)
        Assert.Equal("1", Find(uc, "Label12").Text)
    End Sub

    <Fact>
    Public Sub StartPointMarksTheFootAndReplacesTheOldMark()
        Dim uc = Ready()
        ' The pick 20,1 is 1 unit from its foot 20,0, which is within the 2-unit limit. The circle
        ' is drawn at the foot, not at the pick.
        Click(uc, "Button6", "20,1")
        Assert.Contains("CIRCLE 20,0,0 radius 0.5", Printed())
        Assert.Equal("20", Find(uc, "Label14").Text)
        Assert.Equal("Specified", Find(uc, "Label10").Text)
        ' 40,1 replaces the first circle. 50,5 lies 5 units from its foot, so it is refused and
        ' Label14 keeps 40.
        Click(uc, "Button6", "40,1")
        Click(uc, "Button6", "50,5")
        Assert.Equal({"Please specify the start point of stationing on polyline or near to polyline !!!"}, Boxes.Texts)
        Assert.Equal({40.0, 0, 0}, Doc().Entities.OfType(Of AcadCircle).Single().Center)
        Assert.Equal("40", Find(uc, "Label14").Text)
    End Sub

    <Fact>
    Public Sub VerticesGetTicksAndLabels()
        ' Button7 tags its lines "DalbeVel" and Button1 tags them "TelmetorStation". Without a
        ' start point the start tick is skipped, so there are three ticks: two vertices and the
        ' end.
        For Each button In {"Button1", "Button7"}
            Dim uc = Ready()
            Click(uc, button)
            Dim ticks = Doc().Entities.OfType(Of AcadLine).ToArray()
            Assert.Equal({New Double() {0, 0, 0}, New Double() {100, 0, 0}, New Double() {100, 50, 0}}, ticks.Select(Function(t) CType(t.StartPoint, Double())))
            Assert.All(ticks, Sub(t) Assert.Equal("1", XData(t, If(button = "Button1", "TelmetorStation", "DalbeVel"))))
            ' The end label is the full length: 100 along the first leg plus 50 up the second leg
            ' gives 150.
            Assert.Equal({"0+000.00", "0+100.00", "0+150.00"}, Labels())
            Assert.Equal("1;100.00;CENTER;0+100.00;100.00;0.00", XData(Doc().Entities.OfType(Of AcadText).ElementAt(1)))
            CloseForms()
        Next
    End Sub

    <Fact>
    Public Sub VerticesRecordTheStartTicksOwnDistance()
        For Each button In {"Button1", "Button7"}
            Dim uc = Ready()
            ' With the start at 20, the start tick's label reads 0+000.00 but its xdata records
            ' 20.00, the start's own distance along the polyline.
            Click(uc, "Button6", "20,0")
            Click(uc, button)
            Dim start = Doc().Entities.OfType(Of AcadText).Single(Function(t) t.TextString = "0+000.00")
            Assert.Equal("1;20.00;CENTER;0+000.00;20.00;0.00", XData(start))
            CloseForms()
        Next
    End Sub

    <Fact>
    Public Sub IntervalLabelsFromTheStartPointAndBack()
        Dim uc = Ready()
        Find(uc, "TextBox5").Text = "40"
        Click(uc, "Button4")
        ' From 0 the steps of 40 give 0, 40, 80 and 120, and the end at 150 is labelled too.
        Assert.Equal({"0+000.00", "0+040.00", "0+080.00", "0+120.00", "0+150.00"}, Labels())

        uc = Ready()
        Click(uc, "Button6", "20,0")
        Find(uc, "CheckBox4").Checked = True
        Find(uc, "TextBox5").Text = "40"
        Click(uc, "Button4")
        ' From a start at 20, the steps fall at 20, 60, 100 and 140 and are labelled relative to
        ' it. The end at 150 reads 130, and CheckBox4 adds the stretch back to 0 as -20.
        Assert.Equal({"0+000.00", "0+040.00", "0+080.00", "0+120.00", "0+130.00", "-0+020.00"}, Labels())
        Dim distances = Doc().Entities.OfType(Of AcadText).Select(Function(t) XData(t).Split(";"c)(1))
        Assert.Equal({"20.00", "60.00", "100.00", "140.00", "150.00", "0.00"}, distances)

        uc = Ready()
        ' An interval of 0 draws nothing and shows the polyline message.
        Find(uc, "TextBox5").Text = "0"
        Click(uc, "Button4")
        Assert.Equal({NoPolyline}, Boxes.Texts)
        Assert.Empty(Labels())
    End Sub

    <Fact>
    Public Sub PickedPointsUntilAnEmptyLine()
        Dim uc = Ready()
        ' Each typed point is labelled at its foot. The empty line ends the picking.
        Click(uc, "Button3", "30,10", "70,-5", "")
        Assert.Equal({"0+030.00", "0+070.00"}, Labels())
        Click(uc, "Button13")
        Assert.Empty(Boxes.Texts)
        Assert.NotNull(AcadApplication.Running.View)
    End Sub

    <Fact>
    Public Sub OffsetPointsRunTheTickToThePickOnItsSide()
        Dim uc = Ready()
        Find(uc, "CheckBox1").Checked = True
        ' With CheckBox1 on, each tick runs from the foot to the pick. A pick on the right side is
        ' recorded as RIGHT with a negative offset of -10.
        Click(uc, "Button8", "30,10", "30,-10", "")
        Dim tick = Doc().Entities.OfType(Of AcadLine).First()
        Assert.Equal({30.0, 0, 0}, tick.StartPoint)
        Assert.Equal({30.0, 10, 0}, tick.EndPoint)
        Assert.Equal({"0+030.00", "10.00", "0+030.00", "10.00"}, Labels())
        Dim texts = Doc().Entities.OfType(Of AcadText).ToArray()
        Assert.Equal("1;30.00;LEFT;0+030.00;30.00;10.00;10.00;Jelölt pont", XData(texts(0)))
        Assert.Equal("1", XData(texts(1)))
        Assert.Equal("1;30.00;RIGHT;0+030.00;30.00;-10.00;10.00;Jelölt pont", XData(texts(2)))

        ' Beyond the corner of a right turn: left of both legs, though the normal's angle is 0.
        uc = Ready("STYLE Standard", "LWPOLYLINE 0,0 100,0 100,-50")
        Find(uc, "CheckBox1").Checked = True
        ' The foot is the corner 100,0. The last number, 14.14, is the straight distance to
        ' 110,10: √(10²+10²).
        Click(uc, "Button8", "110,10", "")
        Assert.Equal("1;100.00;LEFT;0+100.00;110.00;10.00;14.14;Jelölt pont", XData(Doc().Entities.OfType(Of AcadText).First()))
    End Sub

    <Fact>
    Public Sub ObjectsAreLabelledAtTheirFeet()
        Dim uc = Ready("STYLE Standard", "LWPOLYLINE 0,0 100,0 100,50", "POINT 30,10", "LINE 10,20 40,20", "CIRCLE 50,-10 3",
                       "ARC 70,10 5 0 90", "3DPOLY 0,30,1 20,40,2", "INSERT TREE 60,15 Oak 12")
        ' Handle 1, the polyline itself, yields no label. Lines and arcs each get two labels, one
        ' per end.
        Click(uc, "Button9", "1 2 3 4 5 6 7")
        ' The split is capped at 8 parts, so the block's own fields stay joined after BLOCK.
        Dim found = Doc().Entities.OfType(Of AcadText).Select(Function(t) t.TextString & " " & XData(t).Split({";"c}, 8)(7))
        Assert.Equal({"0+030.00 POINT", "0+010.00 LINE", "0+040.00 LINE", "0+050.00 CIRCLE", "0+075.00 ARC", "0+070.00 ARC",
                      "0+020.00 3D POLYLINE", "0+060.00 BLOCK;TREE;Oak;12"}, found)

        uc = Ready("STYLE Standard", "LWPOLYLINE 0,0 100,0 100,-50", "POINT 110,10")
        Click(uc, "Button9", "2")
        Assert.Equal("1;100.00;LEFT;0+100.00;110.00;10.00;14.14;POINT", XData(Doc().Entities.OfType(Of AcadText).Single()))
    End Sub

    <Fact>
    Public Sub EraseRemovesThisPolylinesStations()
        Dim uc = Ready()
        Click(uc, "Button1")
        ' Only entities tied to this polyline are erased. The polyline and the point, handles 1
        ' and 2, remain.
        Click(uc, "Button10")
        Assert.Equal({"Station lines & labels erased !!!"}, Boxes.Texts)
        Assert.Equal({"1", "2"}, Doc().Entities.Select(Function(e) e.Handle))
    End Sub

    <Fact>
    Public Sub ReportListsEveryRecordByDistance()
        Dim uc = Ready("STYLE Standard", "LWPOLYLINE 0,0 100,0 100,50", "POINT 30,10", "INSERT TREE 60,15 Oak 12")
        Click(uc, "Button1")
        Click(uc, "Button9", "3 2")
        Click(uc, "Button11")
        Dim grid As DataGridView = Application.OpenForms.OfType(Of RiportStation).Single().Controls("DataGridView1")
        Dim rows = grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).
            Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value)))
        ' Rows are ordered by distance. Vertex stations read CENTER, while object rows carry their
        ' side, offset and type.
        Assert.Equal({"0+000.00|CENTER|0.00|0.00|||||", "0+030.00|LEFT|30.00|10.00|10.00|POINT|||",
                      "0+060.00|LEFT|60.00|15.00|15.00|BLOCK|TREE|Oak|12", "0+100.00|CENTER|100.00|0.00|||||",
                      "0+150.00|CENTER|100.00|50.00|||||"}, rows)
    End Sub

    <Fact>
    Public Sub ZoomShowsThePolylinesBoundingBox()
        Dim uc = Ready()
        Click(uc, "Button13")
        ' The view is set to the polyline's corners, 0,0 and 100,50.
        Assert.Equal({New Double() {0, 0, 0}, New Double() {100, 50, 0}}, AcadApplication.Running.View)
    End Sub

    <Fact>
    Public Sub TheAppAttachesOnlyToARunningAutoCAD()
        ' With no application running, Initialize fails. It succeeds after OpenDrawing starts one,
        ' and Close clears Acad.
        TheApp.Close()
        AcadApplication.Running = Nothing
        Assert.False(TheApp.Initialize())
        OpenDrawing(Sample)
        Assert.True(TheApp.Initialize())
        Assert.Same(AcadApplication.Running, TheApp.Acad)
        TheApp.Close()
        Assert.Null(TheApp.Acad)
    End Sub

    <Fact>
    Public Sub Per2PolyGivesFootDistanceParameterAndCurvature()
        OpenDrawing(Sample)
        ' For the pick 30,10 the foot is 30,0 at distance 30, and the fourth entry is the vertex
        ' 100,0. The call also shows the message "0-0".
        Dim r = New UCszelv().Per2Poly("1", New Point3d(30, 10, 0))
        Assert.Equal(New Point3d(30, 0, 0), r(0))
        Assert.Equal(30.0, r(1))
        Assert.Equal(1.0, r(2))
        Assert.Equal(New Point3d(100, 0, 0), r(3))
        Assert.Equal(New Vector3d(0, 0, 0), r(4))
        Assert.Equal({"0-0"}, Boxes.Texts)
    End Sub
End Class
