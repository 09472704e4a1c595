''' <summary>
''' Axis-aligned rectangle given by two opposite corner Y_Points in Controls(0) and Controls(1).
''' MinPoint and MaxPoint sort the corners, so any pair of opposite corners works: (5,8) and (1,2)
''' give Min (1,2) and Max (5,8). LineS builds the four edges from those bounds for hit testing.
''' Draw uses the same four corners scaled by z. Normal state uses a PColor pen of width Weight
''' times z; Edit state uses a red dashed pen and draws both corner handles. Move shifts both
''' corners and then raises onMove.
''' </summary>
<Serializable()> _
Public Class Y_Rectangle
    Inherits BaseShape
    ReadOnly Property Width() As Single
        Get
            Return Math.Abs(Me.SPoint.X - Me.EPoint.X)
        End Get
    End Property
    ReadOnly Property Height() As Single
        Get
            Return Math.Abs(Me.SPoint.Y - Me.EPoint.Y)
        End Get
    End Property

    ReadOnly Property SPoint() As Y_Point
        Get
            Return Me.Controls(0)
        End Get
    End Property
    ReadOnly Property EPoint() As Y_Point
        Get
            Return Me.Controls(1)
        End Get
    End Property
    Sub New(ByVal pt1 As PointF, ByVal pt2 As PointF)
        Me.Controls = New List(Of BaseShape)
        Me.Controls.Add(New Y_Point(pt1))
        Me.Controls.Add(New Y_Point(pt2))
    End Sub
    Sub New(ByVal nX1 As Single, ByVal nY1 As Single, ByVal nX2 As Single, ByVal nY2 As Single)
        Me.Controls = New List(Of BaseShape)
        Me.Controls.Add(New Y_Point(nX1, nY1))
        Me.Controls.Add(New Y_Point(nX2, nY2))
    End Sub
    Public ReadOnly Property MaxPoint() As PointF
        Get
            Dim X As Single = Math.Max(Me.SPoint.X, Me.EPoint.X)
            Dim Y As Single = Math.Max(Me.SPoint.Y, Me.EPoint.Y)
            Return New PointF(X, Y)
        End Get
    End Property
    Public ReadOnly Property MinPoint() As PointF
        Get
            Dim X As Single = Math.Min(Me.SPoint.X, Me.EPoint.X)
            Dim Y As Single = Math.Min(Me.SPoint.Y, Me.EPoint.Y)
            Return New PointF(X, Y)
        End Get
    End Property

    Public ReadOnly Property LineS() As List(Of X_LineF)
        Get
            Dim LS As New List(Of X_LineF)
            ' The edges run from Min to (MaxX, MinY), then to Max, then to (MinX, MaxY), and back
            ' to Min.
            LS.Add(New X_LineF(Me.MinPoint.X, Me.MinPoint.Y, Me.MaxPoint.X, Me.MinPoint.Y))
            LS.Add(New X_LineF(Me.MaxPoint.X, Me.MinPoint.Y, Me.MaxPoint.X, Me.MaxPoint.Y))
            LS.Add(New X_LineF(Me.MaxPoint.X, Me.MaxPoint.Y, Me.MinPoint.X, Me.MaxPoint.Y))
            LS.Add(New X_LineF(Me.MinPoint.X, Me.MaxPoint.Y, Me.MinPoint.X, Me.MinPoint.Y))
            Return LS
        End Get
    End Property

    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics, ByVal z As Single)
        Dim minP As PointF = Me.MinPoint
        Dim maxP As PointF = Me.MaxPoint
        ' The corners are in the same cyclic order as LineS, so the polygon closes back on its
        ' first corner.
        Dim P() As PointF = {New PointF(minP.X * z, minP.Y * z), New PointF(maxP.X * z, minP.Y * z), New PointF(maxP.X * z, maxP.Y * z), New PointF(minP.X * z, maxP.Y * z)}
        ' A rectangle in Hit state draws nothing.
        Select Case Show
            Case DrawType.Normal
                Dim pn As New Pen(Me.PColor, Me.Weight * z)

                g.DrawPolygon(pn, P)
                pn.Dispose()
            Case DrawType.Edit
                ' The Edit pen keeps the Weight times z width; only the colour and dashing change.
                Dim pn As New Pen(Color.Red, Me.Weight * z)
                pn.DashStyle = Drawing2D.DashStyle.Custom
                pn.DashPattern = New Single() {3, 3}
                g.DrawPolygon(pn, P)
                Me.Controls(0).Draw(g, z)
                Me.Controls(1).Draw(g, z)
                pn.Dispose()
        End Select
    End Sub
    Public Overrides Function Pickup(ByVal rect As System.Drawing.RectangleF) As Boolean
        If Me.Show = DrawType.Hit Then
            Return False
        Else
            Dim picked As Boolean = False
            ' Only the four edges are tested, not the inside, and the first edge that meets the
            ' hit rectangle ends the search.
            For Each l As X_LineF In Me.LineS
                If l.isIntersect(rect) Then
                    picked = True
                    Exit For
                End If
            Next
            Return picked
        End If
    End Function
    Public Overrides Sub Move(ByVal nX As Single, ByVal nY As Single)
        ' The corners are changed directly and raise no onMove of their own; only this rectangle's
        ' onMove fires, through MyBase.Move.
        CType(Me.Controls(0), Y_Point).X += nX : CType(Me.Controls(0), Y_Point).Y += nY
        CType(Me.Controls(1), Y_Point).X += nX : CType(Me.Controls(1), Y_Point).Y += nY
        MyBase.Move(nX, nY)
    End Sub
  
End Class
