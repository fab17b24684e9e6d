' Stand-in for AutoCAD: the points and vectors of Autodesk.AutoCAD.Geometry that TelvaDex reads.
Namespace Autodesk.AutoCAD.Geometry

    Public Structure Point3d
        Public ReadOnly X As Double
        Public ReadOnly Y As Double
        Public ReadOnly Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        ' The coordinates by index: 0 is X, 1 is Y, 2 is Z.
        Default Public ReadOnly Property Item(i As Integer) As Double
            Get
                Return {X, Y, Z}(i)
            End Get
        End Property
    End Structure

    Public Structure Vector3d
        Public ReadOnly X As Double
        Public ReadOnly Y As Double
        Public ReadOnly Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
    End Structure

End Namespace
