' A line segment between two Y_Point children: Controls(0) is the start and Controls(1) is the
' end. The Line property builds an X_LineF from copies of the two points, and Pickup hands the hit
' rectangle to its isIntersect. Draw scales the endpoints by z. Normal state draws a thin solid
' line in PColor; Edit state draws a red dashed line plus both endpoint handles. Move shifts both
' endpoints and then raises onMove.
Imports System.Drawing.Drawing2D

<Serializable()> _
Public Class Y_Line
    Inherits BaseShape
    ReadOnly Property Line() As X_LineF
        Get
            ' PointF is a value type, so the X_LineF gets copies, and changing it later does not
            ' move the shape.
            Return New X_LineF(CType(Me.Controls(0), Y_Point).Point, CType(Me.Controls(1), Y_Point).Point)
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
    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics, ByVal z As Single)
        ' Shapes in any state other than Normal or Edit, such as Hit, draw nothing.
        Select Case Show
            Case DrawType.Normal
                ' A pen width of 0 draws one device pixel wide at every zoom.
                Dim p As New Pen(Me.PColor, 0)
                g.DrawLine(p, Me.SPoint.X * z, Me.SPoint.Y * z, Me.EPoint.X * z, Me.EPoint.Y * z)
                p.Dispose()
            Case DrawType.Edit
                Dim p As New Pen(Color.Red, 0)
                p.DashStyle = Drawing2D.DashStyle.Custom
                ' Alternating dashes and gaps of 3 units each.
                p.DashPattern = New Single() {3, 3}
                g.DrawLine(p, Me.SPoint.X * z, Me.SPoint.Y * z, Me.EPoint.X * z, Me.EPoint.Y * z)
                Me.Controls(0).Draw(g, z)
                Me.Controls(1).Draw(g, z)
                p.Dispose()
        End Select
    End Sub
    Public Overrides Function Pickup(ByVal rect As System.Drawing.RectangleF) As Boolean
        ' A line in Hit state is never picked.
        If Me.Show = DrawType.Hit Then
            Return False
        Else
            Return Me.Line.isIntersect(rect)
        End If
    End Function
    Public Overrides Sub Move(ByVal nX As Single, ByVal nY As Single)
        ' The endpoints are moved directly, so only this line's onMove event fires and the
        ' endpoints raise none.
        CType(Me.Controls(0), Y_Point).X += nX
        CType(Me.Controls(0), Y_Point).Y += nY
        CType(Me.Controls(1), Y_Point).X += nX
        CType(Me.Controls(1), Y_Point).Y += nY
        MyBase.Move(nX, nY)
    End Sub
End Class
