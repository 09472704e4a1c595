' Draws closed polylines tagged with "fenvilix" extended data as hatched regions with an optional
' text label on a light band. WorldDraw reads the tag and lets the normal polyline draw first. It
' then adds an ANSI37 hatch bounded by the polyline itself. When the stored text is not empty, it
' places a label from the first vertex plus a stored offset.
Imports Autodesk.AutoCad.DatabaseServices
Imports Autodesk.AutoCad.GraphicsInterface
Imports Autodesk.AutoCad.Geometry
Imports Autodesk.AutoCad.Colors

'''' <summary>
'''' 自定制 Drawable 对象
'''' </summary>
Public Class MBClassDraw
    Inherits DrawableOverrule
    ''' <summary>
    ''' The drawable is assumed to be a Polyline, and the cast on the next line fails for anything
    ''' else. Returning True tells AutoCAD that no further viewport drawing is needed.
    ''' </summary>
    Public Overrides Function WorldDraw(ByVal drawable As Autodesk.AutoCad.GraphicsInterface.Drawable, ByVal wd As Autodesk.AutoCad.GraphicsInterface.WorldDraw) As Boolean

        Dim pl As Polyline = drawable
        Dim buff = pl.GetXDataForApplication("fenvilix")
        'Overrule需优先执行，否则在其后的所有操作均会被优先，这其中包括文字和线
        MyBase.WorldDraw(drawable, wd)
        ' Index 1 must hold the marker 30 written by the dialog. Open polylines cannot bound a
        ' hatch, so they get no fill.
        If buff IsNot Nothing AndAlso buff(1).Value = 30 AndAlso pl.Closed Then
            Try
                '获取楼层
                Dim flr As String

                '画填充
                Using h As New Hatch
                    h.Normal = New Vector3d(0, 0, 1)
                    h.PatternScale = 40
                    h.SetHatchPattern(HatchPatternType.PreDefined, "ANSI37")
                    h.Color = pl.Color
                    Dim objIds As New ObjectIdCollection
                    objIds.Add(pl.ObjectId)
                    ' The loop refers to the polyline by ObjectId, so the polyline must already be
                    ' in a database.
                    h.AppendLoop(HatchLoopTypes.External, objIds)
                    wd.Geometry.Draw(h)
                End Using


                flr = buff(4).Value
                If (Not String.IsNullOrEmpty(flr)) Then
                    '文字定位
                    Dim textpoint = pl.GetPoint3dAt(0)
                    Dim off As Point3d = buff(6).Value
                    '文字
                    Dim style As New TextStyle
                    style.TextSize = 200
                    style.Font = New FontDescriptor("宋体", False, False, 0, 0)
                    ' Example: text 600 wide gives middle 300. With the first vertex at
                    ' (1000,2000) and a zero offset, the text starts at (700,1900), centred on the
                    ' vertex and 100 below it.
                    Dim ext = style.ExtentsBox(flr, False, False, wd)
                    Dim middle = (ext.MaxPoint.X - ext.MinPoint.X) / 2
                    textpoint = New Point3d(textpoint.X + off.X - middle, textpoint.Y + off.Y - 100, 0)
                    middle *= 2
                    '底色
                    Dim ply As New Polyline
                    ' With middle doubled to 600, the band runs from x 650 to 1350 at y 2000. Its
                    ' 240 width covers y 1880 to 2120, behind text 200 high.
                    ply.AddVertexAt(0, New Point2d(textpoint.X - 50, textpoint.Y + 100), 0, 240, 240)
                    ply.AddVertexAt(1, New Point2d(textpoint.X + middle + 50, textpoint.Y + 100), 0, 240, 240)
                    ply.Color = Color.FromRgb(255, 0, 0)
                    wd.SubEntityTraits.Color = 7
                    wd.Geometry.Polyline(ply, 0, 1)
                    ply.Dispose()
                    '恢复到pl的Color
                    wd.SubEntityTraits.Color = pl.ColorIndex
                    wd.Geometry.Text(textpoint, New Vector3d(0, 0, 1), New Vector3d(1, 0, 0), flr, True, style)
                    style.Dispose()
                End If
            Catch
            End Try
        End If
        Return True
    End Function
End Class
