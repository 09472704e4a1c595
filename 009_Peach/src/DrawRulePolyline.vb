' Replaces the on-screen drawing of polylines that carry xdata for the "fenvilix" application with
' tag value 4. Red ones are drawn as separate segments between vertex pairs. The rest get a wide
' reference line built from a vertex pair near the middle, with optional perpendicular end legs,
' and three text labels offset on either side of it. Any other polyline falls through to the base
' drawing. Xdata item 3 holds a parameter string and item 4 a point whose Y and Z are the leg
' lengths.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Public Class DrawRulePolyline
    Inherits Autodesk.AutoCAD.GraphicsInterface.DrawableOverrule

    Public Overrides Function WorldDraw(ByVal drawable As Autodesk.AutoCAD.GraphicsInterface.Drawable, ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean
        ' The implicit conversion throws if the overrule is ever handed a drawable that is not a
        ' Polyline.
        Dim ent As Polyline = drawable
        Dim rb As ResultBuffer = ent.GetXDataForApplication("fenvilix")
        ' Only polylines whose second xdata item is the 16-bit integer 4 (the host returns 1070
        ' items as Short) are redrawn; all others draw normally.
        If rb IsNot Nothing AndAlso TypeOf rb(1).Value Is Short AndAlso rb(1).Value = 4 Then
            If ent.ColorIndex = 1 Then
                Dim p2 As Point3d
                Dim p1 As Point3d
                Dim i As Integer
                ' Pairs vertices (0,1), (2,3) and so on without joining one pair to the next; with
                ' an odd vertex count the last vertex is left undrawn.
                For i = 0 To ent.NumberOfVertices - 2 Step 2
                    p1 = ent.GetPoint3dAt(i)
                    p2 = ent.GetPoint3dAt(i + 1)
                    wd.Geometry.WorldLine(p1, p2)
                Next
            Else
                Dim dbl As Double
                Dim d As Int32
                Dim BP As Point3d
                Dim JJstr As String
                Dim BZ As String
                '标准段
                BP = rb(4).Value
                Dim B1, B2 As Point3d
                Dim nn As Int32 = ent.NumberOfVertices
                Dim nB As Int32 = 0
                ' Picks the middle pair so that B1 has an even index and B2 the next odd one: 8
                ' vertices give nB=4 and points 4,5; 6 vertices give nB=3, so points 2,3; four or
                ' fewer use points 0,1.
                If nn > 4 Then
                    ' nn / 2 is a Double, so assigning it to Int32 rounds half to even: 5 vertices
                    ' give 2, 7 give 4.
                    nB = nn / 2
                End If
                B1 = ent.GetPoint3dAt(nB)
                B2 = B1
                If nB Mod 2 = 0 Then
                    B2 = ent.GetPoint3dAt(nB + 1)
                Else
                    B1 = ent.GetPoint3dAt(nB - 1)
                End If
                dbl = New X_LineD(B1, B2).GetAngle
                JJstr = rb(3).Value
                Dim vector As Vector3d = B2 - B1
                Dim yi As Int32 = 1
                ' For any vector pointing left or straight down, both branches end up negating X
                ' and Y, so label text never reads upside down; yi=-1 then swaps which side the
                ' perpendicular offsets fall on.
                If vector.X <= 0 And Not (vector.X = 0 And vector.Y > 0) Then
                    If vector.X < 0 And vector.Y > 0 Then
                        vector = New Vector3d(Math.Abs(vector.X), -vector.Y, vector.Z)
                    Else
                        vector = New Vector3d(Math.Abs(vector.X), Math.Abs(vector.Y), vector.Z)
                    End If
                    yi = -1
                End If
                Dim pp As New Polyline
                Dim i As Integer = 0
                If BP.Y <> 0 Then
                    ' (sin dbl, -cos dbl) is the unit normal to a direction at angle dbl, so this
                    ' leg starts BP.Y units off B1 at right angles to the reference line.
                    pp.AddVertexAt(i, New Point2d(B1.X + BP.Y * Math.Sin(dbl) * yi, B1.Y - BP.Y * Math.Cos(dbl) * yi), 0, 35, 35)
                    i = i + 1
                End If

                pp.AddVertexAt(i, New Point2d(B1.X, B1.Y), 0, 35, 35)
                i = i + 1
                pp.AddVertexAt(i, New Point2d(B2.X, B2.Y), 0, 35, 35)
                If BP.Z <> 0 Then
                    i = i + 1
                    pp.AddVertexAt(i, New Point2d(B2.X + BP.Z * Math.Sin(dbl) * yi, B2.Y - BP.Z * Math.Cos(dbl) * yi), 0, 35, 35)
                End If

                ' i now equals the vertex count minus one, which is the segment count to draw: two
                ' to four vertices give one to three segments.
                wd.Geometry.Polyline(pp, 0, i)
                pp.Dispose()
                ' Halved vertex count, rounded half to even like nB, becomes the number prefixed
                ' to the second label.
                d = nn / 2
                '轨道长
                BZ = ""
                Dim lj As Int32 = 0
                If nn > 1 Then
                    ' Length is rounded to a whole number, so BZ holds the first segment length as
                    ' an integer string.
                    lj = New X_LineD(ent.GetPoint3dAt(0), ent.GetPoint3dAt(1)).Length
                    BZ = lj
                End If
                If nn > 3 Then
                    Dim lln As Int32 = New X_LineD(ent.GetPoint3dAt(nn - 1), ent.GetPoint3dAt(nn - 2)).Length
                    ' A last segment that differs by more than 50 is appended after a tilde, e.g.
                    ' "1200~1350".
                    If Math.Abs(lj - lln) > 50 Then
                        BZ = BZ & "~" & lln
                    End If

                End If


                wd.SubEntityTraits.Color = 6

                Dim vbo() As Double = New X_LineD(B1, B2).Middle
                ' Text height comes from the "H" entry of the parameter string, never below 100.
                Dim h As Int32 = CInt(Math.Max(Val(Expression.GetValue(rb(3).Value, "H", False)), 100))
                Dim gn As String = Expression.GetValue(rb(3).Value, "号", False)
                If gn <> "" Then
                    ' This label and the next sit on the side opposite the end legs; this one sits
                    ' farther out (h+80) and is larger (h+50).
                    wd.Geometry.Text(New Point3d(vbo(0) - yi * Math.Sin(dbl) * (h + 80), vbo(1) + yi * Math.Cos(dbl) * (h + 80), 0), ent.Normal, vector, gn, True, GetTextStyle(h + 50))
                End If

                wd.Geometry.[Text](New Point3d(vbo(0) - yi * Math.Sin(dbl) * 40, vbo(1) + yi * Math.Cos(dbl) * 40, 0), ent.Normal, vector, d & New OddsBet(JJstr, False).Text, True, GetTextStyle(Math.Abs(h - 50)))

                ' The length label goes on the same side as the end legs, h+50 from the midpoint.
                Dim ght() As Double = {vbo(0) + (Math.Sin(dbl) * (h + 50) * yi), vbo(1) - (Math.Cos(dbl) * (h + 50) * yi)}

                wd.Geometry.[Text](New Point3d(ght(0), ght(1), 0), ent.Normal, vector, BZ, True, GetTextStyle(h))
            End If
        Else
            ' Only this branch runs the default drawing; tagged polylines return True without it,
            ' so only the custom graphics appear.
            Return MyBase.WorldDraw(drawable, wd)
        End If

        Return True
    End Function
    Private Function GetTextStyle(H As Int32) As Autodesk.AutoCAD.GraphicsInterface.TextStyle
        Dim ts As New Autodesk.AutoCAD.GraphicsInterface.TextStyle
        ts.TextSize = H
        ts.FileName = "romans.shx"
        ' The big font supplies glyphs for Chinese characters such as the "号" label value.
        ts.BigFontFileName = "gbcbig.shx"
        Return ts
    End Function
End Class
