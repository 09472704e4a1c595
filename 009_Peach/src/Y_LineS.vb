''' <summary>
''' Polyline made of any number of Y_Point vertices held in Controls, in order. Closed adds a final
''' edge from the last vertex back to the first. LineS turns the vertices into X_LineF edges for hit
''' testing. PointArray gives zoomed copies of the vertices for drawing, and Draw2 draws them as an
''' open line or a polygon depending on Closed. Draw and Pickup both do nothing when there are fewer
''' than two vertices. Move shifts every vertex and then raises onMove once for the whole shape.
''' </summary>
<Serializable()> _
Public Class Y_LineS
    Inherits BaseShape
    ''' <summary>
    ''' When True, LineS adds the closing edge and Draw2 uses DrawPolygon in place of DrawLines.
    ''' </summary>
    Public Closed As Boolean  '是否封闭

    Sub New()
        Me.Controls = New List(Of BaseShape)
    End Sub
    ''' <summary>
    ''' Each array supplies X at index 0 and Y at index 1, narrowed to Single; any further entries
    ''' are ignored.
    ''' </summary>
    Sub New(ByVal PS As List(Of Double()))
        Me.Controls = New List(Of BaseShape)
        Me.Add(PS)
    End Sub

    Sub Add(ByVal X As Single, ByVal Y As Single)
        Me.Add(New PointF(X, Y))

    End Sub
    Sub Add(ByVal PS As List(Of Double()))
        For i As Integer = 0 To PS.Count - 1
            Me.Controls.Add(New Y_Point(CSng(PS(i)(0)), CSng(PS(i)(1))))
        Next
    End Sub
    Sub Add(ByVal Pt As PointF)
        Me.Controls.Add(New Y_Point(Pt))
    End Sub
    ''' <summary>
    ''' Default property, so shape(i) returns vertex i. It assumes every child is a Y_Point.
    ''' </summary>
    Default ReadOnly Property Point(ByVal i As Integer) As Y_Point
        Get
            Return Me.Controls(i)
        End Get
    End Property
    Public ReadOnly Property MaxPoint() As PointF
        Get
            ' Enumerable.Max throws on an empty sequence, so this needs at least one vertex; the
            ' same holds for MinPoint.
            Dim X As Single = Me.Controls.Max(Function(pt As BaseShape) CType(pt, Y_Point).X)
            Dim Y As Single = Me.Controls.Max(Function(pt As BaseShape) CType(pt, Y_Point).Y)
            Return New PointF(X, Y)
        End Get
    End Property
    Public ReadOnly Property MinPoint() As PointF
        Get
            Dim X As Single = Me.Controls.Min(Function(pt As BaseShape) CType(pt, Y_Point).X)
            Dim Y As Single = Me.Controls.Min(Function(pt As BaseShape) CType(pt, Y_Point).Y)
            Return New PointF(X, Y)
        End Get
    End Property
    Public ReadOnly Property LineS() As List(Of X_LineF)
        Get
            Dim LS As New List(Of X_LineF)
            ' With fewer than two vertices the list is empty, even when Closed is set. Example:
            ' three vertices give edges 0-1 and 1-2, and when Closed also 2-0.
            If Me.Controls.Count > 1 Then
                For i As Integer = 0 To Me.Controls.Count - 2
                    LS.Add(New X_LineF(CType(Me.Controls(i), Y_Point).Point, CType(Me.Controls(i + 1), Y_Point).Point))
                Next
                If Me.Closed = True Then
                    LS.Add(New X_LineF(CType(Me.Controls.Last, Y_Point).Point, CType(Me.Controls.First, Y_Point).Point))
                End If
            End If
            Return LS

        End Get
    End Property
    Public ReadOnly Property PointArray(Optional ByVal Z As Single = 1) As PointF()
        Get
            ' A VB array bound is the upper index, so the array holds Count elements, or none for
            ' an empty shape.
            Dim P(Me.Controls.Count - 1) As PointF
            Dim pp As PointF
            For i As Integer = 0 To Me.Controls.Count - 1
                ' pp is a copy of the stored point, so scaling it leaves the vertex unchanged.
                pp = CType(Me.Controls(i), Y_Point).Point
                pp.X = pp.X * Z
                pp.Y = pp.Y * Z
                P(i) = pp
            Next
            Return P
        End Get
    End Property

    Public Overrides Sub Move(ByVal x As Single, ByVal y As Single)
        For i As Integer = 0 To Me.Controls.Count - 1
            CType(Me.Controls(i), Y_Point).X += x : CType(Me.Controls(i), Y_Point).Y += y
        Next
        MyBase.Move(x, y)
    End Sub

    Sub Draw2(ByVal g As System.Drawing.Graphics, ByVal zoom As Single, ByVal newPen As Pen)
        If Closed Then
            g.DrawPolygon(newPen, Me.PointArray(zoom))
        Else
            g.DrawLines(newPen, Me.PointArray(zoom))
        End If
    End Sub
    Public Overrides Sub Draw(ByVal g As Graphics, ByVal zoom As Single)
        ' This guard also keeps DrawLines and DrawPolygon from being given fewer than two points.
        If Me.Controls.Count > 1 Then
            Select Case Show
                Case DrawType.Normal
                    ' Pen width scales with zoom: Weight 2 at zoom 1.5 gives width 3.
                    Using normalPen As New Pen(Me.PColor, Me.Weight * zoom)
                        Me.Draw2(g, zoom, normalPen)
                    End Using
                Case DrawType.Edit
                    Dim newPen As New Pen(Me.PColor, Me.Weight * zoom)
                    newPen.DashStyle = Drawing2D.DashStyle.Solid
                    Me.Draw2(g, zoom, newPen)
                    ' In Edit state a black dashed line of half the width is drawn over the solid
                    ' one, and then every vertex handle is drawn.
                    Dim newPen2 As New Pen(Color.Black, Me.Weight / 2 * zoom)
                    newPen2.DashStyle = Drawing2D.DashStyle.Custom
                    newPen2.DashPattern = New Single() {3, 3}
                    Me.Draw2(g, zoom, newPen2)
                    newPen.Dispose()
                    newPen2.Dispose()
                    For i As Integer = 0 To Me.Controls.Count - 1
                        Me.Controls(i).Draw(g, zoom)
                    Next
            End Select
        End If
    End Sub
    Public Overrides Function Pickup(ByVal rect As System.Drawing.RectangleF) As Boolean
        Dim IsS As Boolean = False

        ' Pickup is True as soon as any edge, including the closing edge when there is one, meets
        ' the hit rectangle.
        If (Me.Show <> DrawType.Hit) And (Me.Controls.Count > 1) Then
            For i As Integer = 0 To LineS.Count - 1
                IsS = Me.LineS(i).isIntersect(rect)
                If IsS Then Exit For
            Next
        End If
        Return IsS
    End Function
End Class
