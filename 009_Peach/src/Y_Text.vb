' A text shape that draws a string at InPoint with its own height, angle, font and two-part
' alignment code, and can be edited in place through a TextBox hosted by SmallCAD. Format(0) and
' Format(1) hold horizontal and vertical alignment as 0, 1 or 2. These codes build the
' StringFormat used for drawing and offset both the hit-test box and the edit box. GetTextBox
' creates a box tagged with this shape and hides the shape by setting Show to Hit. The box's
' LostFocus handler, or SmallCAD on the next mouse press, writes the text back and resets Show to
' Normal. Setting Text passes the value through FUCase and raises onTextChanged.
Imports System.Drawing
Imports System.Drawing.Drawing2D

<Serializable()> _
Public Class Y_Text
    Inherits BaseShape
    Public InPoint As PointF
    Private _Text As String = ""
    Public Height As Single = 12
    Public Angle As Single = 0
    Public FontStyle As FontStyle = FontStyle.Regular
    Public FontName As String = "宋体"
    ''' <summary>
    ''' Alignment codes {horizontal, vertical}, cast directly to StringAlignment: 0 near, 1 center,
    ''' 2 far.
    ''' </summary>
    Public Format() As Integer = {0, 0}
    ''' <summary>
    ''' Drawn in HotPink in place of blank text so an empty label stays visible; an empty TipText
    ''' draws nothing.
    ''' </summary>
    Public TipText As String = "空文本"
    Public Multiline As Boolean = False
    Public isEdit As Boolean = True
    ''' <summary>
    ''' Optional transform applied to each assigned text before it is stored; when it is Nothing,
    ''' text is stored as given.
    ''' </summary>
    Public FUCase As Func(Of String, String)
    Public isShowPt As Boolean = False

    ''' <summary>
    ''' Text is assigned while FUCase is still Nothing, so constructor text is stored untransformed.
    ''' Format(1) stays 0.
    ''' </summary>
    Public Sub New(ByVal Txt As String, ByVal pt As PointF, Optional ByVal H As Single = 12, Optional ByVal F As Integer = 0)
        Height = H
        Text = Txt
        InPoint = pt
        Format(0) = F
    End Sub

    ''' <summary>
    ''' InPoint is left at (0,0) by this overload.
    ''' </summary>
    Public Sub New(ByVal Txt As String, Optional ByVal H As Single = 12, Optional ByVal F As Integer = 0)
        Height = H
        Text = Txt
        Format(0) = F
    End Sub
    Public Property Text As String
        Get
            Return _Text
        End Get
        Set(value As String)
            If FUCase IsNot Nothing Then
                _Text = FUCase(value)
            Else
                _Text = value
            End If
            ' Raised on every assignment, even when the value is unchanged.
            RaiseEvent onTextChanged(Me)
        End Set
    End Property

    Public ReadOnly Property StringFormat As StringFormat
        Get
            ' A new StringFormat is built on each read, so callers own and dispose it, as Draw
            ' does with Using.
            StringFormat = New StringFormat
            StringFormat.Alignment = CType(Format(0), StringAlignment)
            StringFormat.LineAlignment = CType(Format(1), StringAlignment)
        End Get

    End Property

    Private Function SetAreaPath() As GraphicsPath
        Dim TextBound As Rectangle
        Dim offset As Matrix
        ' Empty text is measured as "12345" so it still has a pickable area.
        Dim NewS As String = If(Text = "", "12345", Text)
        Dim TextSize As SizeF
        Using fnt As New Font(FontName, Height, FontStyle)
            TextSize = TextRenderer.MeasureText(NewS, fnt)
        End Using
        Dim x As Single = 0
        Dim y As Single = 0
        ' The box is shifted to cover where the aligned text is drawn; a width of 60 with
        ' Format(0) = 1 starts the box at x = -30.
        If Format(0) = 1 Then
            x = x - TextSize.Width / 2
        ElseIf Format(0) = 2 Then
            x = x - TextSize.Width
        End If
        If Format(1) = 1 Then
            y = y - TextSize.Height / 2
        ElseIf Format(1) = 2 Then
            y = y - TextSize.Height
        End If

        TextBound = New Rectangle(CInt(x), CInt(y), CInt(TextSize.Width), CInt(TextSize.Height))
        SetAreaPath = New GraphicsPath
        SetAreaPath.AddRectangle(TextBound)
        ' Rotate prepends, so the box is rotated by Angle, flipped in Y and then moved to InPoint.
        ' This matches the transforms in Draw, so the hit area lines up with the drawn text.
        offset = New Matrix(1, 0, 0, -1, InPoint.X, InPoint.Y)
        offset.Rotate(Angle)
        SetAreaPath.Transform(offset)
        offset.Dispose()
    End Function

    Public Overrides Sub Draw(g As Graphics, z As Single)
        ' Position and font size are multiplied by z, which SmallCAD's 1/Zoom scale cancels. The
        ' local frame is then moved to InPoint, flipped back upright under the view's Y flip, and
        ' rotated by Angle.
        Dim x As Single = InPoint.X * z
        Dim y As Single = InPoint.Y * z
        Dim P As New Pen(PColor)
        P.Width = Weight
        P.DashStyle = PenStyle
        g.TranslateTransform(x, y)
        g.ScaleTransform(1, -1)
        g.RotateTransform(Angle)
        ' Show = Hit, set while a TextBox is open, matches neither case, so the text is hidden.
        ' Edit mode draws the text in red.
        Select Case Show
            Case DrawType.Normal
                ' Whitespace-only text counts as blank and shows TipText instead.
                If Trim(_Text) = "" Then
                    If TipText <> "" Then
                        Using fnt As New Font(FontName, Height * z, FontStyle), br As New SolidBrush(Color.HotPink), sf As StringFormat = StringFormat
                            g.DrawString(TipText, fnt, br, 0, 0, sf)
                        End Using
                    End If
                Else
                    Using fnt As New Font(FontName, Height * z, FontStyle), br As New SolidBrush(PColor), sf As StringFormat = StringFormat
                        g.DrawString(_Text, fnt, br, 0, 0, sf)
                    End Using
                End If
            Case DrawType.Edit
                If Trim(Text) = "" Then
                    If TipText <> "" Then
                        Using fnt As New Font(FontName, Height * z, FontStyle), br As New SolidBrush(Color.HotPink), sf As StringFormat = StringFormat
                            g.DrawString(TipText, fnt, br, 0, 0, sf)
                        End Using
                    End If
                Else
                    Using fnt As New Font(FontName, Height * z, FontStyle), br As New SolidBrush(Color.Red), sf As StringFormat = StringFormat
                        g.DrawString(_Text, fnt, br, 0, 0, sf)
                    End Using
                End If

        End Select
        ' The three transforms are undone in reverse order so the next shape starts from the same
        ' graphics state.
        g.RotateTransform(-Angle)
        g.ScaleTransform(1, -1)
        g.TranslateTransform(-x, -y)
        P.Dispose()

        ' The insertion-point marker is drawn after the transforms are undone, so it uses the
        ' shared drawing coordinates.
        If isShowPt And Show = DrawType.Edit Then
            Dim IPt As New Y_Point(Me.InPoint)
            IPt.Draw(g, z)
        End If

    End Sub


    Public Overrides Function Pickup(ByVal rect As RectangleF) As Boolean
        ' Hidden text cannot be picked. Otherwise, any overlap between rect and the rotated box
        ' counts as a hit.
        If Me.Show <> DrawType.Hit Then
            Using path As GraphicsPath = SetAreaPath()
                If path Is Nothing Then
                    Return False
                End If
                Using region As New Region(path)
                    Return region.IsVisible(rect)
                End Using
            End Using
        End If
        Return False
    End Function


    Public Overrides Sub Move(ByVal nX As Single, ByVal nY As Single)
        Me.InPoint.X = Me.InPoint.X + nX
        Me.InPoint.Y = Me.InPoint.Y + nY
        MyBase.Move(nX, nY)
    End Sub

    Public Event onTextChanged(ByVal serder As Object)

    ''' <summary>
    ''' Places the edit control at the text's pixel position from cad.GetFromPoint and shifts it
    ''' left or up by alignment, as SetAreaPath does. Measuring with an extra "4" and adding 5
    ''' pixels leaves room for the caret; a measured width of 80 with Format(0) = 2 gives Left =
    ''' pt.X - 80.
    ''' </summary>
    Public Sub SetControl(ByVal control As Control, ByVal cad As SmallCAD)
        control.Font = New Font(FontName, Height * cad.Zoom)
        Dim textsize As SizeF
        Using gg As Graphics = control.CreateGraphics, mf As New Font(FontName, Height * cad.Zoom)
            textsize = gg.MeasureString(control.Text + "4", mf)
        End Using
        Dim pt As PointF = cad.GetFromPoint(InPoint.X, InPoint.Y)
        Dim ax As Single = 0
        If Format(0) = 2 Then
            ax = textsize.Width
        End If
        If Format(0) = 1 Then
            ax = textsize.Width / 2
        End If
        control.Left = CInt(pt.X - ax)
        control.Top = CInt(If(Format(1) = 1, pt.Y - textsize.Height / 2, If(Format(1) = 2, pt.Y - textsize.Height, pt.Y)))
        control.Width = CInt(textsize.Width + 5)
        control.Height = CInt(textsize.Height)
    End Sub
    Public Function GetTextBox() As TextBox
        GetTextBox = New TextBox
        GetTextBox.Tag = Me
        GetTextBox.Text = Text
        GetTextBox.Font = New Font(FontName, Height, FontStyle)
        GetTextBox.BackColor = Color.Black
        GetTextBox.ForeColor = Color.Red
        GetTextBox.BorderStyle = BorderStyle.None
        ' Maps alignment codes to HorizontalAlignment: 2 goes to Right (1), 1 goes to Center (2),
        ' and 0 goes to Left.
        GetTextBox.TextAlign = CType(If(Format(0) = 2, 1, If(Format(0) = 1, 2, 0)), HorizontalAlignment)
        GetTextBox.Multiline = Multiline
        AddHandler GetTextBox.TextChanged, AddressOf TextBox_TextChanged
        AddHandler GetTextBox.LostFocus, AddressOf TextBox_LostFocus
        ' Hit hides the shape from Draw and Pickup while the box is open.
        Me.Show = DrawType.Hit
    End Function

    Private Sub TextBox_TextChanged(sender As Object, e As EventArgs)
        Dim tb As TextBox = CType(sender, TextBox)
        ' Uses the same "4" padding and 5-pixel margin as SetControl. Only the size changes, so
        ' the box grows from a fixed Left.
        Dim textsize As SizeF = TextRenderer.MeasureText(tb.Text + "4", tb.Font)
        tb.Width = Convert.ToInt32(textsize.Width + 5)
        tb.Height = Convert.ToInt32(textsize.Height)
    End Sub

    ''' <summary>
    ''' Commits the box text and disposes the box. Disposing also removes it from its parent's
    ''' Controls, so SmallCAD's commit loop will not see it again.
    ''' </summary>
    Private Sub TextBox_LostFocus(sender As Object, e As EventArgs)
        Dim tb As TextBox = CType(sender, TextBox)
        Dim M As Y_Text = CType(tb.Tag, Y_Text)
        M.Text = tb.Text
        M.Show = DrawType.Normal
        tb.Dispose()
    End Sub

End Class
