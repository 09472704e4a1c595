''' <summary>
''' Image shape bounded by two corner Y_Points, stored in Controls(0) and Controls(1) by both
''' constructors. Width, Height, MinPoint and MaxPoint are computed from those corners on each
''' access, so the corners may be given in either order. Draw scales every coordinate by z. Without
''' an image it paints a dark-gray placeholder; with one it draws the bitmap under a vertical flip.
''' In Edit state it adds a translucent magenta overlay and both corner handles. Move shifts the two
''' corners and then raises onMove through the base class.
''' </summary>
<Serializable()> _
Public Class Y_Image
    Inherits BaseShape
    Public Image As Image = Nothing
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
    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics, ByVal z As Single)
        Dim R As New RectangleF(MinPoint.X * z, MinPoint.Y * z, Width * z, Height * z)
        If Image Is Nothing Then
            Dim b As New SolidBrush(Color.DarkGray)
            g.FillRectangle(b, R)
            b.Dispose()
        Else
            ' An image that is 1 unit or less wide or high is skipped, but the Edit overlay below
            ' is still drawn.
            If Width > 1 And Height > 1 Then
                ' The Y axis is flipped so the bitmap is drawn the other way up. The destination
                ' top is negated so that it lands on R after the flip. Example: MinY 10, Height
                ' 20, z 1 gives a destination from -30 to -10, which the flip maps to 10 to 30.
                g.ScaleTransform(1, -1)
                g.DrawImage(Image, New RectangleF(MinPoint.X * z, -(MinPoint.Y + Height) * z, Width * z, Height * z))
                ' A second identical flip cancels the first, so the Graphics transform is left as
                ' it was for any later drawing.
                g.ScaleTransform(1, -1)
            End If
        End If
        If Show = DrawType.Edit Then
            Dim b As New SolidBrush(Color.FromArgb(110, Color.Magenta))
            g.FillRectangle(b, R)
            b.Dispose()
            Me.Controls(0).Draw(g, z)
            Me.Controls(1).Draw(g, z)
        End If
    End Sub
    Public Overrides Function Pickup(ByVal rect As System.Drawing.RectangleF) As Boolean
        ' Shapes in Hit state can never be picked.
        If Me.Show <> DrawType.Hit Then
            Dim rect2 As New RectangleF(MinPoint.X, MinPoint.Y, Width, Height)
            ' Only the top-left corner of the hit rectangle is tested. RectangleF.Contains counts
            ' the left and top edges as inside but not the right and bottom ones.
            If rect2.Contains(rect.Location) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    Public Overrides Sub Move(ByVal nX As Single, ByVal nY As Single)
        ' The corners' fields are changed directly, so the corner points raise no onMove of their
        ' own; only this shape's onMove fires.
        CType(Me.Controls(0), Y_Point).X += nX : CType(Me.Controls(0), Y_Point).Y += nY
        CType(Me.Controls(1), Y_Point).X += nX : CType(Me.Controls(1), Y_Point).Y += nY
        MyBase.Move(nX, nY)
    End Sub

End Class
