' Stand-in of the CAD host's geometry API (Autodesk.AutoCAD.Geometry): only the members that the
' plug-in calls, computing for real.
Namespace Autodesk.AutoCAD.Geometry

    Public Structure Point2d
        Public ReadOnly X As Double
        Public ReadOnly Y As Double

        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public Overrides Function ToString() As String
            Return FormattableString.Invariant($"({X:0.####},{Y:0.####})")
        End Function
    End Structure

    Public Structure Point3d
        Public ReadOnly X As Double
        Public ReadOnly Y As Double
        Public ReadOnly Z As Double

        Public Shared ReadOnly Origin As New Point3d(0, 0, 0)

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Function DistanceTo(other As Point3d) As Double
            Return Math.Sqrt((other.X - X) ^ 2 + (other.Y - Y) ^ 2 + (other.Z - Z) ^ 2)
        End Function

        Public Function GetVectorTo(other As Point3d) As Vector3d
            Return New Vector3d(other.X - X, other.Y - Y, other.Z - Z)
        End Function

        ''' <summary>Only the default plane, the world XY plane, is known: X and Y are kept.</summary>
        Public Function Convert2d(plane As Plane) As Point2d
            Return New Point2d(X, Y)
        End Function

        Public Function TransformBy(m As Matrix3d) As Point3d
            Dim a = m.Elements
            Return New Point3d(a(0, 0) * X + a(0, 1) * Y + a(0, 2) * Z + a(0, 3),
                               a(1, 0) * X + a(1, 1) * Y + a(1, 2) * Z + a(1, 3),
                               a(2, 0) * X + a(2, 1) * Y + a(2, 2) * Z + a(2, 3))
        End Function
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

    ''' <summary>An affine transformation: rows of a 3 x 4 matrix (the rotation part and the translation).</summary>
    Public Structure Matrix3d
        Friend Elements(,) As Double

        ''' <summary>Rotation by angle (counterclockwise, radians) about the axis through center.</summary>
        Public Shared Function Rotation(angle As Double, axis As Vector3d, center As Point3d) As Matrix3d
            Dim length = Math.Sqrt(axis.X ^ 2 + axis.Y ^ 2 + axis.Z ^ 2)
            Dim x = axis.X / length, y = axis.Y / length, z = axis.Z / length
            Dim c = Math.Cos(angle), s = Math.Sin(angle), t = 1 - c
            Dim r(,) As Double = {{t * x * x + c, t * x * y - z * s, t * x * z + y * s, 0},
                                  {t * x * y + z * s, t * y * y + c, t * y * z - x * s, 0},
                                  {t * x * z - y * s, t * y * z + x * s, t * z * z + c, 0}}
            Dim centerXYZ() As Double = {center.X, center.Y, center.Z}
            For row = 0 To 2
                r(row, 3) = centerXYZ(row) - (r(row, 0) * center.X + r(row, 1) * center.Y + r(row, 2) * center.Z)
            Next
            Return New Matrix3d With {.Elements = r}
        End Function

        Public Shared Function Displacement(vector As Vector3d) As Matrix3d
            Return New Matrix3d With {.Elements = {{1, 0, 0, vector.X}, {0, 1, 0, vector.Y}, {0, 0, 1, vector.Z}}}
        End Function
    End Structure

    ''' <summary>A plane; the default one is the world XY plane, the only one known here.</summary>
    Public Class Plane
    End Class

    Public Class Point3dCollection
        Inherits List(Of Point3d)
    End Class

End Namespace
