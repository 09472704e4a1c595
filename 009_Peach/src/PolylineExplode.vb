' Overrides how polylines that carry XData under a specific application name are exploded, turning
' them into drawing pieces instead of plain segments. Polylines without that XData use the default
' explode. When the second XData entry is 4, a wide polyline with optional end hooks and up to
' three text labels is built from one middle segment. When it is 11, helper classes build the
' polyline and up to three labels are added. Both branches clear the source XData, add their
' pieces to entitySet, and erase the source.
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Dbg = Autodesk.AutoCAD.Geometry
Imports Dbd = Autodesk.AutoCAD.DatabaseServices
Public Class PolylineExplode
    Inherits TransformOverrule

    Public Overrides Sub Explode(entity As Entity, entitySet As DBObjectCollection)
        Dim vTyped = entity.GetXDataForApplication("fenvilix")
        If vTyped Is Nothing Then
            MyBase.Explode(entity, entitySet)
            Exit Sub
        End If
        ' Assumes the overrule only receives polylines; any other entity would fail at this
        ' conversion.
        Dim td As Polyline = entity

        If vTyped(1).Value = 4 Then
            Dim hooks As Point3d, textDir As Vector3d, ptstart, ptend As Point3d
            Dim ue As Int32

            ' Opens the source for write, which is needed both to replace its XData here and to
            ' erase it at the end.
            td.UpgradeOpen()
            td.XData = NullXData()

            hooks = If(vTyped(4).Value, New Point3d())
            ue = td.NumberOfVertices
            Dim i As Int32 = 0
            ' Assigning the Double result of / to Int32 rounds half to even: 5 vertices give i=2,
            ' 7 give 4, 6 give 3. Four or fewer vertices use the first segment.
            If ue > 4 Then i = ue / 2
            ptstart = td.GetPoint3dAt(i)
            ptend = ptstart
            ' The chosen segment always starts at an even vertex: i=3 uses vertices 2 to 3, i=4
            ' uses 4 to 5.
            If i Mod 2 = 0 Then
                ptend = td.GetPoint3dAt(i + 1)
            Else
                ptstart = td.GetPoint3dAt(i - 1)
            End If
            Dim ld As New X_LineD(ptstart, ptend)
            Dim al As Double = ld.GetAngle
            Dim y As String = vTyped(3).Value
            textDir = ptend - ptstart
            Dim sy As Int32 = 1
            ' When the segment points left or straight down, textDir is reversed so the labels read
            ' left to right. sy = -1 then moves the hooks and labels to the other side.
            If textDir.X <= 0 And Not (textDir.X = 0 And textDir.Y > 0) Then
                ' A segment pointing up and left is mirrored to down and right. A segment pointing
                ' down, or down and left, has both components made positive.
                If textDir.X < 0 And textDir.Y > 0 Then
                    textDir = New Vector3d(Math.Abs(textDir.X), -textDir.Y, textDir.Z)
                Else
                    textDir = New Vector3d(Math.Abs(textDir.X), Math.Abs(textDir.Y), textDir.Z)
                End If
                sy = -1
            End If
            Dim objPline As New Polyline
            objPline.SetDatabaseDefaults()
            objPline.Layer = td.Layer
            objPline.Color = td.Color
            i = 0
            ' A nonzero hooks.Y adds a hook at the start, set perpendicular to the segment at that
            ' length. hooks.Z does the same at the end.
            If hooks.Y <> 0 Then
                ' The hook point is offset by hooks.Y·(sin al, −cos al)·sy, so its side flips
                ' whenever sy is −1.
                objPline.AddVertexAt(i, New Point2d(ptstart.X + hooks.Y * Math.Sin(al) * sy, ptstart.Y - hooks.Y * Math.Cos(al) * sy), 0, 35, 35)
                i += 1
            End If
            objPline.AddVertexAt(i, New Point2d(ptstart.X, ptstart.Y), 0, 35, 35)
            i += 1
            objPline.AddVertexAt(i, New Point2d(ptend.X, ptend.Y), 0, 35, 35)
            If hooks.Z <> 0 Then
                i += 1
                objPline.AddVertexAt(i, New Point2d(ptend.X + hooks.Z * Math.Sin(al) * sy, ptend.Y - hooks.Z * Math.Cos(al) * sy), 0, 35, 35)
            End If

            entitySet.Add(objPline)

            ' Uses the same half-to-even rounding as the index above and becomes the prefix of the
            ' middle label.
            Dim px As Int32 = ue / 2
            Dim AM As String = ""
            Dim iL As Int32 = 0

            If ue > 1 Then
                ld = New X_LineD(td.GetPoint3dAt(0), td.GetPoint3dAt(1))
                iL = ld.Length
                AM = iL
            End If
            ' The first segment's length is always shown. The last segment's length is appended
            ' only when the two differ by more than 50: 1200 and 1300 give "1200~1300".
            If ue > 3 Then
                ld = New X_LineD(td.GetPoint3dAt(ue - 1), td.GetPoint3dAt(ue - 2))
                Dim iL1 As Int32 = ld.Length
                If Math.Abs(iL - iL1) > 50 Then
                    AM &= "~" & iL1
                End If
            End If

            ld = New X_LineD(ptstart, ptend)
            Dim ds() As Double = ld.Middle
            ' A missing or non-numeric "H" value gives Val 0, so the height never falls below 100.
            Dim txH As Int32 = Math.Max(Val(Expression.GetValue(vTyped(3).Value, "H", False)), 100)
            Dim pos As Point3d
            Dim sNumber As String = Expression.GetValue(vTyped(3).Value, "号", False)
            If sNumber <> "" Then
                ' With txH=100, the "号" label sits 180 out on the side away from the hooks with
                ' height 150. The next label sits 40 out with height 50. The length label sits 150
                ' out on the hook side with height 100.
                pos = New Dbg.Point3d(ds(0) - sy * Math.Sin(al) * (txH + 80), ds(1) + sy * Math.Cos(al) * (txH + 80), 0)
                entitySet.Add(AddText(sNumber, pos, txH + 50, textDir, td.Layer, td.Color, 0))
            End If
            pos = New Dbg.Point3d(ds(0) - sy * Math.Sin(al) * 40, ds(1) + sy * Math.Cos(al) * 40, 0)
            entitySet.Add(AddText(px & New OddsBet(y, False).Text, pos, Math.Abs(txH - 50), textDir, td.Layer, td.Color, 0))
            Dim dt() As Double = {ds(0) + Math.Sin(al) * (txH + 50) * sy, ds(1) - Math.Cos(al) * (txH + 50) * sy}
            pos = New Dbg.Point3d(dt(0), dt(1), 0)
            entitySet.Add(AddText(AM, pos, txH, textDir, td.Layer, td.Color, 0))
            ' Erasing the source leaves only the generated pieces in the drawing.
            td.Erase(True)

            Exit Sub
        End If

        '当结构线时,画结构线,标标高,标距离,标厚
        If vTyped(1).Value = 11 Then
            ' Here ue is the last vertex index, which equals the segment count. Fewer than three
            ' segments fall back to the default explode.
            Dim ue As Int32 = td.NumberOfVertices - 1
            If ue < 3 Then
                MyBase.Explode(entity, entitySet)
                Exit Sub
            End If
            td.UpgradeOpen()
            td.XData = NullXData()
            Dim D As X_LineD = CalSpecialLine.GetLine(td, vTyped)
            Dim DL As New CalSteelLine.Data(D)
            Dim plSteelLine As Polyline = DrawSpecialLine.GetPolyline(DL, vTyped.AsArray)
            plSteelLine.ColorIndex = td.ColorIndex
            plSteelLine.Layer = td.Layer
            entitySet.Add(plSteelLine)


            ' The X, Y and Z of p1 are the heights of the distance, elevation and thickness
            ' labels. Each label is drawn only when its height exceeds 50. p2.Z shifts every label
            ' along the line.
            Dim p1 As Point3d = If(vTyped(6).Value, New Point3d())
            Dim p2 As Point3d = If(vTyped(10).Value, New Point3d())

            Dim Y As String = vTyped(2).Value
            Expression.RaiseA(Y)
            Dim YD As String = vTyped(3).Value

            Dim ds() As Double = D.Middle

            If p1.X > 50 Then
                Dim gp1 As Point2d = td.GetPoint2dAt(ue - 1)
                ' lt is the last segment's length and lu the first segment's. Both use Math.Round,
                ' which rounds half to even.
                Dim lt As Long = Math.Round(gp1.GetDistanceTo(td.GetPoint2dAt(ue)))
                gp1 = td.GetPoint2dAt(0)
                Dim lu As Long = Math.Round(gp1.GetDistanceTo(td.GetPoint2dAt(1)))

                Dim sr As String = CInt(lt + GetInteger(lt))
                If Math.Abs(lu - lt) > 50 Then sr &= "~" & CInt(lu + GetInteger(lu))


                ' The distance label is pushed (p1.X+80)·Scale to one side of the line. The
                ' elevation and thickness labels go to the opposite side.
                Dim X As Double = ds(0) + DL.CosAngle * p2.Z + (p1.X + 80) * DL.SinAngle * DL.Scale
                Dim Y1 As Double = ds(1) + DL.SinAngle * p2.Z - (p1.X + 80) * DL.CosAngle * DL.Scale
                entitySet.Add(AddText(sr, New Point3d(X, Y1, 0), p1.X, DL.ViewDirection, td.Layer, td.Color, 1)) '标距离
            End If
            If p1.Y > 50 Then
                Dim X As Double = ds(0) + DL.CosAngle * p2.Z - 80 * DL.SinAngle * DL.Scale
                Dim Y1 As Double = ds(1) + DL.SinAngle * p2.Z + 80 * DL.CosAngle * DL.Scale
                entitySet.Add(AddText(Y, New Point3d(X, Y1, 0), p1.Y, DL.ViewDirection, td.Layer, td.Color, 1)) '标高
            End If
            If p1.Z > 50 Then
                ' The thickness label sits beyond the elevation label, p1.Y+150 out rather than
                ' 80.
                Dim X As Double = ds(0) + DL.CosAngle * p2.Z - (p1.Y + 150) * DL.SinAngle * DL.Scale
                Dim Y1 As Double = ds(1) + DL.SinAngle * p2.Z + (p1.Y + 150) * DL.CosAngle * DL.Scale
                entitySet.Add(AddText(YD, New Point3d(X, Y1, 0), p1.Z, DL.ViewDirection, td.Layer, td.Color, 1)) '标厚度
            End If
            td.Erase(True)
            Exit Sub
        End If

        ' Any other type code keeps the default explode and leaves the XData in place.
        MyBase.Explode(entity, entitySet)
    End Sub
End Class
