' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.Geometry): points, vectors and matrices
' with real arithmetic, only the members the add-in calls.
Namespace Autodesk.AutoCAD.Geometry
    Public Structure Point2d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double

        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public Shared Operator +(ByVal p As Point2d, ByVal v As Vector2d) As Point2d
            Return New Point2d(p.X + v.X, p.Y + v.Y)
        End Operator

        Public Shared Operator -(ByVal a As Point2d, ByVal b As Point2d) As Vector2d
            Return New Vector2d(a.X - b.X, a.Y - b.Y)
        End Operator

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1})", X, Y)
        End Function
    End Structure

    Public Structure Vector2d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double

        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public Shared Operator /(ByVal v As Vector2d, ByVal d As Double) As Vector2d
            Return New Vector2d(v.X / d, v.Y / d)
        End Operator
    End Structure

    Public Structure Point3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Shared ReadOnly Property Origin As Point3d
            Get
                Return New Point3d(0, 0, 0)
            End Get
        End Property

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Function DistanceTo(ByVal p As Point3d) As Double
            Return Math.Sqrt((X - p.X) ^ 2 + (Y - p.Y) ^ 2 + (Z - p.Z) ^ 2)
        End Function

        Public Function TransformBy(ByVal m As Matrix3d) As Point3d
            Return m.Apply(X, Y, Z, 1)
        End Function

        Public Shared Operator -(ByVal a As Point3d, ByVal b As Point3d) As Vector3d
            Return New Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator
    End Structure

    Public Structure Vector3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        ''' <summary>
        ''' Length, Normal and CrossProduct are Friend here, so code outside this assembly cannot
        ''' call them, unlike AutoCAD, whose Vector3d exposes Length and CrossProduct publicly and
        ''' names its unit-vector method GetNormal.
        ''' </summary>
        Friend ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(X * X + Y * Y + Z * Z)
            End Get
        End Property

        Friend Function Normal() As Vector3d
            Return New Vector3d(X / Length, Y / Length, Z / Length)
        End Function

        Friend Function CrossProduct(ByVal v As Vector3d) As Vector3d
            Return New Vector3d(Y * v.Z - Z * v.Y, Z * v.X - X * v.Z, X * v.Y - Y * v.X)
        End Function
    End Structure

    Public Structure Scale3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
    End Structure

    ''' <summary>
    ''' A 4x4 transform acting on column vectors: m(row, column).
    ''' </summary>
    Public Structure Matrix3d
        Private m As Double(,)

        Private Sub New(ByVal values As Double(,))
            m = values
        End Sub

        Private Shared Function Identity() As Double(,)
            Return New Double(3, 3) {{1, 0, 0, 0}, {0, 1, 0, 0}, {0, 0, 1, 0}, {0, 0, 0, 1}}
        End Function

        Private ReadOnly Property Values As Double(,)
            Get
                Return If(m, Identity())
            End Get
        End Property

        Friend Function Apply(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal w As Double) As Point3d
            Dim v = Values
            Dim r(2) As Double
            For i = 0 To 2
                r(i) = v(i, 0) * x + v(i, 1) * y + v(i, 2) * z + v(i, 3) * w
            Next
            Return New Point3d(r(0), r(1), r(2))
        End Function

        ''' <summary>
        ''' Maps the plane through the origin with this normal to world coordinates; its X axis is
        ''' chosen by the arbitrary axis rule.
        ''' </summary>
        Public Shared Function PlaneToWorld(ByVal normal As Vector3d) As Matrix3d
            Dim n = normal.Normal()
            Dim ax As Vector3d
            If Math.Abs(n.X) < 1 / 64 AndAlso Math.Abs(n.Y) < 1 / 64 Then
                ax = New Vector3d(0, 1, 0).CrossProduct(n).Normal()
            Else
                ax = New Vector3d(0, 0, 1).CrossProduct(n).Normal()
            End If
            Dim ay = n.CrossProduct(ax).Normal()
            Return New Matrix3d(New Double(3, 3) {{ax.X, ay.X, n.X, 0}, {ax.Y, ay.Y, n.Y, 0}, {ax.Z, ay.Z, n.Z, 0}, {0, 0, 0, 1}})
        End Function

        Public Shared Function Displacement(ByVal v As Vector3d) As Matrix3d
            Return New Matrix3d(New Double(3, 3) {{1, 0, 0, v.X}, {0, 1, 0, v.Y}, {0, 0, 1, v.Z}, {0, 0, 0, 1}})
        End Function

        ''' <summary>
        ''' Rotation by angle (radians, counter-clockwise looking down the axis) about the axis
        ''' through center.
        ''' </summary>
        Public Shared Function Rotation(ByVal angle As Double, ByVal axis As Vector3d, ByVal center As Point3d) As Matrix3d
            Dim u = axis.Normal()
            Dim c = Math.Cos(angle), s = Math.Sin(angle), t = 1 - c
            Dim r As New Matrix3d(New Double(3, 3) {
                {t * u.X * u.X + c, t * u.X * u.Y - s * u.Z, t * u.X * u.Z + s * u.Y, 0},
                {t * u.X * u.Y + s * u.Z, t * u.Y * u.Y + c, t * u.Y * u.Z - s * u.X, 0},
                {t * u.X * u.Z - s * u.Y, t * u.Y * u.Z + s * u.X, t * u.Z * u.Z + c, 0},
                {0, 0, 0, 1}})
            Return Displacement(center - Point3d.Origin) * r * Displacement(Point3d.Origin - center)
        End Function

        Public Shared Operator *(ByVal a As Matrix3d, ByVal b As Matrix3d) As Matrix3d
            Dim x = a.Values, y = b.Values
            Dim r(3, 3) As Double
            For i = 0 To 3
                For j = 0 To 3
                    For k = 0 To 3
                        r(i, j) += x(i, k) * y(k, j)
                    Next
                Next
            Next
            Return New Matrix3d(r)
        End Operator

        ''' <summary>
        ''' Gauss-Jordan elimination with partial pivoting; a singular matrix throws.
        ''' </summary>
        Public Function Inverse() As Matrix3d
            Dim a = CType(Values.Clone(), Double(,))
            Dim r = Identity()
            For col = 0 To 3
                Dim pivot = col
                For row = col + 1 To 3
                    If Math.Abs(a(row, col)) > Math.Abs(a(pivot, col)) Then pivot = row
                Next
                If a(pivot, col) = 0 Then Throw New Runtime.Exception("eNotInvertible")
                For k = 0 To 3
                    Dim swapA = a(col, k) : a(col, k) = a(pivot, k) : a(pivot, k) = swapA
                    Dim swapR = r(col, k) : r(col, k) = r(pivot, k) : r(pivot, k) = swapR
                Next
                Dim d = a(col, col)
                For k = 0 To 3
                    a(col, k) /= d
                    r(col, k) /= d
                Next
                For row = 0 To 3
                    If row <> col Then
                        Dim f = a(row, col)
                        For k = 0 To 3
                            a(row, k) -= f * a(col, k)
                            r(row, k) -= f * r(col, k)
                        Next
                    End If
                Next
            Next
            Return New Matrix3d(r)
        End Function
    End Structure
End Namespace
