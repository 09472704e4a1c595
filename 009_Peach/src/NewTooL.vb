''' <summary>
''' Four drawing tools plug into SmallCAD by overriding TOOL's mouse handlers, and they work through
''' its shared DrawBase preview shape. For the line, rectangle and image tools, the first left click
''' creates a zero-length preview at CAD.MousePoint and MouseMove drags its end point. The next left
''' click adds a copy of the preview to CAD.Document. The line tool then restarts the preview from
''' that point so segments chain, while the rectangle and image tools clear DrawBase. The text tool
''' places an empty Y_Text at once and opens an edit box over it. A right click in any tool switches
''' back to CAD.LastTooL.
''' </summary>
Public Class DrawLine_TooL
    Inherits TOOL
    Public Sub New(ByVal SC As SmallCAD)
        MyBase.New(SC)
    End Sub


    Public Overrides Sub MouseDown(e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            If CAD.DrawBase Is Nothing Then
                CAD.DrawBase = New Y_Line(CAD.MousePoint, CAD.MousePoint)
                ' PColor is left as it is on a black background and set to black on any other
                ' background, so the shape contrasts with it.
                If CAD.BackColor <> Color.Black Then
                    CAD.DrawBase.PColor = Color.Black
                End If
            Else
                ' A new shape is built from the preview's points instead of adding DrawBase
                ' itself, so the preview object can keep being reused.
                Dim ab As New Y_Line(CType((CAD.DrawBase), Y_Line).SPoint.Point, CType((CAD.DrawBase), Y_Line).EPoint.Point)
                If CAD.BackColor <> Color.Black Then
                    ab.PColor = Color.Black
                End If
                CAD.Document.Add(ab)
                ' Both ends jump to the click point, so the next segment starts where this one
                ' ended; clicks at (0,0), (10,0) and (10,5) add two lines that share (10,0).
                CType(CAD.DrawBase, Y_Line).SPoint.Point = CAD.MousePoint
                CType(CAD.DrawBase, Y_Line).EPoint.Point = CAD.MousePoint
            End If
        End If
        If e.Button = MouseButtons.Right Then
            ' The ActiveTool setter also sets DrawBase to Nothing and redraws, so an unfinished
            ' preview is dropped.
            CAD.ActiveTool = CAD.LastTooL
        End If
    End Sub
    Public Overrides Sub MouseMove(e As MouseEventArgs)
        If CAD.DrawBase IsNot Nothing Then
            ' Only the end point follows the mouse; the start stays at the first click.
            CType(CAD.DrawBase, Y_Line).EPoint.Point = CAD.MousePoint
        End If
    End Sub

End Class

Public Class DrawRectangle_TooL
    Inherits TOOL

    Public Sub New(ByVal SC As SmallCAD)
        MyBase.New(SC)
    End Sub


    Public Overrides Sub MouseDown(ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            If CAD.DrawBase Is Nothing Then
                CAD.DrawBase = New Y_Rectangle(CAD.MousePoint, CAD.MousePoint)
                If CAD.BackColor <> Color.Black Then
                    CAD.DrawBase.PColor = Color.Black
                End If

            Else
                Dim ab As New Y_Rectangle(CType(CAD.DrawBase, Y_Rectangle).SPoint.Point, CType(CAD.DrawBase, Y_Rectangle).EPoint.Point)
                If CAD.BackColor <> Color.Black Then
                    ab.PColor = Color.Black
                End If
                CAD.Document.Add(ab)
                ' Clearing the preview ends this shape, so the next left click starts a new one
                ' instead of chaining.
                CAD.DrawBase = Nothing
            End If
        End If
        If e.Button = MouseButtons.Right Then
            CAD.ActiveTool = CAD.LastTooL
        End If
    End Sub

    Public Overrides Sub MouseMove(ByVal e As MouseEventArgs)
        If CAD.DrawBase IsNot Nothing Then
            CType(CAD.DrawBase, Y_Rectangle).EPoint.Point = CAD.MousePoint
        End If
    End Sub
End Class

Public Class DrawImage_TooL
    Inherits TOOL

    Public Sub New(ByVal SC As SmallCAD)
        MyBase.New(SC)

    End Sub

    Public Overrides Sub MouseDown(ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            If CAD.DrawBase Is Nothing Then
                CAD.DrawBase = New Y_Image(CAD.MousePoint, CAD.MousePoint)
                If CAD.BackColor <> Color.Black Then
                    CAD.DrawBase.PColor = Color.Black
                End If
            Else
                ' Same two-click pattern as the rectangle tool.
                Dim ab As New Y_Image(CType(CAD.DrawBase, Y_Image).SPoint.Point, CType(CAD.DrawBase, Y_Image).EPoint.Point)
                If CAD.BackColor <> Color.Black Then
                    ab.PColor = Color.Black
                End If
                CAD.Document.Add(ab)
                CAD.DrawBase = Nothing
            End If
        End If
        If e.Button = MouseButtons.Right Then
            CAD.ActiveTool = CAD.LastTooL
        End If
    End Sub

    Public Overrides Sub MouseMove(ByVal e As MouseEventArgs)
        If CAD.DrawBase IsNot Nothing Then
            CType(CAD.DrawBase, Y_Image).EPoint.Point = CAD.MousePoint
        End If
    End Sub
End Class

Public Class DrawText_TooL
    Inherits TOOL

    Sub New(SC As SmallCAD)
        MyBase.New(SC)
    End Sub

    Public Overrides Sub MouseDown(e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            ' The text starts empty with height 20 and is added to the document before editing.
            ' GetTextBox sets its Show to Hit, so Draw skips it while the box covers it.
            Dim ab As New Y_Text("", CAD.MousePoint, 20)
            If CAD.BackColor <> Color.Black Then
                ab.PColor = Color.Black
            End If
            CAD.Document.Add(ab)
            Dim Tb As TextBox = ab.GetTextBox
            ' Overrides the black background that GetTextBox gives the box.
            Tb.BackColor = Color.White
            CAD.Controls.Add(Tb)
            ' SetControl positions and sizes every tagged box over its shape. The width assigned
            ' next then narrows this box until TextChanged resizes it to its contents.
            CAD.SetControl()
            Tb.Width = 20
            ' Selecting all lets typing replace the text right away. The text is written back by
            ' the box's LostFocus handler or by SmallCAD's next non-middle mouse press.
            Tb.Focus()
            Tb.SelectAll()
        End If

        If e.Button = MouseButtons.Right Then
            CAD.ActiveTool = CAD.LastTooL
        End If
    End Sub
End Class
