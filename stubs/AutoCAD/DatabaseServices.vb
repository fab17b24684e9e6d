' Stand-in for AutoCAD: the managed database API (Autodesk.AutoCAD.DatabaseServices) over the same
' drawing that the COM-style objects show. Polylines are measured on straight segments.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead
    End Enum

    Public Structure Handle
        Public ReadOnly Value As Long

        Public Sub New(value As Long)
            Me.Value = value
        End Sub
    End Structure

    Public Structure ObjectId
        Friend ReadOnly Entity As AcadObject

        Friend Sub New(entity As AcadObject)
            Me.Entity = entity
        End Sub
    End Structure

    Public NotInheritable Class HostApplicationServices
        Public Shared ReadOnly Property WorkingDatabase As Database
            Get
                Return AcadApplication.Running.ActiveDocument.Database
            End Get
        End Property
    End Class

    Public Class Database
        Private ReadOnly doc As AcadDocument

        Friend Sub New(doc As AcadDocument)
            Me.doc = doc
        End Sub

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return New TransactionManager()
            End Get
        End Property

        ' Throws for a handle that is not in the drawing or was erased (createIfNotFound is not
        ' supported).
        Public Function GetObjectId(createIfNotFound As Boolean, objHandle As Handle, identifier As Integer) As ObjectId
            Return New ObjectId(doc.HandleToObject(objHandle.Value.ToString("X")))
        End Function
    End Class

    Public Class TransactionManager
        Public Function StartTransaction() As Transaction
            Return New Transaction()
        End Function
    End Class

    Public Class Transaction
        Implements IDisposable

        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            ' The stub throws InvalidOperationException, where AutoCAD throws its own runtime
            ' exception with the eWasErased status.
            If id.Entity Is Nothing OrElse id.Entity.Erased Then Throw New InvalidOperationException("eWasErased")
            If TypeOf id.Entity Is AcadLWPolyline Then Return New Polyline(DirectCast(id.Entity, AcadLWPolyline))
            ' Every entity other than a lightweight polyline comes back as a bare DBObject, not as
            ' its own managed type as in AutoCAD.
            Return New DBObject()
        End Function

        ''' <summary>
        ''' Abort and Dispose do nothing here; in AutoCAD, aborting or disposing an uncommitted
        ''' transaction rolls back the changes made in it.
        ''' </summary>
        Public Sub Abort()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class DBObject
    End Class

    ' The managed view of a lightweight polyline: it reads the entity's vertices each time, so both
    ' APIs see one entity. The parameter at a point is the vertex index plus the fraction along its
    ' segment.
    Public Class Polyline
        Inherits DBObject

        Private Const Tolerance As Double = 0.000000001
        Private ReadOnly entity As AcadLWPolyline

        Friend Sub New(entity As AcadLWPolyline)
            Me.entity = entity
        End Sub

        Private ReadOnly Property Segments As Integer
            Get
                Return entity.Vertices.Length \ 2 - 1
            End Get
        End Property

        Private Function Vertex(i As Integer) As Double()
            Return New Double() {entity.Vertices(2 * i), entity.Vertices(2 * i + 1)}
        End Function

        Private Function SegmentLength(i As Integer) As Double
            Dim a = Vertex(i), b = Vertex(i + 1)
            Return Math.Sqrt((b(0) - a(0)) ^ 2 + (b(1) - a(1)) ^ 2)
        End Function

        ' The fraction (0..1) of segment i nearest to the point.
        Private Function Fraction(i As Integer, p As Point3d) As Double
            Dim a = Vertex(i), b = Vertex(i + 1)
            Dim dx = b(0) - a(0), dy = b(1) - a(1)
            Dim len2 = dx * dx + dy * dy
            If len2 = 0 Then Return 0
            Return Math.Max(0, Math.Min(1, ((p.X - a(0)) * dx + (p.Y - a(1)) * dy) / len2))
        End Function

        Private Function PointAt(i As Integer, t As Double) As Point3d
            Dim a = Vertex(i), b = Vertex(i + 1)
            Return New Point3d(a(0) + t * (b(0) - a(0)), a(1) + t * (b(1) - a(1)), 0)
        End Function

        Private Shared Function Distance(p As Point3d, q As Point3d) As Double
            Return Math.Sqrt((p.X - q.X) ^ 2 + (p.Y - q.Y) ^ 2)
        End Function

        Public Function GetClosestPointTo(givenPoint As Point3d, extend As Boolean) As Point3d
            ' The extend argument is ignored here, whereas AutoCAD with extend true may project
            ' onto the curve's extension past its ends.
            Dim best = PointAt(0, 0)
            For i = 0 To Segments - 1
                Dim q = PointAt(i, Fraction(i, givenPoint))
                If Distance(q, givenPoint) < Distance(best, givenPoint) Then best = q
            Next
            Return best
        End Function

        ' Throws where the point is not on the polyline.
        Public Function GetParameterAtPoint(point As Point3d) As Double
            For i = 0 To Segments - 1
                Dim t = Fraction(i, point)
                If Distance(PointAt(i, t), point) <= Tolerance * Math.Max(1, SegmentLength(i)) Then
                    If 1 - t < Tolerance Then t = 1
                    Return i + t
                End If
            Next
            Throw New ArgumentException("eInvalidInput: the point is not on the polyline")
        End Function

        Public Function GetDistAtPoint(point As Point3d) As Double
            Dim param = GetParameterAtPoint(point)
            Dim i = CInt(Math.Floor(param))
            Dim dist As Double = 0
            For k = 0 To Math.Min(i, Segments) - 1
                dist += SegmentLength(k)
            Next
            If i < Segments Then dist += (param - i) * SegmentLength(i)
            Return dist
        End Function

        ' Throws outside 0..Length.
        Public Function GetPointAtDist(dist As Double) As Point3d
            If dist < -Tolerance OrElse dist > entity.Length + Tolerance Then
                Throw New ArgumentException("eInvalidInput: the distance is off the polyline")
            End If
            Dim rest = dist
            For i = 0 To Segments - 1
                Dim len = SegmentLength(i)
                If rest <= len OrElse i = Segments - 1 Then Return PointAt(i, If(len = 0, 0, Math.Min(1, Math.Max(0, rest / len))))
                rest -= len
            Next
            Return PointAt(0, 0)
        End Function

        ' The vector of the segment that starts at the parameter (at the end, of the last segment).
        Public Function GetFirstDerivative(param As Double) As Vector3d
            Dim i = Math.Max(0, Math.Min(Segments - 1, CInt(Math.Floor(param + Tolerance))))
            Dim a = Vertex(i), b = Vertex(i + 1)
            Return New Vector3d(b(0) - a(0), b(1) - a(1), 0)
        End Function

        ' Straight segments have no curvature.
        Public Function GetSecondDerivative(param As Double) As Vector3d
            Return New Vector3d(0, 0, 0)
        End Function
    End Class

End Namespace
