Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Class XLine2D
    ' Пара точек которая определяет отрезок
    Public X1 As Double
    Public Y1 As Double
    Public X2 As Double
    Public Y2 As Double
    ' Толщина
    Public Width As Integer

    ' Конструктор №1-------------------------------------------------------
    Public Sub New(ByVal P1 As Point2d, ByVal P2 As Point2d)
        X1 = P1.X : Y1 = P1.Y : X2 = P2.X : Y2 = P2.Y
    End Sub

    Public Sub New(ByVal P1 As Point3d, ByVal P2 As Point3d)
        ' Z is dropped. Width is left at 0 by every constructor.
        X1 = P1.X : Y1 = P1.Y : X2 = P2.X : Y2 = P2.Y
    End Sub

    Public Sub New(ByVal nX1 As Double, ByVal nY1 As Double, ByVal nX2 As Double, ByVal nY2 As Double)
        X1 = nX1 : Y1 = nY1 : X2 = nX2 : Y2 = nY2
    End Sub

    ' Точка начала | Конец | Центр
    Public Property StartPoint As Point2d
        Get
            Return New Point2d(X1, Y1)
        End Get
        Set(value As Point2d)
            X1 = value.X : Y1 = value.Y
        End Set
    End Property

    Public Property EndPoint As Point2d
        Get
            Return New Point2d(X2, Y2)
        End Get
        Set(value As Point2d)
            X2 = value.X : Y2 = value.Y
        End Set
    End Property

    Public ReadOnly Property Angle As Double
        Get
            Return StartPoint.GetVectorTo(EndPoint).Angle
        End Get
    End Property

    ' Возвращает угловой коэф. уравнения Y=KX+B прямой содержащей 
    ' данный отрезок
    Public ReadOnly Property Slope As Double
        Get
            ' A vertical segment divides by zero here, giving infinity, or NaN when both ends
            ' coincide.
            Return (Y2 - Y1) / (X2 - X1)
        End Get
    End Property
    ' Центральная точка отрезка
    Public ReadOnly Property Middle As Point2d
        Get
            Return New Point2d((X2 + X1) / 2, (Y2 + Y1) / 2)
        End Get
    End Property
    ' Длина отрезка
    Public ReadOnly Property Length As Double
        Get
            Return Math.Sqrt((X1 - X2) ^ 2 + (Y1 - Y2) ^ 2)
        End Get
    End Property
    ' Квадрат длины отрезка
    Public ReadOnly Property Length2 As Double
        Get
            Return (X1 - X2) ^ 2 + (Y1 - Y2) ^ 2
        End Get
    End Property

    Public ReadOnly Property Line As Line2d
        Get
            ' Line2d is an unbounded line, so distances and closest points below are measured
            ' to the full line, not clipped to the segment ends.
            Return New Line2d(StartPoint, EndPoint)
        End Get
    End Property

    Public Function IsParallelTo(ByVal L As XLine2D, ByVal wc As Double) As Boolean
        ' wc is the direction tolerance. The point tolerance of 0 plays no part in this check.
        Dim Tolerance As New Tolerance(wc, 0)
        IsParallelTo = Line.IsParallelTo(L.Line, Tolerance)
    End Function

    Public Function IsParallelTo(ByVal Text As DBText, ByVal wc As Double) As Boolean
        Dim Pos As Point3d = Text.Position
        Dim Po As New Point2d(Pos.X, Text.Position.Y)
        Dim Alpha As Double = Text.Rotation
        ' The length of 100 only fixes a direction. Rotation is in radians.
        Dim Pt As New Point2d(Po.X + 100 * Math.Cos(Alpha),
                              Po.Y + 100 * Math.Sin(Alpha))
        Return IsParallelTo(New XLine2D(Po, Pt), wc)
    End Function

    ' Возвращает минимальное расстояние от точки до отрезка
    Public Function GetDistanceTo(ByVal pt As Point2d) As Double
        Return Line.GetDistanceTo(pt)
    End Function

    Public Function GetDistanceTo(ByVal pt As Point3d) As Double
        Return Line.GetDistanceTo(New Point2d(pt.X, pt.Y))
    End Function

    ' Возвращает ближайшую к переданной точке 
    ' точку текущего отрезка
    Public Function GetClosestPointTo(ByVal pt As Point2d) As Point2d
        Return Line.GetClosestPointTo(pt).Point
    End Function
    ' Лежит ли точка на отрезке
    Public Function IsOn(ByVal pt As Point2d, Optional wc As Double = 0) As Boolean
        ' The cutoff of 1 drawing unit is fixed and ignores wc. wc only widens the bounding
        ' box in Contains.
        If GetDistanceTo(pt) > 1 Then
            Return False
        End If
        Return Contains(pt, wc)
    End Function
    ' Определяет, с какой стороны прямой, проходящей через отрезок, лежит точка
    Public Function CrossProduct(ByVal Pt As Point2d) As Integer

        ' Sign of the 2D cross product. For (0,0)-(1,0) and point (0,1): 0*0 - 1*1 = -1, so
        ' points to the left give -1.
        Dim CrossProd As Double = (Pt.X - X1) * (Y2 - Y1) - (X2 - X1) * (Pt.Y - Y1)
        If CrossProd < 0 Then
            Return -1
        ElseIf CrossProd > 0 Then
            Return 1
        End If
        Return 0
    End Function
    ' Проверка на принадлежность к стороне прямоугольника, который задавался этим отрезком
    Public Function Contains(ByVal Pt As Point2d, Optional ByVal wc As Double = 0) As Boolean
        ' This tests the axis-aligned bounding box of the segment. Only combined with a
        ' distance or collinearity test does it mean "on the segment".
        Return Pt.X >= Math.Min(X1, X2) - wc And Pt.X <= Math.Max(X1, X2) + wc And Pt.Y >= Math.Min(Y1, Y2) - wc And Pt.Y <= Math.Max(Y1, Y2) + wc
    End Function
    ' Проверка на перпендикулярность
    Public Function IsPerpendicularTo(ByVal L As XLine2D, ByVal wc As Double) As Boolean
        Dim tolerance As New Tolerance(wc, 0) ' задали достаточно малое, так как Лайн большие 
        IsPerpendicularTo = Line.IsPerpendicularTo(L.Line, tolerance)
    End Function
    ' Определяет пересечение или наложение отрезков
    ' Возвращает 0 - отрезки не пересекаются
    '			      1 - отрезки пересекаются
    '               2 - один из отрезков в другом
    '               3 - полное наложение, отрезки равны
    Public Function isIntersect(ByVal line As XLine2D) As Integer
        Dim c1 As Integer = CrossProduct(line.StartPoint)
        Dim c2 As Integer = CrossProduct(line.EndPoint)
        Dim c3 As Integer = line.CrossProduct(StartPoint)
        Dim c4 As Integer = line.CrossProduct(EndPoint)

        ' A strict crossing needs each segment's ends on opposite sides of the other. A
        ' touching end gives 0 and falls to the branches below.
        If ((c1 > 0 And c2 < 0) Or (c1 < 0 And c2 > 0)) And (((c3 > 0 And c4 < 0) Or (c3 < 0 And c4 > 0))) Then
            Return 1
        ElseIf c1 = 0 And c2 = 0 Then
            ' Both segments lie on the same infinite line
            Dim inThis As Boolean = Contains(line.StartPoint) And Contains(line.EndPoint)
            Dim inLine As Boolean = line.Contains(StartPoint) And line.Contains(EndPoint)
            If inThis And inLine Then
                Return 3
            ElseIf inThis Or inLine Then
                Return 2
            ElseIf Contains(line.StartPoint) Or Contains(line.EndPoint) Then
                Return 1
            End If
        ElseIf (c1 = 0 And Contains(line.StartPoint)) Or (c2 = 0 And Contains(line.EndPoint)) Or
               (c3 = 0 And line.Contains(StartPoint)) Or (c4 = 0 And line.Contains(EndPoint)) Then
            ' Vertex is on the other segment, so the segments touch
            Return 1
        End If

        Return 0
    End Function


    ' Проверяет есть ли проекция отрезков, то есть что-бы по крайней мере 
    ' две проекции точек данного лежали на data_line  и наоборот
    Public Function Projection(ByVal L As XLine2D) As Boolean
        Dim c As Integer

        ' Проведем проекции перпендикуляров из точек ОБОИХ отрезков на line
        ' и посчитаем количество попавших на line точек проекции.
        ' Если количество >=2 значит есть проекция
        Dim Pc_1 As Point2d = L.GetClosestPointTo(StartPoint)
        Dim Pc_2 As Point2d = L.GetClosestPointTo(EndPoint)

        If L.IsOn(Pc_1) Then
            c += 1
        End If
        If L.IsOn(Pc_2) Then
            c += 1
        End If

        ' Two hits from L already decide the result. Otherwise the count carries over, so one
        ' hit from each pass also gives True.
        If (c > 1) Then
            Return True
        End If

        Dim Pc_1_1 As Point2d = GetClosestPointTo(L.StartPoint)
        Dim Pc_2_2 As Point2d = GetClosestPointTo(L.EndPoint)

        If IsOn(Pc_1_1) Then
            c += 1
        End If
        If IsOn(Pc_2_2) Then
            c += 1
        End If

        Return (c > 1)
    End Function

    'находим параллельно сдвинутый в положительную сторону отрезок
    Public Function Positive() As XLine2D
        'этот метод находит значения для сдвига отрезка в положительную сторону
        Dim alpha As Double = Angle()
        Dim cos_ As Double = Math.Cos(alpha)
        Dim sin_ As Double = Math.Sin(alpha)
        Dim delta_X As Double = X2 - X1
        Dim delta_Y As Double = Y2 - Y1
        Dim x2_pos As Double = delta_X * cos_ + delta_Y * sin_ + X1
        ' x2_pos is the segment's length. For (0,0)-(3,4): cos 0.6, sin 0.8, 3*0.6 + 4*0.8 =
        ' 5, giving (0,0)-(5,0).
        Return New XLine2D(X1, Y1, x2_pos, Y1)
    End Function

    Public Function Positive(ByVal pt As Point2d) As Point2d
        'этот метод находит значения для сдвига отрезка в положительную сторону
        Dim alpha As Double = Angle()
        Dim cos_ As Double = Math.Cos(alpha)
        Dim sin_ As Double = Math.Sin(alpha)
        Dim delta_X As Double = pt.X - X1
        Dim delta_Y As Double = pt.Y - Y1
        Dim x2_pos As Double = delta_X * cos_ + delta_Y * sin_ + X1
        ' This rotates pt about the start point by minus Angle, into the frame where this
        ' segment lies along +X.
        Dim y2_pos As Double = -delta_X * sin_ + delta_Y * cos_ + Y1
        Positive = New Point2d(x2_pos, y2_pos)
    End Function
    ' Ищет точку пересечения отрезка и линии 
    Public Function IntersectPt(ByVal line As XLine2D) As Point2d
        Dim _x As Double = 0 : Dim _y As Double = 0

        ' Verticality is judged after rounding X to 2 decimals, so ends differing by under
        ' about 0.005 take the vertical branch and never read Slope.
        If Math.Round(X1, 2) = Math.Round(X2, 2) Then 'если первая линия вертикальная
            _x = X1
            _y = line.Slope * (_x - line.X1) + line.Y1
        ElseIf Math.Round(line.X1, 2) = Math.Round(line.X2, 2) Then 'если вторая линия вертикальная
            _x = line.X1
            _y = Slope * (_x - X1) + Y1
        Else 'если не одна из линий не вертикальная
            ' If both slopes are equal, the divisor is zero and the point is not finite.
            _x = (line.Y1 - Y1 + Slope * X1 - line.Slope * line.X1) / (Slope - line.Slope)
            _y = Slope * (_x - X1) + Y1
        End If
        Return New Point2d(_x, _y)
    End Function

    ' Ищет квадрат расстояния от pt до ближайшей точки на отрезке
    Public Function Plenght(ByVal pt As Point2d) As Double
        Dim ptClose As Point2d = GetClosestPointTo(pt)
        Dim _X As Double = pt.X - ptClose.X : Dim _Y As Double = pt.Y - ptClose.Y
        ' This is the squared distance to the closest point on the infinite line, so compare
        ' it with squared values such as Length2.
        Return (_X ^ 2 + _Y ^ 2)
    End Function

End Class
