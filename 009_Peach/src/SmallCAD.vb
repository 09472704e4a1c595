' A UserControl that draws a list of shapes through a double buffer and routes mouse input to the
' active TOOL. A world-to-screen matrix flips Y and offsets the origin. DrawShap clears the
' buffer, applies newMatrix and a 1/Zoom scale, and draws Document and then the in-progress
' DrawBase. It raises StartDrawShap and EndDrawShap around those shapes so handlers can add
' content, then copies the buffer to the screen. ScaleByPoint and MoveMatrix change newMatrix, and
' GetMousePoint inverts it to map control pixels back to drawing coordinates. Text edit boxes
' hosted as child controls are committed and removed on the next non-middle mouse press, before
' the tool sees it.
Imports System.Drawing.Drawing2D

Public Class SmallCAD
    Inherits UserControl
    ''' <summary>
    ''' Passed to each shape's Draw while the buffer is scaled by 1/Zoom. A shape that multiplies
    ''' its coordinates by Zoom, as Y_Text does, therefore lands where it would at scale 1.
    ''' </summary>
    Public Zoom As Single = 1
    Public _bufferedGraphics As BufferedGraphics = Nothing
    Private _targetGraphics As Graphics = Nothing
    Public SeleBase As BaseShape() = {Nothing, Nothing}
    ''' <summary>
    ''' The shape being built by the active tool. It is drawn after Document so it sits on top, and
    ''' the tools add copies of it rather than the object itself.
    ''' </summary>
    Public DrawBase As BaseShape = Nothing
    Public MousePoint As PointF
    Private meTooL As New TOOL(Me)
    Public LastTooL As New TOOL(Me)
    Public Document As New List(Of BaseShape)
    ''' <summary>
    ''' Maps drawing to client pixels as x' = x + 30 and y' = 550 - y, so drawing point (0,0) sits
    ''' at pixel (30,550) and Y grows upward.
    ''' </summary>
    Private newMatrix As Matrix = New System.Drawing.Drawing2D.Matrix(1, 0, 0, -1, 30, 550)
    Public HitRect As RectangleF
    Private OldMouse As PointF
    Private MouseMovePoint As Point
    Private scaleNum As Single = 1

    Public Sub New()
        InitializeComponent()

    End Sub

    Private Sub SmallCAD_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AllocateBuffer()
        ' Background erasing is switched off because DrawShap clears and fills the whole buffer
        ' itself.
        SetStyle(ControlStyles.Opaque Or ControlStyles.AllPaintingInWmPaint, True)
    End Sub
    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        MyBase.OnSizeChanged(e)
        ' A resize to zero width or height keeps the previous buffer.
        If ClientRectangle.Width > 0 And ClientRectangle.Height > 0 Then
            AllocateBuffer()
        End If
    End Sub

    ''' <summary>Frees the old buffer and its graphics, if any, and allocates both for the client area.</summary>
    Private Sub AllocateBuffer()
        ' The old buffer and graphics are disposed before reallocating so each resize does not
        ' leave them behind. The new buffer matches the current ClientRectangle.
        If _bufferedGraphics IsNot Nothing Then _bufferedGraphics.Dispose()
        If _targetGraphics IsNot Nothing Then _targetGraphics.Dispose()
        _targetGraphics = CreateGraphics()
        _bufferedGraphics = BufferedGraphicsManager.Current.Allocate(_targetGraphics, ClientRectangle)
    End Sub

    Public Event onToolChange(ByVal TL As TOOL)
    Public Property ActiveTool() As TOOL
        Get
            Return meTooL
        End Get
        Set(value As TOOL)
            meTooL = value
            ' Handlers receive the new tool first. The preview is then discarded so the previous
            ' tool's half-built shape is not carried over, and the redraw removes it from the
            ' screen.
            RaiseEvent onToolChange(value)
            DrawBase = Nothing
            DrawShap()
        End Set
    End Property

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)
    End Sub
    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        OldMouse = GetMousePoint(e.X, e.Y)
        If e.Button <> MouseButtons.Middle Then
            ' Iterating backwards keeps indexes valid across RemoveAt. Tag is an Object, so Text
            ' and Show are resolved at run time on whatever shape the box is tagged with. A
            ' middle-button press leaves open edit boxes in place.
            If Controls.Count > 0 Then
                For i As Integer = Controls.Count - 1 To 0 Step -1
                    If TypeOf Controls.Item(i) Is TextBox AndAlso Not Controls.Item(i).Tag Is Nothing Then
                        Controls.Item(i).Tag.Text = Controls.Item(i).Text
                        Controls.Item(i).Tag.Show = DrawType.Normal
                        Controls.RemoveAt(i)
                    End If
                Next
            End If
        End If
        ' The tool runs after the commit, so a box that DrawText_TooL opens is not removed by this
        ' same click.
        ActiveTool.MouseDown(e)
        MyBase.OnMouseDown(e)

    End Sub
    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        ActiveTool.MouseUp(e)
    End Sub
    Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        ActiveTool.MouseDoubleClick(e)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        DrawShap()
    End Sub

    Public Event EndDrawShap(ByVal g As Graphics, ByVal Z As Single)
    Public Event StartDrawShap(ByVal g As Graphics, ByVal Z As Single)

    Public Sub DrawShap()
        ' If either dimension is 50 pixels or less, nothing is drawn or rendered.
        If Width > 50 And Height > 50 Then
            _bufferedGraphics.Graphics.Clear(BackColor)
            ' The base transform is reset to newMatrix every frame. The 1/Zoom scale is applied
            ' inside a container so EndContainer restores the unscaled state; Zoom 2 halves
            ' everything drawn.
            _bufferedGraphics.Graphics.Transform = newMatrix
            Dim content As GraphicsContainer = _bufferedGraphics.Graphics.BeginContainer
            _bufferedGraphics.Graphics.ScaleTransform(1 / Zoom, 1 / Zoom)
            RaiseEvent StartDrawShap(_bufferedGraphics.Graphics, Zoom)
            If Not Document Is Nothing Then
                For Each shap As BaseShape In Document
                    shap.Draw(_bufferedGraphics.Graphics, Zoom)
                Next
            End If
            If Not DrawBase Is Nothing Then
                DrawBase.Draw(_bufferedGraphics.Graphics, Zoom)
            End If
            RaiseEvent EndDrawShap(_bufferedGraphics.Graphics, Zoom)
            _bufferedGraphics.Graphics.EndContainer(content) '结束形状容器
            ' Copies the finished buffer to the control's graphics in one step.
            _bufferedGraphics.Render()
        End If

    End Sub

    Public Sub SetControl()
        If Me.Controls.Count > 0 Then
            For i As Integer = 0 To Me.Controls.Count - 1
                ' Each child control tagged with a Y_Text or Y_Point is repositioned by its shape,
                ' with a redraw after each match.
                If TypeOf Me.Controls(i).Tag Is Y_Text Or TypeOf Me.Controls(i).Tag Is Y_Point Then
                    Me.Controls(i).Tag.SetControl(Me.Controls(i), Me)
                    DrawShap()
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' The added translation keeps scalePoint fixed, since s*p + (1-s)*p = p. Prepending applies it
    ''' in drawing coordinates before the flip and offset, so factor 2 at (10,10) sends (20,10) to
    ''' (30,10). newMatrix changes in place, the same instance is returned, and nothing is redrawn.
    ''' </summary>
    Public Function ScaleByPoint(ByVal scaleFactor As Single, ByVal scalePoint As PointF) As Matrix
        Dim scaleMatrix As New Matrix(scaleFactor, 0, 0, scaleFactor, (1 - scaleFactor) * scalePoint.X, (1 - scaleFactor) * scalePoint.Y)
        newMatrix.Multiply(scaleMatrix, Drawing2D.MatrixOrder.Prepend)

        Return newMatrix
    End Function


    ''' <summary>
    ''' Same as the PointF overload, with the fixed point given as separate coordinates.
    ''' </summary>
    Public Function ScaleByPoint(ByVal scaleFactor As Single, ByVal xx As Single, ByVal yy As Single) As Matrix
        Dim scaleMatrix As New Matrix(scaleFactor, 0, 0, scaleFactor, (1 - scaleFactor) * xx, (1 - scaleFactor) * yy)
        newMatrix.Multiply(scaleMatrix, Drawing2D.MatrixOrder.Prepend)

        Return newMatrix
    End Function


    ''' <summary>
    ''' Inverts newMatrix using only its scale and offset elements (0, 3, 4 and 5), which is valid
    ''' while it has no rotation or shear: x = (px - dx) / sx. With the initial matrix, pixel
    ''' (130,500) maps to (100,50). Zoom is not applied.
    ''' </summary>
    Public Function GetMousePoint(ByVal point As PointF) As PointF
        Dim GetMousePointMatrix As New Matrix(1 / newMatrix.Elements(0), 0, 0, 1 / newMatrix.Elements(3), _
                                             -newMatrix.Elements(4) / newMatrix.Elements(0), _
                                             -newMatrix.Elements(5) / newMatrix.Elements(3))
        Dim GetMousePoints() As PointF = {point}
        GetMousePointMatrix.TransformPoints(GetMousePoints)
        Return GetMousePoints(0)
    End Function


    ''' <summary>
    ''' Same inversion for integer pixel coordinates such as mouse event positions.
    ''' </summary>
    Public Function GetMousePoint(ByVal X As Integer, ByVal Y As Integer) As PointF
        Dim GetMousePointMatrix As New Matrix(1 / newMatrix.Elements(0), 0, 0, 1 / newMatrix.Elements(3), _
                                             -newMatrix.Elements(4) / newMatrix.Elements(0), _
                                             -newMatrix.Elements(5) / newMatrix.Elements(3))
        Dim GetMousePoints() As PointF = {New PointF(X, Y)}
        GetMousePointMatrix.TransformPoints(GetMousePoints)
        Return GetMousePoints(0)
    End Function
    ''' <summary>
    ''' Converts a drawing point to control pixels by offsetting from the drawing point at pixel
    ''' (0,0), multiplying by Zoom and flipping Y. With the initial matrix and Zoom 1, pixel (0,0)
    ''' is drawing (-30,550), so drawing (0,0) gives pixel (30,550).
    ''' </summary>
    Public Function GetFromPoint(ByVal X As Single, ByVal Y As Single) As Point
        Dim fromP As PointF = GetMousePoint(0, 0)
        Dim xx As Single = (X - fromP.X) * Zoom
        Dim yy As Single = (fromP.Y - Y) * Zoom
        GetFromPoint = New Point(CInt(xx), CInt(yy))
    End Function

    ''' <summary>
    ''' Translate prepends, so x and y are in drawing units before the Y flip; a positive y moves
    ''' the content up on screen. The control redraws at once.
    ''' </summary>
    Public Sub MoveMatrix(ByVal x As Single, ByVal y As Single)
        newMatrix.Translate(x, y)
        DrawShap()
    End Sub

End Class
