' Defines two shapes for plain lines. J_Line is a single segment stored as four coordinates, and
' J_LineS is a polyline kept as paired X and Y vertex lists plus a list of X_Line children. Each
' writes its data as an XML element and has a matching constructor that reads it back. Each also
' draws itself onto a Graphics, moves by shifting its coordinates after the base Move, and builds
' an AutoCAD Lisp pline command with optional colour and layer changes. J_Line's SPoint, EPoint,
' Length, Middle and bounds are computed from the four coordinates on every read, so they never go
' stale.
Imports CadApplication.CADDraw
Imports System.Drawing.Drawing2D
Imports System.Xml
<Serializable()>
Partial Public Class J_Line
    Inherits BaseShape
    Public ReadOnly Property XMLstring As String
        Get
            ' Attributes are written in the order the XML constructor reads them by index: start
            ' X, start Y, end X, end Y.
            Return "<Line StartX=""" & Me.SPoint.X & """ StartY=""" & Me.SPoint.Y & """ EndX=""" & Me.EPoint.X & """ EndY=""" & Me.EPoint.Y & """ />"
        End Get
    End Property
    Sub New(ByVal xml As XmlNode)
        MyBase.New(xml)
        Dim obj As XmlAttributeCollection = xml.Attributes
        ' Attributes are read by position, not by name, so a node must list them in exactly that
        ' order.
        Me.SPoint = New PointF(CSng(obj(0).Value), CSng(obj(1).Value))
        Me.EPoint = New PointF(CSng(obj(2).Value), CSng(obj(3).Value))
    End Sub
    Public Sub New(ByVal L As X_Line)
        Me.New(L.SPoint, L.EPoint)
    End Sub
    Public Sub New(ByVal pt1 As PointF, ByVal pt2 As PointF)
        Me.New(pt1.X, pt1.Y, pt2.X, pt2.Y)
    End Sub
    Public Sub New(ByVal nX1 As Single, ByVal nY1 As Single, ByVal nX2 As Single, ByVal nY2 As Single)
        Me.ShapeType = emShapeTypeName.CAD_Line
        Me.X1 = nX1
        Me.Y1 = nY1
        Me.X2 = nX2
        Me.Y2 = nY2
    End Sub
    Public Sub New(ByVal pt1 As Object, ByVal pt2 As Object)
        ' pt1 and pt2 are indexed late-bound, so any object indexable with 0 and 1 works; {1.5, 2}
        ' gives X1 = 1.5 and Y1 = 2. An array with fewer than two elements throws.
        Me.New(CSng(pt1(0)), CSng(pt1(1)), CSng(pt2(0)), CSng(pt2(1)))
    End Sub


    Public Property X1 As Single
    Public Property X2 As Single
    Public Property Y1 As Single
    Public Property Y2 As Single

    Public Property SPoint As PointF
        Get
            ' A new PointF is returned each time, so changing its X or Y does not move the line;
            ' assign SPoint instead.
            Return New PointF(X1, Y1)
        End Get
        Set(value As PointF)
            X1 = value.X
            Y1 = value.Y
        End Set
    End Property

    Public Property EPoint As PointF
        Get
            Return New PointF(X2, Y2)
        End Get
        Set(value As PointF)
            X2 = value.X
            Y2 = value.Y
        End Set
    End Property

    Public Sub Offset(ByVal x As Single, ByVal y As Single)
        Me.X1 += x
        Me.X2 += x
        Me.Y1 += y
        Me.Y2 += y
    End Sub
    Public Overrides Sub Move(ByVal x As Single, ByVal y As Single)
        ' The base part moves first, then both endpoints shift by the same amount, so Length stays
        ' unchanged.
        MyBase.Move(x, y)
        Me.Offset(x, y)
    End Sub

    Public ReadOnly Property Length As Single
        Get
            ' Computed in Double and narrowed to Single; (0, 0) to (3, 4) gives 5.
            Return CType(Math.Sqrt((Me.X1 - Me.X2) * (Me.X1 - Me.X2) + (Me.Y1 - Me.Y2) * (Me.Y1 - Me.Y2)), Single)
        End Get
    End Property

    Public ReadOnly Property Middle As PointF
        Get
            Return New PointF((Me.X1 + Me.X2) / 2, (Me.Y1 + Me.Y2) / 2)
        End Get
    End Property
    Public ReadOnly Property MaxPoint As PointF
        Get
            ' Max and Min are taken per axis, so the point need not be an endpoint. For (0, 4) to
            ' (3, 0), MaxPoint is (3, 4) and MinPoint is (0, 0).
            Return New PointF(System.Math.Max(X1, X2), System.Math.Max(Y1, Y2))
        End Get
    End Property
    Public ReadOnly Property MinPoint As PointF
        Get
            Return New PointF(System.Math.Min(X1, X2), System.Math.Min(Y1, Y2))
        End Get
    End Property
    ''' <summary>
    ''' 检测直线是否与直线相交,前切后=1,前将后=2,前后重合=3,无交点=-1
    ''' </summary>
    ''' <param name="line2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isIntersect(ByVal line2 As J_Line) As Integer

    End Function
    ''' <summary>
    ''' 检测直线是否与无理直线相交,前切后=1,前穿后=2,前后重合=3,无交点=-1
    ''' </summary>
    ''' <param name="line2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isIntersect(ByVal line2 As X_Line) As Integer

    End Function

    ''' <summary>
    ''' 求直线与直线的交点
    ''' </summary>
    ''' <param name="line2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IntersectPt(ByVal line2 As J_Line) As PointF


    End Function

    ''' <summary>
    ''' 求直线与无理直线的交点
    ''' </summary>
    ''' <param name="line2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IntersectPt(ByVal line2 As X_Line) As PointF

    End Function
    ''' <summary>
    ''' 直线是否与矩形相交，如果没有相交，完全被包含，或者任意一点在矩形中
    ''' </summary>
    ''' <param name="rect"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isIntersect(ByVal rect As RectangleF) As Boolean
        ' The test uses the segment's bounding box built from MinPoint and MaxPoint, so for a
        ' diagonal it reports any overlap of that box with rect.
        Dim r1 As New RectangleF(Me.MinPoint.X, Me.MinPoint.Y, Me.MaxPoint.X - Me.MinPoint.X, Me.MaxPoint.Y - Me.MinPoint.Y)
        If rect.IntersectsWith(r1) Then
            Return True
        Else
            ' RectangleF.IntersectsWith needs strict overlap, while Contains includes the left and
            ' top edges. A vertical segment at x = rect.X has a box of zero width and fails the
            ' first test, but it is still found here through an endpoint.
            If rect.Contains(Me.SPoint) Then
                Return True
            ElseIf rect.Contains(Me.EPoint) Then
                Return True
            End If
            Return False

        End If
    End Function
    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics, ByVal zoom As Single, Optional ByVal Black As Boolean = False)
        Dim gpoints() As PointF
        gpoints = New PointF() {Me.SPoint, Me.EPoint}
        g.SmoothingMode = Drawing2D.SmoothingMode.None
        If Me.IsSelect And (Not Black) Then
            ' Sizes are divided by zoom: at zoom 2 the pen is 0.5 units wide, the filled handles
            ' are 1.5 units across and the outlined circles 0.5 units.
            Using Pen_T = New Pen(Color.Red, 1 / zoom)
                g.DrawLines(Pen_T, gpoints)
                Dim handleSize As Single
                handleSize = 3 / zoom
                ' With only two points, DrawCurve draws the same straight segment again.
                g.DrawCurve(Pen_T, gpoints)

                ' Filled dots mark the start, end and middle, and smaller outlined circles are
                ' then drawn over the same three spots.
                g.FillEllipse(New SolidBrush(Pen_T.Color), Me.X1 - handleSize / 2, Me.Y1 - handleSize / 2, handleSize, handleSize)
                g.FillEllipse(New SolidBrush(Pen_T.Color), Me.X2 - handleSize / 2, Me.Y2 - handleSize / 2, handleSize, handleSize)
                g.FillEllipse(New SolidBrush(Pen_T.Color), Me.Middle.X - handleSize / 2, Me.Middle.Y - handleSize / 2, handleSize, handleSize)
                handleSize = 1 / zoom
                g.DrawEllipse(Pen_T, Me.X1 - handleSize / 2, Me.Y1 - handleSize / 2, handleSize, handleSize)
                g.DrawEllipse(Pen_T, Me.X2 - handleSize / 2, Me.Y2 - handleSize / 2, handleSize, handleSize)
                g.DrawEllipse(Pen_T, Me.Middle.X - handleSize / 2, Me.Middle.Y - handleSize / 2, handleSize, handleSize)
            End Using
        Else
            Using Pen_T = New Pen(Color.Black, 1.0 / zoom)
                g.DrawLines(Pen_T, gpoints)
            End Using
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        End If

    End Sub
    Public Overrides Function IntersectsWith(ByVal rect As RectangleF) As Boolean
        Return True
    End Function
    Public Overrides Function SurroundedBy(ByVal rect As System.Drawing.RectangleF) As Boolean
        Return True
    End Function
    Public Overrides Function FindPoint(ByVal box As RectangleF)
        Return Nothing
    End Function
    Public Overrides Function FindMiddlePt(ByVal pot As PointF) As PointF?
        Return Nothing
    End Function


    Public Sub AutoCAD_Draw(ByVal ModelSpace As Object, ByVal Xf As Single, ByVal Yf As Single)

    End Sub
    Public Function Lisp(ByVal nx As Single, ByVal ny As Single, Optional ByVal Lay As String = "") As String
        Dim str1 As String, str2 As String
        str1 = "(" & Me.ConvertD(Me.SPoint.X, nx) & " " & Me.ConvertD(Me.SPoint.Y, ny) & ")"
        str2 = "(" & Me.ConvertD(Me.EPoint.X, nx) & " " & Me.ConvertD(Me.EPoint.Y, ny) & ")"
        Dim colors As String = ""
        ' Red maps to colour 1, blue to 4 and any other colour to 3, the same mapping as
        ' CAD_Text.Lisp.
        Select Case ColorTranslator.ToOle(Me.color)
            Case 255
                colors = "1"
            Case 16711680
                colors = "4"
            Case Else
                colors = "3"
        End Select
        ' Without a layer the Lisp test below compares "" with "" and leaves the layer as it is.
        Dim layer As String = """"""
        If Lay = "" Then
        Else
            layer = """" & Lay & """"
        End If
        Dim s As String
        ' The pline runs from start to end, and the trailing empty string ends the command.
        s = "(command ""pline"" " & str1 & " " & str2 & " """")" + vbCrLf
        s += "(if (/= " & colors & " (getvar ""cecolor""))" + vbCrLf
        s += "(command ""chprop"" """" ""C"" """ & colors & """ """")" + vbCrLf
        s += ")" + vbCrLf
        s += "(if (/= " & layer & " """")" + vbCrLf
        s += "(command ""chprop"" """" ""LA"" " & layer & " """")" + vbCrLf
        s += ")" + vbCrLf
        Return s
    End Function
End Class
<Serializable()>
Partial Public Class J_LineS
    Inherits BaseShape
    ''' <summary>
    ''' The vertex lists X1 and Y1 go into the X and Y attributes, space-separated, and the
    ''' X_Line children are written inside &lt;Lines&gt;.
    ''' </summary>
    Public ReadOnly Property XMLstring As String
        Get
            ' Each X_Line child writes its own element on a separate line between the opening and
            ' closing tags.
            Dim RRR As String = "<Lines X=""" & String.Join(" ", Me.X1) & """ Y=""" & String.Join(" ", Me.Y1) & """>" + vbCrLf
            For i As Integer = 0 To Me.LineS.Count - 1
                RRR += Me.LineS(i).XMLstring + vbCrLf
            Next
            RRR += "</Lines>"

            Return RRR
        End Get
    End Property
    ''' <summary>
    ''' Every child must load as an X_Line, otherwise the cast throws InvalidCastException. The
    ''' vertex lists are read from the X and Y attributes; a node without them loads none.
    ''' </summary>
    Sub New(ByVal xml As XmlNode)
        MyBase.New(xml)
        Me.X1 = New List(Of Single)
        Me.Y1 = New List(Of Single)
        If xml.Attributes("X") IsNot Nothing AndAlso xml.Attributes("Y") IsNot Nothing Then
            ' RemoveEmptyEntries skips the empty pieces left by repeated spaces. Values are parsed
            ' with CSng under the current culture, the same culture String.Join used to write
            ' them.
            For Each v As String In xml.Attributes("X").Value.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                Me.X1.Add(CSng(v))
            Next
            For Each v As String In xml.Attributes("Y").Value.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                Me.Y1.Add(CSng(v))
            Next
        End If
        _lines = New List(Of X_Line)
        For i As Integer = 0 To xml.ChildNodes.Count - 1
            _lines.Add(CType(BaseShape.newFromXML(xml.ChildNodes.Item(i)), X_Line))
        Next
    End Sub
    Public Property Closed As Boolean
        Get
            Return True
        End Get
        Set(value As Boolean)

        End Set
    End Property
    Public Sub New()
        ' The lists start empty, so MaxPoint and MinPoint throw until a vertex is added, while
        ' PointArray returns an empty array.
        Me.ShapeType = emShapeTypeName.CAD_LineS
        Me.X1 = New List(Of Single)
        Me.Y1 = New List(Of Single)
        Me._lines = New List(Of X_Line)
    End Sub
    Public Sub New(ByVal p As Object)
        ' Builds the same empty polyline as the parameterless constructor.
        Me.New()
    End Sub

    ''' <summary>
    ''' X1 and Y1 are parallel lists: index i of each gives one vertex, and both must keep the same
    ''' count. Add keeps them paired, while PointArray, Offset and Lisp walk both lists by X1's
    ''' count.
    ''' </summary>
    Private X1 As List(Of Single)
    Private Y1 As List(Of Single)
    Private _lines As List(Of X_Line)
    Public Sub Add(ByVal X As Single, ByVal Y As Single)
        Me.X1.Add(X)
        Me.Y1.Add(Y)
    End Sub
    Public Sub Add(ByVal Pt As PointF)
        Me.Add(Pt.X, Pt.Y)
    End Sub
    Public Function Mirror(ByVal L As J_Line) As List(Of PointF)
        Return Nothing
    End Function

    Public ReadOnly Property MaxPoint As PointF
        Get
            ' Enumerable.Max and Min throw InvalidOperationException on an empty list. Values are
            ' per axis, so vertices (0, 3) and (2, 1) give MaxPoint (2, 3).
            Return New PointF(X1.Max, Y1.Max)
        End Get
    End Property
    Public ReadOnly Property MinPoint As PointF
        Get
            Return New PointF(X1.Min, Y1.Min)
        End Get
    End Property

    Public ReadOnly Property LineS As List(Of X_Line)
        Get
            ' The live list is returned, so items a caller adds to it are later written by
            ' XMLstring.
            Return _lines
        End Get
    End Property
    Public ReadOnly Property PointArray(Optional ByVal Z As Single = 1.0F) As PointF()
        Get
            ' With no vertices the upper bound is -1, which gives an empty array. Each vertex is
            ' multiplied by Z, so (10, 5) with Z = 2 becomes (20, 10).
            Dim Results(X1.Count - 1) As PointF
            For i As Integer = 0 To X1.Count - 1
                Results(i) = New PointF(X1.Item(i) * Z, Y1.Item(i) * Z)
            Next
            Return Results
        End Get
    End Property
    ''' <summary>
    ''' 将所有点坐偏移x和y
    ''' </summary>
    ''' <param name="x">偏移量</param>
    ''' <param name="y">偏移量</param>
    ''' <remarks></remarks>
    Public Sub Offset(ByVal x As Single, ByVal y As Single)
        ' Only the vertex lists move; the X_Line children in LineS stay where they are.
        For i As Integer = 0 To X1.Count - 1
            X1(i) += x
            Y1(i) += y
        Next
    End Sub
    Public Overrides Sub Move(ByVal x As Single, ByVal y As Single)
        MyBase.Move(x, y)
        Me.Offset(x, y)
    End Sub
    Public Sub Draw2(ByVal g As Graphics, ByVal zoom As Single, ByVal newPen As Pen)
        Dim gpoints() As PointF
        ' Points are scaled by zoom here, through PointArray, rather than through g's transform.
        gpoints = Me.PointArray(zoom)
        g.SmoothingMode = Drawing2D.SmoothingMode.None
        If Me.IsSelect Then
            ' For a selected shape, the caller's pen is replaced by red at width 1/zoom.
            newPen = New Pen(Color.Red, 1 / zoom)
        End If
        g.DrawLines(newPen, gpoints)
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
    End Sub
    Public Overrides Sub Draw(ByVal g As Graphics, ByVal zoom As Single, Optional ByVal Black As Boolean = False)
        Dim gpoints() As PointF
        gpoints = Me.PointArray(zoom)
        Dim pen1 As New Pen(Color.Black, 1 / zoom)

        g.SmoothingMode = Drawing2D.SmoothingMode.None

        If Me.IsSelect And (Not Black) Then
            ' Cyan marks selection only when not drawing in black.
            pen1 = New Pen(Color.Cyan, 1 / zoom)
        End If
        g.DrawLines(pen1, gpoints)
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

    End Sub
    Public Overrides Function IntersectsWith(ByVal rect As RectangleF) As Boolean
        Return True
    End Function
    Public Overrides Function SurroundedBy(ByVal rect As System.Drawing.RectangleF) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' 返回一个顶点，没有任何顶点返回Nothing.
    ''' </summary>
    ''' <param name="pot"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function FindVertexPt(ByVal pot As PointF) As PointF?
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the middle point at the line that near the pot.
    ''' </summary>
    ''' <param name="pot"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function FindMiddlePt(ByVal pot As PointF) As PointF?
        Return Nothing
    End Function
    Public Overrides Function FindPoint(ByVal box As RectangleF)
        Return Nothing
    End Function


    Public Function isIntersect(ByVal ls As J_LineS) As Boolean
        Return True
    End Function
    Public Function isIntersect(ByVal pt As PointF) As Boolean
        Return True
    End Function


    Public Function LineIntersect(ByVal lin As X_Line)
        Return Nothing
    End Function
    Public Function LineIntersect2(ByVal lin As X_Line)
        Return Nothing
    End Function

    Public Function Lisp(ByVal nx As Single, ByVal ny As Single, Optional ByVal Lay As String = "") As String
        Dim Strr As String
        Strr = ""
        For i As Integer = 0 To X1.Count - 1
            ' Each vertex becomes "(x y) ", so two vertices give (command "pline" (x1 y1) (x2 y2)
            ' "") with the empty string ending the command.
            Strr += "(" & Me.ConvertD(Me.X1(i), nx) & " " & Me.ConvertD(Me.Y1(i), ny) & ") "
        Next
        Dim colors As String = ""
        Select Case ColorTranslator.ToOle(Me.color)
            Case 255
                colors = "1"
            Case 16711680
                colors = "4"
            Case Else
                colors = "3"
        End Select
        ' Without a layer the Lisp test below compares "" with "" and leaves the layer as it is.
        Dim layer As String = """"""
        If Lay = "" Then
        Else
            layer = """" & Lay & """"
        End If
        Dim s As String
        s = "(command ""pline"" " & Strr & " """")" + vbCrLf
        ' As in J_Line.Lisp, the colour changes only when it differs from the current colour, and
        ' the layer only when one was given.
        s += "(if (/= " & colors & " (getvar ""cecolor""))" + vbCrLf
        s += "(command ""chprop"" """" ""C"" """ & colors & """ """")" + vbCrLf
        s += ")" + vbCrLf
        s += "(if (/= " & layer & " """")" + vbCrLf
        s += "(command ""chprop"" """" ""LA"" " & layer & " """")" + vbCrLf
        s += ")" + vbCrLf
        Return s
    End Function
    Public Function Hatch_Lisp(ByVal nx As Single, ByVal ny As Single) As String

    End Function
End Class
