' Stand-in for AutoCAD: the entities of the drawing, the model space and the text styles
' (Autodesk.AutoCAD.Interop.Common). Points are Double() of x, y, z; angles are radians.
Imports System.Globalization

Namespace Autodesk.AutoCAD.Interop.Common

    Public Enum AcSelect
        acSelectionSetAll = 5
    End Enum

    Public Enum AcAlignment
        acAlignmentLeft = 0
        acAlignmentTopCenter = 7
        acAlignmentMiddleLeft = 9
        acAlignmentMiddleRight = 11
        acAlignmentBottomCenter = 13
    End Enum

    Public MustInherit Class AcadObject
        Friend Document As AcadDocument
        Friend Erased As Boolean
        ' Per application: the group codes and values given to SetXData, the 1001 entry first.
        Friend ReadOnly XData As New Dictionary(Of String, List(Of KeyValuePair(Of Short, Object)))

        Public Property Handle As String
        Public MustOverride ReadOnly Property ObjectName As String
        Friend MustOverride ReadOnly Property DxfName As String
        Friend MustOverride Function Describe() As String

        ' Each 1001 code names the application that the values after it belong to.
        Public Sub SetXData(XDataType As Object, XDataValue As Object)
            Dim app As List(Of KeyValuePair(Of Short, Object)) = Nothing
            For i = 0 To XDataType.Length - 1
                If CShort(XDataType(i)) = 1001 Then
                    app = New List(Of KeyValuePair(Of Short, Object))
                    XData(CStr(XDataValue(i))) = app
                End If
                app.Add(New KeyValuePair(Of Short, Object)(CShort(XDataType(i)), XDataValue(i)))
            Next
        End Sub

        ' Gives Nothing for both where the application has no data here.
        Public Sub GetXData(AppName As String, ByRef XDataType As Object, ByRef XDataValue As Object)
            Dim app As List(Of KeyValuePair(Of Short, Object)) = Nothing
            If XData.TryGetValue(AppName, app) Then
                XDataType = app.Select(Function(p) p.Key).ToArray()
                XDataValue = app.Select(Function(p) p.Value).ToArray()
            Else
                XDataType = Nothing
                XDataValue = Nothing
            End If
        End Sub

        Public Sub Delete()
            If Erased Then Throw New InvalidOperationException("The object was erased")
            Document.Remove(Me)
        End Sub

        Friend Shared Function ToPoint(p As Object) As Double()
            Return New Double() {CDbl(p(0)), CDbl(p(1)), If(p.Length > 2, CDbl(p(2)), 0)}
        End Function

        Friend Shared Function Fmt(d As Double) As String
            Return Math.Round(d, 6).ToString("0.###", CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function Fmt(p As Double()) As String
            Return String.Join(",", p.Select(Function(d) Fmt(d)))
        End Function

        Friend Shared Function Rotated(p As Double(), basePoint As Double(), angle As Double) As Double()
            Dim dx = p(0) - basePoint(0), dy = p(1) - basePoint(1)
            Return New Double() {basePoint(0) + dx * Math.Cos(angle) - dy * Math.Sin(angle),
                                 basePoint(1) + dx * Math.Sin(angle) + dy * Math.Cos(angle), p(2)}
        End Function
    End Class

    Public Class AcadLine
        Inherits AcadObject

        Private startP, endP As Double()

        Friend Sub New(startPoint As Object, endPoint As Object)
            startP = ToPoint(startPoint)
            endP = ToPoint(endPoint)
        End Sub

        Public Property StartPoint As Object
            Get
                Return startP.Clone()
            End Get
            Set(value As Object)
                startP = ToPoint(value)
            End Set
        End Property

        Public Property EndPoint As Object
            Get
                Return endP.Clone()
            End Get
            Set(value As Object)
                endP = ToPoint(value)
            End Set
        End Property

        ' From start to end, counterclockwise from +X, in 0..2π.
        Public ReadOnly Property Angle As Double
            Get
                Dim a = Math.Atan2(endP(1) - startP(1), endP(0) - startP(0))
                Return If(a < 0, a + 2 * Math.PI, a)
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt((endP(0) - startP(0)) ^ 2 + (endP(1) - startP(1)) ^ 2 + (endP(2) - startP(2)) ^ 2)
            End Get
        End Property

        Public Sub Rotate(BasePoint As Object, RotationAngle As Double)
            startP = Rotated(startP, ToPoint(BasePoint), RotationAngle)
            endP = Rotated(endP, ToPoint(BasePoint), RotationAngle)
        End Sub

        Public Overrides ReadOnly Property ObjectName As String = "AcDbLine"
        Friend Overrides ReadOnly Property DxfName As String = "LINE"
        Friend Overrides Function Describe() As String
            Return Fmt(startP) & " to " & Fmt(endP)
        End Function
    End Class

    Public Class AcadLWPolyline
        Inherits AcadObject

        ' Flat x,y pairs.
        Friend ReadOnly Vertices As Double()

        Friend Sub New(vertices As Double())
            Me.Vertices = vertices
        End Sub

        Public ReadOnly Property Coordinates As Object
            Get
                Return Vertices.Clone()
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Dim sum As Double = 0
                For i = 0 To Vertices.Length - 4 Step 2
                    sum += Math.Sqrt((Vertices(i + 2) - Vertices(i)) ^ 2 + (Vertices(i + 3) - Vertices(i + 1)) ^ 2)
                Next
                Return sum
            End Get
        End Property

        ' The drawing file has straight segments only.
        Public Function GetBulge(Index As Integer) As Double
            ' The index is ignored and no range check is made; AutoCAD returns the bulge stored at
            ' that vertex.
            Return 0
        End Function

        Public Sub GetBoundingBox(ByRef MinPoint As Object, ByRef MaxPoint As Object)
            Dim xs = Enumerable.Range(0, Vertices.Length \ 2).Select(Function(i) Vertices(2 * i)).ToArray()
            Dim ys = Enumerable.Range(0, Vertices.Length \ 2).Select(Function(i) Vertices(2 * i + 1)).ToArray()
            MinPoint = New Double() {xs.Min(), ys.Min(), 0}
            MaxPoint = New Double() {xs.Max(), ys.Max(), 0}
        End Sub

        Public Overrides ReadOnly Property ObjectName As String = "AcDbPolyline"
        Friend Overrides ReadOnly Property DxfName As String = "LWPOLYLINE"
        Friend Overrides Function Describe() As String
            Return String.Join(" ", Enumerable.Range(0, Vertices.Length \ 2).Select(Function(i) Fmt(Vertices(2 * i)) & "," & Fmt(Vertices(2 * i + 1))))
        End Function
    End Class

    Public Class AcadText
        Inherits AcadObject

        Private position As Double()
        Private ReadOnly height As Double

        Public Property TextString As String
        Public Property Alignment As AcAlignment = AcAlignment.acAlignmentLeft
        Public Property Rotation As Double
        Public Property StyleName As String = "Standard"

        Friend Sub New(text As String, insertionPoint As Object, height As Double)
            TextString = text
            position = ToPoint(insertionPoint)
            Me.height = height
        End Sub

        Public Sub Move(FromPoint As Object, ToPoint As Object)
            Dim a = AcadObject.ToPoint(FromPoint), b = AcadObject.ToPoint(ToPoint)
            position = New Double() {position(0) + b(0) - a(0), position(1) + b(1) - a(1), position(2) + b(2) - a(2)}
        End Sub

        ' A copy under a new handle, extended data included.
        Public Function Copy() As Object
            Dim c = Document.Add(New AcadText(TextString, position, height) With {
                .Alignment = Alignment, .Rotation = Rotation, .StyleName = StyleName})
            For Each app In XData
                c.XData(app.Key) = New List(Of KeyValuePair(Of Short, Object))(app.Value)
            Next
            Return c
        End Function

        Public Overrides ReadOnly Property ObjectName As String = "AcDbText"
        Friend Overrides ReadOnly Property DxfName As String = "TEXT"
        Friend Overrides Function Describe() As String
            Return """" & TextString & """ at " & Fmt(position) & " height " & Fmt(height) & " rotation " & Fmt(Rotation * 180 / Math.PI) &
                   " deg " & Alignment.ToString().Replace("acAlignment", "") & " style " & StyleName
        End Function
    End Class

    Public Class AcadPoint
        Inherits AcadObject

        Private ReadOnly p As Double()

        Friend Sub New(point As Object)
            p = ToPoint(point)
        End Sub

        Public ReadOnly Property Coordinates As Object
            Get
                Return p.Clone()
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectName As String = "AcDbPoint"
        Friend Overrides ReadOnly Property DxfName As String = "POINT"
        Friend Overrides Function Describe() As String
            Return Fmt(p)
        End Function
    End Class

    Public Class AcadCircle
        Inherits AcadObject

        Private ReadOnly c As Double()
        Private ReadOnly radius As Double

        Friend Sub New(center As Object, radius As Double)
            c = ToPoint(center)
            Me.radius = radius
        End Sub

        Public ReadOnly Property Center As Object
            Get
                Return c.Clone()
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectName As String = "AcDbCircle"
        Friend Overrides ReadOnly Property DxfName As String = "CIRCLE"
        Friend Overrides Function Describe() As String
            Return Fmt(c) & " radius " & Fmt(radius)
        End Function
    End Class

    Public Class AcadArc
        Inherits AcadObject

        Private ReadOnly c As Double()
        Private ReadOnly radius, startAngle, endAngle As Double

        Friend Sub New(center As Object, radius As Double, startAngle As Double, endAngle As Double)
            c = ToPoint(center)
            Me.radius = radius
            Me.startAngle = startAngle
            Me.endAngle = endAngle
        End Sub

        Public ReadOnly Property StartPoint As Object
            Get
                Return New Double() {c(0) + radius * Math.Cos(startAngle), c(1) + radius * Math.Sin(startAngle), c(2)}
            End Get
        End Property

        Public ReadOnly Property EndPoint As Object
            Get
                Return New Double() {c(0) + radius * Math.Cos(endAngle), c(1) + radius * Math.Sin(endAngle), c(2)}
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectName As String = "AcDbArc"
        Friend Overrides ReadOnly Property DxfName As String = "ARC"
        Friend Overrides Function Describe() As String
            Return Fmt(c) & " radius " & Fmt(radius) & " from " & Fmt(startAngle * 180 / Math.PI) & " to " & Fmt(endAngle * 180 / Math.PI) & " deg"
        End Function
    End Class

    Public Class Acad3DPolyline
        Inherits AcadObject

        ' Flat x,y,z triples.
        Private ReadOnly vertices As Double()

        Friend Sub New(vertices As Double())
            Me.vertices = vertices
        End Sub

        Public ReadOnly Property Coordinates As Object
            Get
                Return vertices.Clone()
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectName As String = "AcDb3dPolyline"
        Friend Overrides ReadOnly Property DxfName As String = "POLYLINE"
        Friend Overrides Function Describe() As String
            Return String.Join(" ", Enumerable.Range(0, vertices.Length \ 3).Select(Function(i) Fmt(vertices.Skip(3 * i).Take(3).ToArray())))
        End Function
    End Class

    Public Class AcadBlockReference
        Inherits AcadObject

        Private ReadOnly p As Double()
        Private ReadOnly attributes As String()

        Public ReadOnly Property EffectiveName As String

        Friend Sub New(name As String, insertionPoint As Object, attributes As String())
            EffectiveName = name
            p = ToPoint(insertionPoint)
            Me.attributes = attributes
        End Sub

        Public ReadOnly Property InsertionPoint As Object
            Get
                Return p.Clone()
            End Get
        End Property

        Public ReadOnly Property HasAttributes As Boolean
            Get
                Return attributes.Length > 0
            End Get
        End Property

        Public Function GetAttributes() As Object
            ' The returned objects are detached copies that hold only the text, so setting
            ' TextString on them changes nothing in the drawing, whereas in AutoCAD it updates the
            ' attribute.
            Return attributes.Select(Function(a) New AcadAttributeReference With {.TextString = a}).ToArray()
        End Function

        Public Overrides ReadOnly Property ObjectName As String = "AcDbBlockReference"
        Friend Overrides ReadOnly Property DxfName As String = "INSERT"
        Friend Overrides Function Describe() As String
            Return EffectiveName & " at " & Fmt(p) & If(HasAttributes, " attributes " & String.Join(";", attributes), "")
        End Function
    End Class

    Public Class AcadAttributeReference
        Public Property TextString As String
    End Class

    Public Class AcadModelSpace
        Private ReadOnly doc As AcadDocument

        Friend Sub New(doc As AcadDocument)
            Me.doc = doc
        End Sub

        Public Function AddLine(StartPoint As Object, EndPoint As Object) As AcadLine
            Return doc.Add(New AcadLine(StartPoint, EndPoint))
        End Function

        Public Function AddText(TextString As String, InsertionPoint As Object, Height As Double) As AcadText
            Return doc.Add(New AcadText(TextString, InsertionPoint, Height))
        End Function

        Public Function AddCircle(Center As Object, Radius As Double) As AcadCircle
            Return doc.Add(New AcadCircle(Center, Radius))
        End Function

        Public Function AddPoint(Point As Object) As AcadPoint
            Return doc.Add(New AcadPoint(Point))
        End Function
    End Class

    Public Class AcadTextStyle
        Public Property Name As String
    End Class

    Public Class AcadTextStyles
        Private ReadOnly styles As New List(Of AcadTextStyle)

        Public ReadOnly Property Count As Integer
            Get
                Return styles.Count
            End Get
        End Property

        Public Function Item(Index As Object) As AcadTextStyle
            ' Only a numeric index works here, because CInt of a style name throws; AutoCAD's Item
            ' also accepts the style name.
            Return styles(CInt(Index))
        End Function

        Public Function Add(Name As String) As AcadTextStyle
            Dim s As New AcadTextStyle With {.Name = Name}
            styles.Add(s)
            Return s
        End Function
    End Class

End Namespace
