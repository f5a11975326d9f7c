' Stand-in for AutoCAD's Autodesk.AutoCAD.Geometry: the plane is enough, Z stays 0.
Imports System.Globalization

Namespace Global.Autodesk.AutoCAD.Geometry
    Public Structure Point2d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public Shared ReadOnly Property Origin As Point2d
        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub
        Public Overrides Function ToString() As String
            Return String.Format(CultureInfo.InvariantCulture, "({0},{1})", X, Y)
        End Function
    End Structure

    Public Structure Point3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
        Public Overrides Function ToString() As String
            Return String.Format(CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z)
        End Function
    End Structure

    Public Structure Vector2d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub
        ''' <summary>The vector turned counter-clockwise by angle (radians).</summary>
        Public Function RotateBy(angle As Double) As Vector2d
            Return New Vector2d(X * Math.Cos(angle) - Y * Math.Sin(angle), X * Math.Sin(angle) + Y * Math.Cos(angle))
        End Function
    End Structure

    ''' <summary>A plane affine transform: x' = A x + B y + TX, y' = C x + D y + TY.</summary>
    Public Structure Matrix3d
        ''' <summary>
        ''' In this stub the six numbers hold only a plane transform, so Z never takes part;
        ''' AutoCAD's Matrix3d is a full 4x4 matrix over three dimensions.
        ''' </summary>
        Friend A, B, C, D, TX, TY As Double
        ''' <summary>Scale, then rotate, then move to position, as a block insert does.</summary>
        Friend Shared Function Placement(position As Point3d, rotation As Double, scale As Double) As Matrix3d
            Return New Matrix3d With {.A = scale * Math.Cos(rotation), .B = -scale * Math.Sin(rotation),
                .C = scale * Math.Sin(rotation), .D = scale * Math.Cos(rotation), .TX = position.X, .TY = position.Y}
        End Function
        Public Function Inverse() As Matrix3d
            Dim det As Double = A * D - B * C
            Dim r As New Matrix3d With {.A = D / det, .B = -B / det, .C = -C / det, .D = A / det}
            r.TX = -(r.A * TX + r.B * TY)
            r.TY = -(r.C * TX + r.D * TY)
            Return r
        End Function
        Public Shared Operator *(m As Matrix3d, n As Matrix3d) As Matrix3d
            Return New Matrix3d With {.A = m.A * n.A + m.B * n.C, .B = m.A * n.B + m.B * n.D,
                .C = m.C * n.A + m.D * n.C, .D = m.C * n.B + m.D * n.D,
                .TX = m.A * n.TX + m.B * n.TY + m.TX, .TY = m.C * n.TX + m.D * n.TY + m.TY}
        End Operator
        Friend Function Apply(p As Point3d) As Point3d
            Return New Point3d(A * p.X + B * p.Y + TX, C * p.X + D * p.Y + TY, 0)
        End Function
    End Structure

    Public Structure Extents3d
        Private minP, maxP As Point3d
        Public Sub New(min As Point3d, max As Point3d)
            minP = min
            maxP = max
        End Sub
        Public ReadOnly Property MinPoint As Point3d
            Get
                Return minP
            End Get
        End Property
        Public ReadOnly Property MaxPoint As Point3d
            Get
                Return maxP
            End Get
        End Property
        ''' <summary>
        ''' This stub sets Z to 0 in both corners, whereas AutoCAD's AddExtents keeps the smaller
        ''' and larger Z of the two boxes.
        ''' </summary>
        Public Sub AddExtents(other As Extents3d)
            minP = New Point3d(Math.Min(minP.X, other.minP.X), Math.Min(minP.Y, other.minP.Y), 0)
            maxP = New Point3d(Math.Max(maxP.X, other.maxP.X), Math.Max(maxP.Y, other.maxP.Y), 0)
        End Sub
    End Structure
End Namespace
