' A serializable 2D line value that keeps its two endpoints as four public doubles and can be
' built from AutoCAD lines, Line2d values, indexable point pairs, raw coordinates or a point plus
' an angle. It turns back into AutoCAD geometry (Line2d, Line3d or a new Line entity, all with Z =
' 0) and offers moves, extensions, rotations, projections, intersections and side tests. Move,
' Extension and RotationS change the value in place, while every Rotation overload and Clockwise
' return a new value. Because this is a structure, a mutating call on a copy, such as a value
' returned by a property, changes only that copy. The intersection, projection and slope-based
' parallel helpers treat the segment as an infinite line, while Contains and isIntersect respect
' its endpoints.
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices

<Serializable()> Public Structure X_LineD

    ''' <summary>
    ''' The Z coordinates of the entity's endpoints are dropped.
    ''' </summary>
    Sub New(ByVal L As Line)
        StartX = L.StartPoint.X : StartY = L.StartPoint.Y : EndX = L.EndPoint.X : EndY = L.EndPoint.Y
    End Sub

    Sub New(ByVal L As Geometry.Line2d)
        StartX = L.StartPoint.X : StartY = L.StartPoint.Y : EndX = L.EndPoint.X : EndY = L.EndPoint.Y
    End Sub

    ''' <summary>
    ''' The parameters are untyped, so indexing is late bound: anything whose items 0 and 1 hold X
    ''' and Y works, such as the Double() arrays the Rotation methods pass.
    ''' </summary>
    Sub New(ByVal pt1, ByVal pt2)
        StartX = pt1(0) : StartY = pt1(1) : EndX = pt2(0) : EndY = pt2(1)
    End Sub

    Sub New(ByVal nx1 As Double, ByVal ny1 As Double, ByVal nx2 As Double, ByVal ny2 As Double)
        StartX = nx1 : StartY = ny1 : EndX = nx2 : EndY = ny2
    End Sub

    ''' <summary>
    ''' A is in radians and the end point is placed 1000 units along it, so (0, 0, 0) gives the
    ''' segment (0,0)-(1000,0).
    ''' </summary>
    Sub New(ByVal pX As Double, ByVal pY As Double, ByVal A As Double)
        StartX = pX : StartY = pY : EndX = pX + 1000 * Math.Cos(A) : EndY = pY + 1000 * Math.Sin(A)
    End Sub

    ''' <summary>
    ''' Late-bound overload for any object exposing StartPoint and EndPoint values that can be
    ''' indexed with 0 and 1.
    ''' </summary>
    Sub New(ByVal L)
        Dim Ps = L.StartPoint
        Dim Pe = L.EndPoint
        StartX = Ps(0) : StartY = Ps(1) : EndX = Pe(0) : EndY = Pe(1)
    End Sub

    Sub New(ByVal Sp As Geometry.Point2d, ByVal Ep As Geometry.Point2d)
        StartX = Sp.X : StartY = Sp.Y : EndX = Ep.X : EndY = Ep.Y
    End Sub
#Region "Property"

    Public StartX, StartY As Double
    Public EndX, EndY As Double

    ''' <summary>
    ''' Each Get builds a new array, so writing into the returned array leaves the structure
    ''' unchanged. Set reads only elements 0 and 1.
    ''' </summary>
    Public Property SPoint() As Double()
        Get
            Return New Double() {StartX, StartY}
        End Get
        Set(ByVal value As Double())
            StartX = value(0) : StartY = value(1)
        End Set
    End Property

    Public Property EPoint() As Double()
        Get
            Return New Double() {EndX, EndY}
        End Get
        Set(ByVal value As Double())
            EndX = value(0) : EndY = value(1)
        End Set
    End Property

    Public Property StartPoint() As Geometry.Point2d
        Get
            Return New Geometry.Point2d(StartX, StartY)
        End Get
        Set(ByVal value As Geometry.Point2d)
            StartX = value.X : StartY = value.Y
        End Set
    End Property

    Public Property EndPoint() As Geometry.Point2d
        Get
            Return New Geometry.Point2d(EndX, EndY)
        End Get
        Set(ByVal value As Geometry.Point2d)
            EndX = value.X : EndY = value.Y
        End Set
    End Property

    ''' <summary>
    ''' Builds the same value as the Line2D property. Line2d is AutoCAD's unbounded line, so tests
    ''' made on it ignore the endpoints.
    ''' </summary>
    Public ReadOnly Property ToLine2D() As Geometry.Line2d
        Get
            Return New Geometry.Line2d(StartPoint, EndPoint)
        End Get
    End Property
#End Region


#Region "坐标移动"
    Public Sub Move(ByVal x As Double, ByVal y As Double)
        StartX += x : StartY += y : EndX += x : EndY += y
    End Sub
#End Region

#Region"线段延长"
    ''' <summary>
    ''' LStart moves the start toward the end and LEnd moves the end away from the start.
    ''' Extension(-2, 3) on (0,0)-(10,0) gives (-2,0)-(13,0).
    ''' </summary>
    Public Sub Extension(ByVal LStart As Double, ByVal LEnd As Double)
        ' Both endpoints shift along the segment's own direction, so the line keeps its angle and
        ' only its length changes.
        Dim A As Double = GetAngle()
        Dim Si, Co As Double
        Si = Math.Sin(A) : Co = Math.Cos(A)
        StartX += LStart * Co
        StartY += LStart * Si
        EndX += LEnd * Co
        EndY += LEnd * Si
    End Sub
#End Region

#Region "Length"
    Public ReadOnly Property Length() As Double
        Get
            ' The result is rounded to a whole number with .NET's default to-even rule, so a 3-4
            ' right triangle gives 5 and an exact length of 2.5 gives 2. PointLen inherits this
            ' rounding.
            Return Math.Round(Math.Sqrt(Math.Pow(StartX - EndX, 2) + Math.Pow(StartY - EndY, 2)), 0)
        End Get
    End Property
#End Region


#Region"AxisDominance"
    Public ReadOnly Property AxisDominance() As Integer
        Get
            ' The differences are narrowed to Single, so the comparison runs at single precision.
            ' The result is 1 for a mostly horizontal segment, -1 for a mostly vertical one, and 0
            ' at exactly 45 degrees or for a zero-length segment.
            Dim Lx As Single = Math.Abs(StartX - EndX)
            Dim Ly As Single = Math.Abs(StartY - EndY)
            If Lx > Ly Then
                Return 1
            ElseIf Lx < Ly Then
                Return -1
            Else
                Return 0
            End If
        End Get

    End Property

#End Region

#Region "Rotation90"
    ''' <summary>
    ''' Rotates both endpoints 90 degrees clockwise about pt. For example, with pt at (0,0), a start
    ''' at (1,0) gives dX1 = -1 and dY1 = 0, so the new start is (0,-1).
    ''' </summary>
    Public Function Rotation(ByVal pt As Double()) As X_LineD
        Dim dX1, dY1, dX2, dY2 As Double
        dX1 = pt(0) - StartX : dY1 = pt(1) - StartY
        dX2 = pt(0) - EndX : dY2 = pt(1) - EndY
        Dim Sp = New Double() {pt(0) - dY1, pt(1) + dX1}
        Dim Ep = New Double() {pt(0) - dY2, pt(1) + dX2}
        Return New X_LineD(Sp, Ep)
    End Function

    Public Function Rotation(ByVal pt As Geometry.Point2d) As X_LineD
        Return Rotation(New Double() {pt.X, pt.Y})
    End Function

    Public Function Rotation(ByVal pt As Geometry.Point3d) As X_LineD
        Return Rotation(New Double() {pt.X, pt.Y})
    End Function

    ''' <summary>
    ''' Rotates a quarter turn clockwise about the segment's midpoint.
    ''' </summary>
    Public Function Rotation() As X_LineD
        Return Rotation(Middle)
    End Function

    ''' <summary>
    ''' Rotates in place a quarter turn clockwise about the start point, which stays fixed. For
    ''' example, (0,0)-(1,0) becomes (0,0)-(0,-1).
    ''' </summary>
    Public Sub RotationS()
        Dim x, y As Double
        x = EndX - StartX : y = EndY - StartY
        EndX = StartX + y : EndY = StartY - x
    End Sub
#End Region

#Region"Rotation Angle"
    ''' <summary>
    ''' Applies the standard counterclockwise rotation by A radians about InPt and ignores InPt's Z.
    ''' </summary>
    Public Function Rotation(ByVal InPt As Geometry.Point3d, ByVal A As Double) As X_LineD
        Dim Si As Double = Math.Sin(A)
        Dim Co As Double = Math.Cos(A)
        Dim dX1, dY1, dX2, dY2 As Double
        dX1 = StartX - InPt.X : dY1 = StartY - InPt.Y
        dX2 = EndX - InPt.X : dY2 = EndY - InPt.Y
        Dim x1, y1, x2, y2 As Double
        x1 = dX1 * Co - dY1 * Si + InPt.X
        y1 = dX1 * Si + dY1 * Co + InPt.Y
        x2 = dX2 * Co - dY2 * Si + InPt.X
        y2 = dX2 * Si + dY2 * Co + InPt.Y
        Return New X_LineD(x1, y1, x2, y2)
    End Function
    ''' <summary>
    ''' Takes a precomputed sine and cosine so that a caller rotating many lines by one angle
    ''' computes them once. InPt is indexed late bound, like the array constructor.
    ''' </summary>
    Public Function Rotation(ByVal InPt As Object, ByVal Si As Double, ByVal Co As Double) As X_LineD
        Dim dX1, dY1, dX2, dY2 As Double
        dX1 = StartX - InPt(0) : dY1 = StartY - InPt(1)
        dX2 = EndX - InPt(0) : dY2 = EndY - InPt(1)
        Dim x1, y1, x2, y2 As Double
        x1 = dX1 * Co - dY1 * Si + InPt(0)
        y1 = dX1 * Si + dY1 * Co + InPt(1)
        x2 = dX2 * Co - dY2 * Si + InPt(0)
        y2 = dX2 * Si + dY2 * Co + InPt(1)
        Return New X_LineD(x1, y1, x2, y2)
    End Function
    ''' <summary>
    ''' Applies the transposed matrix, which rotates clockwise by the angle. With Si = 1 and Co = 0,
    ''' the point (1,0) about the origin goes to (0,-1).
    ''' </summary>
    Public Function Clockwise(ByVal InPt As Object, ByVal Si As Double, ByVal Co As Double) As X_LineD
        Dim dX1, dY1, dX2, dY2 As Double
        dX1 = StartX - InPt(0) : dY1 = StartY - InPt(1)
        dX2 = EndX - InPt(0) : dY2 = EndY - InPt(1)
        Dim x1, y1, x2, y2 As Double
        x1 = dX1 * Co + dY1 * Si + InPt(0)
        y1 = dY1 * Co - dX1 * Si + InPt(1)
        x2 = dX2 * Co + dY2 * Si + InPt(0)
        y2 = dY2 * Co - dX2 * Si + InPt(1)
        Return New X_LineD(x1, y1, x2, y2)
    End Function
    Public Function Rotation(ByVal InPt As Double(), ByVal A As Double) As X_LineD
        Return Rotation(New Geometry.Point3d(InPt(0), InPt(1), 0), A)
    End Function

#End Region

#Region "最大最小坐标点"
    Public ReadOnly Property Middle() As Double()

        Get

            Return New Double() {(EndX + StartX) / 2, (EndY + StartY) / 2}

        End Get

    End Property

    ''' <summary>
    ''' Returns the upper-right corner of the bounding box, which need not be an endpoint:
    ''' (0,5)-(3,1) gives (3,5). MinPoint mirrors this.
    ''' </summary>
    Public ReadOnly Property MaxPoint() As Double()
        Get
            Dim x1, y1 As Double
            x1 = Math.Max(StartX, EndX) : y1 = Math.Max(StartY, EndY)
            Return New Double() {x1, y1}
        End Get
    End Property

    Public ReadOnly Property MinPoint() As Double()
        Get
            Dim x1, y1 As Double
            x1 = System.Math.Min(StartX, EndX) : y1 = System.Math.Min(StartY, EndY)
            Return New Double() {x1, y1}
        End Get
    End Property
#End Region

#Region"斜率"
    Public ReadOnly Property Slope() As Double
        Get
            ' Vertical lines return 0, the same as horizontal ones, so callers must detect
            ' verticality first. The test here is exact, while IntersectPt and RecentlyPt compare
            ' X rounded to 2 decimals, so a line whose X values differ by under 0.005 counts as
            ' vertical there but gets a large finite slope here.
            If EndX = StartX Then Return 0 Else Return (EndY - StartY) / (EndX - StartX)
        End Get
    End Property
#End Region

#Region"To ."
    Public ReadOnly Property Line2D() As Geometry.Line2d
        Get
            Dim Sp As New Geometry.Point2d(StartX, StartY)
            Dim Ep As New Geometry.Point2d(EndX, EndY)
            Return New Geometry.Line2d(Sp, Ep)
        End Get
    End Property

    Public ReadOnly Property Line3D() As Geometry.Line3d
        Get

            Dim Sp As New Geometry.Point3d(StartX, StartY, 0)
            Dim Ep As New Geometry.Point3d(EndX, EndY, 0)
            Return New Geometry.Line3d(Sp, Ep)

        End Get
    End Property

    ''' <summary>
    ''' Each Get creates a new Line entity that belongs to no database, and the caller takes
    ''' ownership of it.
    ''' </summary>
    Public ReadOnly Property Line() As Line

        Get

            Dim Sp As New Geometry.Point3d(StartX, StartY, 0)
            Dim Ep As New Geometry.Point3d(EndX, EndY, 0)
            Return New Line(Sp, Ep)

        End Get

    End Property

#End Region

#Region "Is平行"

    Public Function isParallel(ByVal line As X_LineD) As Boolean

        ' A vertical line paired with a horizontal one would give two zero slopes, so that pair is
        ' rejected first, using coordinates rounded to 2 decimals. Two vertical lines still reach
        ' the slope test and compare equal.
        If (Math.Round(Me.EndX, 2) = Math.Round(Me.StartX, 2) And Math.Round(line.EndY, 2) = Math.Round(line.StartY, 2)) Or (Math.Round(Me.EndY, 2) = Math.Round(Me.StartY, 2) And Math.Round(line.EndX, 2) = Math.Round(line.StartX, 2)) Then Return False

        ' The slopes are compared exactly, with no tolerance.
        If Slope = line.Slope Then Return True Else Return False

    End Function

    Public Function isParallel(ByVal Lx As Line) As Boolean

        Dim LeA = ToLine2D

        Dim LeB = New X_LineD(Lx).ToLine2D

        ' Both tolerance values are set to 2, whereas isParallel2 uses the overload without a
        ' tolerance argument.
        Return LeA.IsParallelTo(LeB, New Geometry.Tolerance(2, 2))

    End Function
    Public Function isParallel2(ByVal Lx As Line) As Boolean
        Dim Le As Geometry.LinearEntity2d = ToLine2D
        Return Le.IsParallelTo(New X_LineD(Lx).ToLine2D)
    End Function
#End Region

#Region"Intersect Point"
    ''' <summary>
    ''' Intersects the two infinite lines. When both are vertical, the second branch is skipped and
    ''' y becomes line.StartY because the other slope reads as 0. When two sloped lines have equal
    ''' slopes, the division by zero yields Infinity or NaN as a Double instead of raising an error.
    ''' </summary>
    Public Function IntersectPt(ByVal line As X_LineD) As Double()
        Dim x1, y1 As Double
        x1 = 0 : y1 = 0


        If Math.Round(Me.StartX, 2) = Math.Round(Me.EndX, 2) Then                       '自身直线如果垂直
            x1 = Me.StartX
            y1 = line.Slope * (x1 - line.StartX) + line.StartY

        ElseIf Math.Round(line.StartX, 2) = Math.Round(line.EndX, 2) Then                    '对象直线垂直
            x1 = line.StartX
            y1 = Me.Slope * (x1 - Me.StartX) + Me.StartY

        Else                                                                       '两直线都是斜线
            ' Solves m1(x - x1) + y1 = m2(x - x2) + y2 for x. For example, self (0,0)-(1,1) with m
            ' = 1 and line (0,2)-(2,0) with m = -1 give x = 2 / 2 = 1 and then y = 1.
            x1 = (line.StartY - Me.StartY + Me.Slope * Me.StartX - line.Slope * line.StartX) / (Me.Slope - line.Slope)
            y1 = Me.Slope * (x1 - Me.StartX) + Me.StartY
        End If
        Return New Double() {x1, y1}
    End Function

    Public Function IntersectPt(ByVal line As Line) As Geometry.Point3d    ' 获取交点
        Dim Pt() As Double = IntersectPt(New X_LineD(line))
        Return New Geometry.Point3d(Pt(0), Pt(1), 0)
    End Function
#End Region

#Region "点与线的关系"
    Public Function CrossProduct(ByVal Pt As Double()) As Integer
        ' The sign shows the point's side relative to the direction from start to end. For
        ' (0,0)-(1,0), the point (0,1) gives C = -1 (left) and (0,-1) gives C = 1 (right). Only an
        ' exact zero counts as collinear.
        Dim C As Double = (Pt(0) - StartX) * (EndY - StartY) - (EndX - StartX) * (Pt(1) - StartY)
        If C < 0 Then Return -1
        If C > 0 Then Return 1
        Return 0
    End Function

    Public Function CrossProduct(ByVal Pt As Geometry.Point3d) As Integer
        Return CrossProduct(New Double() {Pt.X, Pt.Y})
    End Function

    Public Function Contains(ByVal Pt As Double()) As Boolean
        ' Checks only the bounding box, not collinearity, so isAbove combines this check with
        ' CrossProduct.
        If Pt(0) >= Math.Min(StartX, EndX) And Pt(0) <= Math.Max(StartX, EndX) And Pt(1) >= Math.Min(StartY, EndY) And Pt(1) <= Math.Max(StartY, EndY) Then Return True
        Return False
    End Function

    Public Function Contains(ByVal Pt As Geometry.Point3d) As Boolean
        Return Contains(New Double() {Pt.X, Pt.Y})
    End Function

    ''' <summary>
    ''' Returns 1 for a proper crossing, 2 or 3 for the touching cases tested below, and 0
    ''' otherwise. The branches run in order, so the first one that matches decides the result.
    ''' </summary>
    Public Function isIntersect(ByVal line As X_LineD) As Integer
        Dim A = CrossProduct(line.SPoint), B = CrossProduct(line.EPoint)
        Dim C = line.CrossProduct(SPoint), D = line.CrossProduct(EPoint)

        ' A proper crossing needs each segment's endpoints to lie strictly on opposite sides of
        ' the other segment. Any zero side value falls through to the touching checks.
        If (A > 0 And B < 0 Or A < 0 And B > 0) And (C > 0 And D < 0 Or C < 0 And D > 0) Then
            Return 1
        ElseIf A = 0 And Contains(line.SPoint) Then
            If B = 0 Then
                Return 3
            Else : Return 2
            End If

        ElseIf B = 0 And Contains(line.EPoint) Then
            If A = 0 Then
                Return 3
            Else : Return 2
            End If

        ElseIf C = 0 And Contains(SPoint) Then
            If D = 0 Then
                Return 3
            Else : Return 2
            End If

        ElseIf D = 0 And Contains(EPoint) Then
            If C = 0 Then
                Return 3
            Else : Return 2
            End If

        End If

        Return 0
    End Function
    ''' <summary>
    ''' Returns the foot of the perpendicular from pt to the infinite line. Vertical and horizontal
    ''' lines, judged at 2 decimals, are handled first so that Slope is not used where it reads 0.
    ''' </summary>
    Public Function RecentlyPt(ByVal pt As Double()) As Double()
        Dim x1, y1 As Double
        If Math.Round(StartX, 2) = Math.Round(EndX, 2) Then
            x1 = StartX : y1 = pt(1)
        ElseIf Math.Round(StartY, 2) = Math.Round(EndY, 2) Then
            x1 = pt(0) : y1 = StartY
        Else
            ' This is the projection formula for y = m(x - StartX) + StartY. For example, the line
            ' (0,0)-(2,2) and pt (2,0) give x = (0 + 0 + 2) / 2 = 1 and y = 1.
            x1 = (Slope * Slope * StartX + Slope * (pt(1) - StartY) + pt(0)) / (Slope * Slope + 1)
            y1 = Slope * (x1 - StartX) + StartY
        End If
        Return New Double() {x1, y1}
    End Function

    Public Function RecentlyPt(ByVal pt As Geometry.Point3d) As Geometry.Point3d
        Dim L As Double() = RecentlyPt(New Double() {pt.X, pt.Y})
        Return New Geometry.Point3d(L(0), L(1), 0)
    End Function

    Public Function RecentlyPt(ByVal pt As Geometry.Point2d) As Geometry.Point2d
        Dim L As Double() = RecentlyPt(New Double() {pt.X, pt.Y})
        Return New Geometry.Point2d(L(0), L(1))
    End Function

    ''' <summary>
    ''' Gives the perpendicular distance to the infinite line, rounded to a whole number by Length.
    ''' </summary>
    Public Function PointLen(ByVal pt As Geometry.Point3d) As Double
        Return New X_LineD(RecentlyPt(pt), pt).Length
    End Function

    Public Function isAbove(ByVal Pt As Double()) As Boolean
        ' With no tolerance, the point must be exactly collinear and also inside the bounding box.
        If CrossProduct(Pt) = 0 And Contains(Pt) Then Return True
        Return False
    End Function
#End Region

#Region"计算角度"
    Public Function GetAngle() As Double
        Return StartPoint.GetVectorTo(EndPoint).Angle
    End Function

    Public ReadOnly Property Angle As Double
        Get
            ' Returns the direction in [0, 2π) without calling AutoCAD. A zero-length segment
            ' falls into this branch and gets 3π/2.
            If StartX = EndX Then
                If StartY < EndY Then
                    Return Math.PI / 2
                Else
                    Return 3 * Math.PI / 2
                End If
            ElseIf StartY = EndY Then
                If StartX < EndX Then
                    Return 0
                Else
                    Return Math.PI
                End If
            Else
                ' The reference angle is taken from the absolute slope and then moved into the
                ' quadrant of the direction. For example, (0,0)-(-1,-1) gives π/4 + π = 5π/4.
                Dim A As Double = Math.Atan(Math.Abs(Slope))
                If EndX - StartX < 0 Then
                    If EndY - StartY < 0 Then
                        A = A + Math.PI
                    Else
                        A = Math.PI - A
                    End If
                ElseIf EndY - StartY < 0 Then
                    A = 2 * Math.PI - A
                End If
                Return A
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the direction vector, reversed when it points left or straight down, and sets n to
    ''' -1 when it was reversed and to 1 otherwise. For example, (0,0)-(-3,2) yields (3,-2) with n =
    ''' -1. A zero-length segment yields a zero vector with n = -1.
    ''' </summary>
    Public Function GetVec(ByRef n As Integer) As Geometry.Vector3d
        Dim v As New Geometry.Vector3d(EndX - StartX, EndY - StartY, 0)
        n = 1
        If v.X <= 0 And Not (v.X = 0 And v.Y > 0) Then
            If v.X < 0 And v.Y > 0 Then
                v = New Geometry.Vector3d(Math.Abs(v.X), -v.Y, v.Z)
            Else
                v = New Geometry.Vector3d(Math.Abs(v.X), Math.Abs(v.Y), v.Z)
            End If
            n = -1
        End If
        Return v
    End Function

#End Region

    ''' <summary>
    ''' Reflects pt across the infinite line as 2P - pt, where P is the foot of the perpendicular.
    ''' For example, the line (0,0)-(5,0) maps (1,3) to (1,-3).
    ''' </summary>
    Public Function MirrorPt(ByVal pt As Geometry.Point2d) As Geometry.Point2d
        Dim P = RecentlyPt(pt)
        Dim x, y As Double
        x = 2 * P.X - pt.X
        y = 2 * P.Y - pt.Y
        Return New Geometry.Point2d(x, y)

    End Function

    Public Function GetAngle(ByVal L As Line) As Double
        Dim X_1 As Double = EndX - StartX
        Dim Y_1 As Double = EndY - StartY
        Dim X_2 As Double = L.EndPoint.X - L.StartPoint.X
        Dim Y_2 As Double = L.EndPoint.Y - L.StartPoint.Y
        Dim A, B, C As Double

        ' The dot product divided by the product of the lengths is the cosine of the unsigned
        ' angle between the two directions, which runs from 0 to π, so opposite directions give π.
        A = X_1 * X_2 + Y_1 * Y_2
        B = Math.Sqrt(Math.Pow(X_1, 2) + Math.Pow(Y_1, 2))
        C = Math.Sqrt(Math.Pow(X_2, 2) + Math.Pow(Y_2, 2))
        B = B * C
        ' A zero-length segment on either side returns 0 instead of dividing by zero.
        If B = 0 Then Return 0
        ' The ratio is clamped to [-1, 1] because rounding can push it slightly past the range
        ' that Acos accepts.
        Return Math.Acos(Math.Max(-1.0, Math.Min(1.0, A / B)))

    End Function
End Structure
