' Stand-in for the game's .NET script host API (namespace GTA): a plain flat in-memory world so that the script can run here. Not the game.
Namespace GTA

    Public Structure Vector3
        Public X As Single
        Public Y As Single
        Public Z As Single
        Friend Shared ReadOnly Rnd As New Random()
        Public Sub New(x As Single, y As Single, z As Single)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
        Public Shared Operator +(a As Vector3, b As Vector3) As Vector3
            Return New Vector3(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator
        Public Shared Operator -(a As Vector3, b As Vector3) As Vector3
            Return New Vector3(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator
        Public Shared Operator *(a As Vector3, s As Single) As Vector3
            Return New Vector3(a.X * s, a.Y * s, a.Z * s)
        End Operator
        Public Shared Operator *(s As Single, a As Vector3) As Vector3
            Return a * s
        End Operator
        Public Shared Operator /(a As Vector3, s As Single) As Vector3
            Return New Vector3(a.X / s, a.Y / s, a.Z / s)
        End Operator
        Public Shared Operator =(a As Vector3, b As Vector3) As Boolean
            Return a.X = b.X AndAlso a.Y = b.Y AndAlso a.Z = b.Z
        End Operator
        Public Shared Operator <>(a As Vector3, b As Vector3) As Boolean
            Return Not a = b
        End Operator
        Public Function Length() As Single
            Return CSng(Math.Sqrt(X * X + Y * Y + Z * Z))
        End Function
        Public Function DistanceTo(other As Vector3) As Single
            Return (other - Me).Length()
        End Function
        ''' <summary>Distance on the ground plane (X and Y only).</summary>
        Public Function DistanceTo2D(other As Vector3) As Single
            Return CSng(Math.Sqrt((other.X - X) ^ 2 + (other.Y - Y) ^ 2))
        End Function
        ''' <summary>A random point at this XY distance, same Z.</summary>
        Public Function Around(distance As Single) As Vector3
            Dim a As Double = Rnd.NextDouble() * 2 * Math.PI
            Return New Vector3(CSng(X + Math.Cos(a) * distance), CSng(Y + Math.Sin(a) * distance), Z)
        End Function
        ''' <summary>The point on the flat ground (Z = 0).</summary>
        Public Function ToGround() As Vector3
            ' The game instead looks up the ground height at X, Y.
            Return New Vector3(X, Y, 0)
        End Function
        ''' <summary>Unit vector; zero stays zero.</summary>
        Public Shared Function Normalize(v As Vector3) As Vector3
            Dim l As Single = v.Length()
            If l = 0 Then Return Zero
            Return v / l
        End Function
        Public Shared ReadOnly Zero As New Vector3(0, 0, 0)
        Public Shared ReadOnly WorldUp As New Vector3(0, 0, 1)
        Public Shared ReadOnly WorldDown As New Vector3(0, 0, -1)
        Public Shared ReadOnly WorldNorth As New Vector3(0, 1, 0)
        Public Shared ReadOnly RelativeFront As New Vector3(0, 1, 0)
        Public Shared ReadOnly RelativeRight As New Vector3(1, 0, 0)
        Public Overrides Function ToString() As String
            Return String.Format(CultureInfo.InvariantCulture, "({0:0.00}, {1:0.00}, {2:0.00})", X, Y, Z)
        End Function
    End Structure

    Public Structure Vector2
        Public X As Single
        Public Y As Single
        Public Sub New(x As Single, y As Single)
            Me.X = x : Me.Y = y
        End Sub
    End Structure

    ''' <summary>Angles in degrees; heading 0 is north (+Y) and grows counter-clockwise.</summary>
    Public Class Helper
        Public Shared Function DegreeToRadian(degree As Single) As Single
            Return CSng(degree * Math.PI / 180)
        End Function
        Public Shared Function RadianToDegree(radian As Single) As Single
            Return CSng(radian * 180 / Math.PI)
        End Function
        Public Shared Function HeadingToDirection(heading As Single) As Vector3
            Dim h As Double = DegreeToRadian(heading)
            Return New Vector3(CSng(-Math.Sin(h)), CSng(Math.Cos(h)), 0)
        End Function
        ''' <summary>atan2(-x, y) in degrees, in (-180, 180].</summary>
        Public Shared Function DirectionToHeading(dir As Vector3) As Single
            Dim h As Single = RadianToDegree(CSng(Math.Atan2(-dir.X, dir.Y)))
            If h <= -180 Then h += 360
            Return h
        End Function
        ''' <summary>(pitch, roll, heading) in degrees.</summary>
        Public Shared Function DirectionToRotation(dir As Vector3, roll As Single) As Vector3
            Dim pitch As Single = RadianToDegree(CSng(Math.Atan2(dir.Z, Math.Sqrt(dir.X * dir.X + dir.Y * dir.Y))))
            Return New Vector3(pitch, roll, DirectionToHeading(dir))
        End Function
    End Class

End Namespace
