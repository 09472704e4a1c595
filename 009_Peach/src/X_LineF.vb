''' <summary>
''' 二维计算几何 线段
''' </summary>
<Serializable()> _
Public Structure X_LineF
    ''' <summary>
    ''' Start point (X1,Y1) and end point (X2,Y2); SPoint and EPoint read and write these same
    ''' fields.
    ''' </summary>
    Public X1, Y1 As Single
    Public X2, Y2 As Single


#Region "    初始化"
    Public Sub New(ByVal pt1 As System.Drawing.PointF, ByVal pt2 As System.Drawing.PointF)
        Initialize(pt1.X, pt1.Y, pt2.X, pt2.Y)
    End Sub


    Public Sub New(ByVal nX1 As Single, ByVal nY1 As Single, _
        ByVal nX2 As Single, ByVal nY2 As Single)

        Initialize(nX1, nY1, nX2, nY2)
    End Sub

    ''' <summary>
    ''' Both constructors funnel through this, so every field is assigned in one place.
    ''' </summary>
    Private Sub Initialize(ByVal nX1 As Single, ByVal nY1 As Single, _
        ByVal nX2 As Single, ByVal nY2 As Single)

        X1 = nX1
        Y1 = nY1
        X2 = nX2
        Y2 = nY2

    End Sub
#End Region

#Region "    属性"
    ''' <summary>
    ''' 起点
    ''' </summary>
    Public Property SPoint() As System.Drawing.PointF
        Get
            Return New System.Drawing.PointF(X1, Y1)
        End Get
        Set(ByVal value As System.Drawing.PointF)
            X1 = value.X
            Y1 = value.Y
        End Set
    End Property
    ''' <summary>
    ''' 终点
    ''' </summary>
    Public Property EPoint() As System.Drawing.PointF
        Get
            Return New System.Drawing.PointF(X2, Y2)
        End Get
        Set(ByVal value As System.Drawing.PointF)
            X2 = value.X
            Y2 = value.Y
        End Set
    End Property
#End Region


#Region "    函数"
    ''' <summary>
    ''' Shifts both endpoints by the same offset, which leaves length, slope and Angle unchanged.
    ''' </summary>
    Public Sub Move(ByVal x As Single, ByVal y As Single)
        X1 += x
        Y1 += y
        X2 += x
        Y2 += y
    End Sub
    ''' <summary>
    ''' 是否平行
    ''' </summary>
    ''' <param name="L">线段</param>
    Public Function isParallel(ByVal L As X_LineF) As Boolean
        ' Vertical lines are matched by equal X, horizontal ones by equal Y, and the rest by exact
        ' Slope equality: (0,0)-(2,1) and (5,5)-(9,7) both have slope 0.5, so they count as
        ' parallel.
        Dim b As Boolean = False
        If X1 = X2 Then
            If L.X1 = L.X2 Then
                b = True
            End If
        ElseIf Y1 = Y2 Then
            If L.Y1 = L.Y2 Then
                b = True
            End If
        Else
            If Me.Slope = L.Slope Then
                b = True
            End If
        End If
        Return b
    End Function
    ''' <summary>
    ''' 是否平行轴
    ''' </summary>
    ''' <returns>X坐标轴:1    Y坐标轴:-1    45度角斜线:0</returns>
    Public ReadOnly Property DominantAxis() As Integer
        Get
            ' Compares the horizontal and vertical spans: (0,0)-(10,3) gives 1, (0,0)-(3,10) gives
            ' -1, and equal spans, including a zero-length segment, give 0.
            Dim dx As Single
            Dim dy As Single
            dx = Math.Abs(X1 - X2)
            dy = Math.Abs(Y1 - Y2)
            If dx > dy Then
                Return 1
            ElseIf dx < dy Then
                Return -1
            Else
                Return 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' 中点
    ''' </summary>
    Public ReadOnly Property Middle() As System.Drawing.PointF
        Get
            Return New System.Drawing.PointF(X1 + (X2 - X1) / 2, Y1 + (Y2 - Y1) / 2)
        End Get
    End Property

    ''' <summary>
    ''' 最大XY点
    ''' </summary>
    Public ReadOnly Property MaxPoint() As System.Drawing.PointF
        Get
            Dim x As Single = Math.Max(X1, X2)
            Dim y As Single = Math.Max(Y1, Y2)
            Return New System.Drawing.PointF(x, y)
        End Get
    End Property
    ''' <summary>
    ''' 最小XY点
    ''' </summary>
    Public ReadOnly Property MinPoint() As System.Drawing.PointF
        Get
            Dim x As Single = Math.Min(X1, X2)
            Dim y As Single = Math.Min(Y1, Y2)
            Return New System.Drawing.PointF(x, y)
        End Get
    End Property
    ''' <summary>
    ''' 斜率
    ''' </summary>
    Public ReadOnly Property Slope() As Single
        Get
            Return (Y2 - Y1) / (X2 - X1)
        End Get
    End Property
    ''' <summary>
    ''' 点到线段两端连线 Z轴方向的向量 点积 (起点-终点-目标点)
    ''' </summary>
    ''' <returns>大于0表示点处于所围面积的左边, 小于0表示点处于右边</returns>
    Public Function CrossProduct(ByVal Pt As System.Drawing.PointF) As Single
        Dim S As Single
        ' Zero means the point is collinear with the segment; for (0,0)-(10,0) and point (5,2)
        ' this gives 5*0 - 10*2 = -20, and point (5,-2) gives 20.
        S = (Pt.X - X1) * (Y2 - Y1) - (X2 - X1) * (Pt.Y - Y1)
        Return S
    End Function
    ''' <summary>
    ''' 点是否在线段的外接矩形内
    ''' </summary>
    Public Function Contains(ByVal Pt As System.Drawing.PointF) As Boolean
        ' The bounding-box test is inclusive on all sides, so endpoints and points on the box
        ' edges count as contained.
        If (Pt.X >= Math.Min(X1, X2) And Pt.X <= Math.Max(X1, X2)) And (Pt.Y >= Math.Min(Y1, Y2) And Pt.Y <= Math.Max(Y1, Y2)) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 点是否在线段上
    ''' </summary>
    Public Function isAbove(ByVal Pt As System.Drawing.PointF) As Boolean
        ' Needs an exact zero cross product, so a point that is off the line only by rounding is
        ' not reported as on it.
        If Me.CrossProduct(Pt) = 0 And Me.Contains(Pt) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 线段是否相交
    ''' </summary>
    ''' <param name="line">线段</param>
    ''' <returns>0:不相交 1:(部分)相交 2:相交重合部分和另一部分有共用点</returns>
    Public Function isIntersect(ByVal line As X_LineF) As Integer
        Dim a, b, c, d As Single
        a = Me.CrossProduct(line.SPoint)    ' 线2点1与线1的叉积
        b = Me.CrossProduct(line.EPoint)    ' 线2点2与线1的叉积
        c = line.CrossProduct(Me.SPoint)    ' 点1与线2的叉积
        d = line.CrossProduct(Me.EPoint)    ' 点2与线2的叉积

        ' Proper crossing: each segment's endpoints give cross products of opposite sign against
        ' the other segment, e.g. (0,0)-(10,0) with (5,-5)-(5,5) gives a=50, b=-50, c=-50, d=50.
        If ((a > 0 And b < 0) Or (a < 0 And b > 0)) _
            And ((c > 0 And d < 0) Or (c < 0 And d > 0)) Then
            Return 1
        ElseIf (a = 0 And Me.Contains(line.SPoint)) Then
            If b = 0 Then
                Return 2
            Else
                Return 1
            End If
        ElseIf (b = 0 And Me.Contains(line.EPoint)) Then
            If a = 0 Then
                Return 2
            Else
                Return 1
            End If
        ElseIf (c = 0 And line.Contains(Me.SPoint)) Then
            If d = 0 Then
                Return 2
            Else
                Return 1
            End If
        ElseIf (d = 0 And line.Contains(Me.EPoint)) Then
            If c = 0 Then
                Return 2
            Else
                Return 1
            End If
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' 线段交点
    ''' </summary>
    ''' <param name="line">线段</param>
    Public Function IntersectPt(ByVal line As X_LineF) As System.Drawing.PointF
        ' Intersects the two infinite lines without checking that the point lies within either
        ' segment, so isIntersect is the check for that; a vertical line is handled by fixing X
        ' and using the other line's slope.
        Dim Point As New System.Drawing.PointF
        If Me.X1 = Me.X2 Then
            Point.X = Me.X1
            Point.Y = line.Slope * (Point.X - line.X1) + line.Y1
        ElseIf line.X1 = line.X2 Then
            Point.X = line.X1
            Point.Y = Me.Slope * (Point.X - Me.X1) + Me.Y1
        ElseIf Not line.X1 = line.X2 And Not Me.X1 = Me.X2 Then
            ' Solves m1(x-x1)+y1 = m2(x-x1')+y1' for x: (0,0)-(2,2) against (0,2)-(2,0) gives
            ' (2+0-0)/(1+1) = 1, then y = 1.
            Point.X = (line.Y1 - Me.Y1 + Me.Slope * Me.X1 - line.Slope * line.X1) / (Me.Slope - line.Slope)
            Point.Y = Me.Slope * (Point.X - Me.X1) + Me.Y1
        End If
        Return Point
    End Function
    ''' <summary>
    ''' 线段长度
    ''' </summary>
    Public Function GetLength() As Single
        ' Euclidean distance: (0,0)-(3,4) gives 5; the Double from Math.Sqrt is narrowed to
        ' Single.
        Return Math.Sqrt((Math.Abs(X1 - X2)) ^ 2 + (Math.Abs(Y1 - Y2)) ^ 2)
    End Function
    ''' <summary>
    ''' 离参考点最近的点
    ''' </summary>
    Public Function RecentlyPt(ByVal pt As System.Drawing.PointF) As System.Drawing.PointF
        Dim Px, Py As Single
        If Me.X1 = Me.X2 Then
            Px = Me.X1
            Py = pt.Y
        ElseIf Me.Y1 = Me.Y2 Then
            Px = pt.X
            Py = Me.Y1
        Else
            ' Foot of the perpendicular on the infinite line, not clamped to the segment: for
            ' (0,0)-(2,2) and point (2,0), Px = (0+0+2)/2 = 1 and Py = 1.
            Px = (Me.Slope ^ 2 * Me.X1 + Me.Slope * (pt.Y - Me.Y1) + pt.X) / (Me.Slope ^ 2 + 1)
            Py = Me.Slope * (Px - Me.X1) + Me.Y1
        End If
        Return New System.Drawing.PointF(Px, Py)
    End Function
    ''' <summary>
    ''' 与X轴的夹角
    ''' </summary>
    Public ReadOnly Property Angle() As Double
        Get
            Dim Ang As Single
            Dim tx, ty As Double
            tx = Math.Abs(X2 - X1)
            ' A vertical segment gets a tiny divisor so Atan approaches pi/2 instead of dividing
            ' by zero.
            If X2 = X1 Then tx = 0.00000001

            ty = Math.Atan(Math.Abs(Y2 - Y1) / tx)
            Ang = ty
            ' The first matching quadrant wins, so the result lies in [0, 2pi): (0,0)-(-1,1) gives
            ' pi - pi/4 = 3pi/4, and a leftward horizontal segment gives pi.
            If X2 >= X1 And Y2 >= Y1 Then
                Ang = ty
            ElseIf X2 <= X1 And Y2 >= Y1 Then
                Ang = Math.PI - ty
            ElseIf X2 <= X1 And Y2 <= Y1 Then
                Ang = Math.PI + ty
            ElseIf X2 >= X1 And Y2 <= Y1 Then
                Ang = 2 * Math.PI - ty
            End If
            Return Ang
        End Get
    End Property
#End Region

End Structure

''' <summary>
''' 二维计算几何 圆
''' </summary>
<Serializable()> _
Public Structure X_Circle
    ''' <summary>
    ''' Coefficients of the general form x^2 + y^2 + Dx + Ey + F = 0; centre (1,2) with radius 3
    ''' gives D=-2, E=-4, F=-4.
    ''' </summary>
    Public CoeffD As Double
    Public CoeffE As Double
    Public CoeffF As Double

    Public Sub New(ByVal Ox As Double, ByVal Oy As Double, ByVal r As Double)
        CoeffD = -2 * Ox
        CoeffE = -2 * Oy
        CoeffF = Ox ^ 2 + Oy ^ 2 - r ^ 2
    End Sub

    Public Function isAbove(ByVal X As Double, ByVal Y As Double) As Boolean
        ' Exact equality: (4,2) on that circle gives 16+4-8-8-4 = 0 and counts as on it, but any
        ' rounding residue does not.
        If (X ^ 2 + Y ^ 2 + CoeffD * X + CoeffE * Y + CoeffF) = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function isAbove(ByVal Pt As Double()) As Boolean
        Return isAbove(Pt(0), Pt(1))
    End Function
    Public Function isAbove(ByVal Pt As Autodesk.AutoCAD.Geometry.Point2d) As Boolean
        Return isAbove(Pt.X, Pt.Y)
    End Function
    ''' <summary>
    ''' Z is ignored; only X and Y are tested.
    ''' </summary>
    Public Function isAbove(ByVal Pt As Autodesk.AutoCAD.Geometry.Point3d) As Boolean
        Return isAbove(Pt.X, Pt.Y)
    End Function
End Structure

''' <summary>
''' 二维计算几何 线段组
''' </summary>
Public Structure X_LineS
    ''' <summary>
    ''' The edges of a closed polygon built from an ordered point list.
    ''' </summary>
    Public Segments As List(Of X_LineD)

    ''' <summary>
    ''' Consecutive points form edges, and a closing edge back to the first point is added only when
    ''' the last point differs from it: three points (0,0), (10,0), (10,10) give three edges.
    ''' </summary>
    Public Sub New(ByVal nPS As List(Of Double()))
        Segments = New List(Of X_LineD)
        If nPS.Count > 1 Then
            For i As Integer = 1 To nPS.Count - 1
                Segments.Add(New X_LineD(nPS(i - 1), nPS(i)))
            Next
        End If
        Dim end_p As Double() = nPS.Last
        If nPS(0)(0) <> end_p(0) Or nPS(0)(1) <> end_p(1) Then
            Segments.Add(New X_LineD(end_p, nPS(0)))
        End If
    End Sub
    Public Function Qiege(L As X_LineD) As List(Of Double())
        Dim pts As New List(Of Double())
        For i As Integer = 0 To Segments.Count - 1
            ' Points are collected in edge order for every edge where isIntersect reports 1 or 2.
            Dim bl As Integer = L.isIntersect(Segments(i))
            If bl = 1 Or bl = 2 Then
                pts.Add(L.IntersectPt(Segments(i)))
            End If
        Next
        Return pts
    End Function
    Public Function isAbove(ByVal Pt As Double()) As Boolean
        ' A horizontal reference through Pt; its length of 100 does not limit which edges count,
        ' because edges are chosen by the Y-range test below.
        Dim L As New X_LineD(Pt(0), Pt(1), Pt(0) + 100, Pt(1))
        Dim ps As IEnumerable(Of Double)


        Dim ps_x As New List(Of Double)
        For i As Integer = 0 To Segments.Count - 1
            ' Horizontal edges are skipped, and the half-open range [minY, maxY) lets a vertex
            ' shared by two edges be counted for only one of them.
            If Segments(i).StartY <> Segments(i).EndY Then
                If Pt(1) >= Math.Min(Segments(i).StartY, Segments(i).EndY) Then
                    If Pt(1) < Math.Max(Segments(i).StartY, Segments(i).EndY) Then
                        Dim b As Double() = L.IntersectPt(Segments(i))
                        ps_x.Add(b(0))
                    End If
                End If
            End If
        Next


        ' Repeated crossing X values are kept before the counts on each side are taken.
        ps = From p As Double In ps_x Order By p

        Dim c1, c2 As Integer
        c1 = ps.Sum(Function(U) If(U <= Pt(0), 1, 0))
        c2 = ps.Sum(Function(U) If(U > Pt(0), 1, 0))
        ' Both counts equal to 1 is inside, and either count even is outside: for the square
        ' (0,0)-(10,10), Pt (5,5) has crossings at X 0 and 10, so c1=1 and c2=1 (inside), while Pt
        ' (15,5) gives c1=2 (outside).
        If c1 = 1 And c2 = 1 Then
            Return True
        ElseIf c1 Mod 2 = 0 Or c2 Mod 2 = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
End Structure
