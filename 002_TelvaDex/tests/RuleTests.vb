Imports System.IO
Imports Autodesk.AutoCAD.Geometry

Public Class RuleTests
    Private ReadOnly uc As New UCszelv()

    <Fact>
    Public Sub StationTextRoundsAndPads()
        ' Values are rounded to whole units and padded to three digits on each side of the plus.
        ' 2.5 gives 002, so a half rounds to even. A seven-digit value comes back with no plus
        ' sign.
        Assert.Equal("001+235", uc.szelvkonverttostring(1234.6))
        Assert.Equal("000+007", uc.szelvkonverttostring(7))
        Assert.Equal("000+002", uc.szelvkonverttostring(2.5))
        Assert.Equal("1234567", uc.szelvkonverttostring(1234567))
    End Sub

    <Fact>
    Public Sub CommasBecomePeriods()
        Assert.Equal("12.5", uc.STringVesszo("12,5"))
        ' An empty string passes through unchanged.
        Assert.Equal("", uc.STringVesszo(""))
    End Sub

    <Fact>
    Public Sub AngleOffsetAndDistanceHelpers()
        ' The angle runs from the first point to the second in 0..2π, so pointing straight down
        ' gives 3π/2. Two coincident points give 0.
        Assert.Equal(3 * Math.PI / 2, uc.vonalszogfromtwopoints(New Double() {0, 0}, New Double() {0, -1}), 9)
        Assert.Equal(0.0, uc.vonalszogfromtwopoints(New Double() {2, 2}, New Double() {2, 2}))
        ' Starting from (10,5), a distance of 2 at π/2 lands on (10,7), and the result's z is 0.
        Dim p As Double() = uc.pontvisszafromszogtavolsag(10, 5, 2, Math.PI / 2)
        Assert.Equal(10, p(0), 9)
        Assert.Equal(7, p(1), 9)
        Assert.Equal(0.0, p(2))
        ' Only x and y count: the z values 9 and 0 are ignored, leaving the 3-4-5 triangle.
        Assert.Equal(5.0, uc.tavketpont(New Double() {0, 0, 9}, New Double() {3, 4, 0}))
    End Sub

    <Fact>
    Public Sub StationOfAPointOnAFlatVertexList()
        Dim coords = New Double() {0, 0, 10, 0, 10, 10}
        ' The coordinates are flat x,y pairs. (10,4) lies 4 along the second leg, after a first
        ' leg of 10, so its station is 14. A point that is not on the line gives 0.
        Assert.Equal(14.0, uc.szelvszam(coords, New Double() {10, 4}))
        Assert.Equal(0.0, uc.szelvszam(coords, New Double() {50, 50}))
    End Sub

    <Fact>
    Public Sub RecordsSortAscendingByDistance()
        ' Each column is one record: row 0 holds the name and row 1 the distance as text. The sort
        ' is numeric, so "3.5" comes before "20" and "100", which a text sort would not do.
        Dim table(50, 2) As String
        table(0, 0) = "A" : table(1, 0) = "100"
        table(0, 1) = "B" : table(1, 1) = "20"
        table(0, 2) = "C" : table(1, 2) = "3.5"
        Dim sorted = uc.rendezesTOMB(table, 2)
        Assert.Equal({"C", "B", "A"}, {sorted(0, 0), sorted(0, 1), sorted(0, 2)})
        Assert.Equal("3.5", sorted(1, 0))
    End Sub

    <Fact>
    Public Sub BlockFileReadsColumnsByRow()
        Dim path = IO.Path.GetTempFileName()
        ' Each file line fills one column, with its ';'-separated fields going down the rows. The
        ' blank line leaves column 1 as Nothing but still uses up an index, so both bounds are 2.
        File.WriteAllLines(path, {"TREE;KIND;AGE", "", "POLE;ID;H"})
        Dim t = uc.adatokbeolvasaALT(path)
        Assert.Equal(2, t.GetUpperBound(0))
        Assert.Equal(2, t.GetUpperBound(1))
        Assert.Equal("AGE", t(2, 0))
        Assert.Equal("POLE", t(0, 2))
        Assert.Null(t(0, 1))
    End Sub

    <Fact>
    Public Sub ShortLineInBlockFileStopsWithMessage()
        Dim path = IO.Path.GetTempFileName()
        ' A line with fewer fields than the first shows the message once, and the fields read
        ' before that point are kept.
        File.WriteAllLines(path, {"TREE;KIND;AGE", "POLE;ID"})
        Using boxes As New MessageBoxes()
            Dim t = uc.adatokbeolvasaALT(path)
            Assert.Equal({"Hibás bementi file !!!"}, boxes.Texts)
            Assert.Equal("TREE", t(0, 0))
        End Using
    End Sub

    <Fact>
    Public Sub PolylineProjectionDistanceAndTangent()
        ' The assertions fit a polyline with handle 1 running from (0,0) to (100,0) to (100,50),
        ' 150 units long.
        OpenDrawing(Sample)
        Dim r = uc.polypont("1", New Point3d(30, 10, 0))
        Assert.Equal(New Point3d(30, 0, 0), r(0))
        Assert.Equal(30.0, r(1))

        ' The tangent is the raw segment vector, not a unit vector, so its length is 50.
        r = uc.polypont2("1", New Point3d(110, 20, 0))
        Assert.Equal(New Point3d(100, 20, 0), r(0))
        Assert.Equal(New Vector3d(0, 50, 0), r(1))
        Assert.Equal(120.0, r(2))

        ' At distance 40 the point is on the first segment, so the tangent is that whole segment,
        ' (100,0).
        r = uc.polybeoszt("1", 40)
        Assert.Equal(New Point3d(40, 0, 0), r(0))
        Assert.Equal(New Vector3d(100, 0, 0), r(1))
        ' Past the end GetPointAtDist throws and the slots stay empty.
        Assert.Null(uc.polybeoszt("1", 151)(0))

        ' At a vertex the tangent is that of the segment starting there.
        r = uc.polytorest("1", New Point3d(100, 0, 0))
        Assert.Equal(New Vector3d(0, 50, 0), r(1))
        Assert.Equal(100.0, r(2))
        ' At the last vertex there is no following segment, so the last segment's tangent is used
        ' and the distance equals the full length.
        r = uc.polytorest("1", New Point3d(100, 50, 0))
        Assert.Equal(New Vector3d(0, 50, 0), r(1))
        Assert.Equal(150.0, r(2))
    End Sub
End Class
