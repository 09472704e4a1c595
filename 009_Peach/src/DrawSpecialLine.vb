' Draws polylines that carry extended data under the "fenvilix" application in a custom way,
' choosing by the type code in item 1. Code 11 draws either separate vertex-pair segments (color
' index 1) or a rebuilt steel line with hooks and up to three text labels placed from items 2, 3,
' 6 and 10. Code 14 draws the normal geometry and then hands off to LangPolyline. GetPolyline
' builds the temporary hooked polyline from a CalSteelLine.Data frame and the hook triples in
' items 4 and 5. Entities without the data, with any other code, or whose handling throws inside
' the Try get the default drawing.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Geometry

Imports Autodesk.AutoCAD.EditorInput
Public Class DrawSpecialLine
    Inherits DrawableOverrule

    Public Overrides Function WorldDraw(drawable As Drawable, wd As WorldDraw) As Boolean
        Dim pline As Polyline = drawable
        Dim Data As ResultBuffer = pline.GetXDataForApplication("fenvilix")
        Try
            If Not Data Is Nothing Then
                If Data(1).Value = 11 Then
                    ' NumOfPoint is the last vertex index, not the count: a polyline with 4
                    ' vertices gives 3 and is drawn custom, while one with 3 or fewer vertices
                    ' gets the default drawing.
                    Dim NumOfPoint As Integer = pline.NumberOfVertices - 1
                    If NumOfPoint < 3 Then
                        Return MyBase.WorldDraw(drawable, wd)
                    End If
                    If pline.ColorIndex = 1 Then

                        ' Vertices are joined in pairs 0–1, 2–3 and so on, with no segment between
                        ' pairs. Stopping at NumOfPoint − 1 keeps i + 1 within range: with 5
                        ' vertices (NumOfPoint 4), segments 0–1 and 2–3 are drawn and vertex 4 is
                        ' left out.
                        For i = 0 To NumOfPoint - 1 Step 2
                            Dim Point1 As Point3d = pline.GetPoint3dAt(i)
                            Dim Point2 As Point3d = pline.GetPoint3dAt(i + 1)
                            wd.Geometry.WorldLine(Point1, Point2)
                        Next
                    Else

                        ' The polyline is reduced to one line, wrapped in a frame that gives its
                        ' angle, scale and end points, and redrawn as the hooked shape.
                        Dim Line As X_LineD = CalSpecialLine.GetLine(pline, Data)

                        Dim Line_SteelSet As New CalSteelLine.Data(Line)
                        Dim poly1 As Polyline = GetPolyline(Line_SteelSet, Data.AsArray)
                        ' The temporary polyline is never added to a database, so it is disposed
                        ' once drawn.
                        wd.Geometry.Polyline(poly1, 0, poly1.NumberOfVertices - 1)
                        poly1.Dispose()
                        ' Each component of arrange switches a label on when it is above 50 and is
                        ' also passed as DrawText's size argument. arrange_G.Z shifts every label
                        ' along the line direction.
                        Dim arrange As Point3d = Data(6).Value
                        Dim arrange_G As Point3d = Data(10).Value
                        Dim Text_A_R As String = Data(2).Value
                        Text_A_R = Text_A_R.Replace("A", "%%130")
                        Text_A_R = Text_A_R.Replace("B", "%%131")
                        Text_A_R = Text_A_R.Replace("C", "%%132")
                        Text_A_R = Text_A_R.Replace("D", "%%133")

                        Dim Text_B_H As String = Data(3).Value
                        Dim Point_Text As Double()
                        Point_Text = Line.Middle
                        If arrange.X > 50 Then
                            ' The length label is taken from the last segment. If the first
                            ' segment differs from it by more than 50, for example 1000 against
                            ' 1200, a second value follows after "~", giving the form "a~b".
                            Dim LenLast As Long = pline.GetPoint2dAt(NumOfPoint - 1).GetDistanceTo(pline.GetPoint2dAt(NumOfPoint))
                            Dim LenFirst As Long = pline.GetPoint2dAt(0).GetDistanceTo(pline.GetPoint2dAt(1))
                            Dim Str As String = CInt(LenLast + GetInteger(LenLast))
                            If Math.Abs(LenFirst - LenLast) > 50 Then
                                Str += "~" + CStr(CInt(LenFirst + GetInteger(LenFirst)))
                            End If
                            ' The text point is the line middle, shifted by arrange_G.Z along the
                            ' line and by (arrange.X + 80) × Scale along (sin, −cos). At angle 0
                            ' this lands below the line. The other two labels use the opposite
                            ' side, at 80 × Scale and (arrange.Y + 150) × Scale.
                            Dim Text_X As Double = Point_Text(0) + Line_SteelSet.CosAngle * arrange_G.Z + (arrange.X + 80) * Line_SteelSet.SinAngle * Line_SteelSet.Scale
                            Dim Text_Y As Double = Point_Text(1) + Line_SteelSet.SinAngle * arrange_G.Z - (arrange.X + 80) * Line_SteelSet.CosAngle * Line_SteelSet.Scale
                            CalSteelLine.DrawText(Line_SteelSet, Str, arrange.X, Text_X, Text_Y, True, wd, 1)
                        End If
                        If arrange.Y > 50 Then
                            Dim Text_X As Double = Point_Text(0) + Line_SteelSet.CosAngle * arrange_G.Z - 80 * Line_SteelSet.SinAngle * Line_SteelSet.Scale
                            Dim Text_Y As Double = Point_Text(1) + Line_SteelSet.SinAngle * arrange_G.Z + 80 * Line_SteelSet.CosAngle * Line_SteelSet.Scale
                            CalSteelLine.DrawText(Line_SteelSet, Text_A_R, arrange.Y, Text_X, Text_Y, True, wd, 1)
                        End If

                        If arrange.Z > 50 Then
                            Dim Text_X As Double = Point_Text(0) + Line_SteelSet.CosAngle * arrange_G.Z - (arrange.Y + 150) * Line_SteelSet.SinAngle * Line_SteelSet.Scale
                            Dim Text_Y As Double = Point_Text(1) + Line_SteelSet.SinAngle * arrange_G.Z + (arrange.Y + 150) * Line_SteelSet.CosAngle * Line_SteelSet.Scale
                            CalSteelLine.DrawText(Line_SteelSet, Text_B_H, arrange.Z, Text_X, Text_Y, True, wd, 1)
                        End If
                    End If

                    ' Returning True without calling the base means only the custom geometry
                    ' appears.
                    Return True
                ElseIf Data(1).Value = 14 Then
                    MyBase.WorldDraw(drawable, wd)
                    ' The base geometry is drawn first, and LangPolyline's return value becomes
                    ' the result.
                    Return LangPolyline.WorldDraw(drawable, wd)
                End If
            End If
        Catch

        End Try
        Return MyBase.WorldDraw(drawable, wd)
    End Function
    Private Function GetTextStyle(H As Integer) As TextStyle

        Dim Text As New TextStyle
        Text.TextSize = H
        Text.FileName = "romans.shx"
        Text.BigFontFileName = "gbcbig.shx"
        Return Text
    End Function
    ''' <summary>
    ''' Vertices go in this order: an optional left hook end, the left hook corner (or a default
    ''' tail), SP, EP, the right hook corner (or a default tail), and an optional right hook end.
    ''' All segments are 40 wide. With angle 0, Scale 1, SP (0,0) and LHook (0,200,0), the corner is
    ''' (0,−200).
    ''' </summary>
    Public Shared Function GetPolyline(Data As CalSteelLine.Data, NV As TypedValue()) As Polyline
        Dim pline As New Polyline
        pline.SetDatabaseDefaults()
        Dim LHook As Point3d = NV(4).Value
        Dim RHook As Point3d = NV(5).Value
        Dim N As Integer = 0
        If Not LHook.Y = 0 Then
            Dim X As Double = Data.SP.X + LHook.Y * Data.SinAngle * Data.Scale - LHook.X * Data.CosAngle
            Dim Y As Double = Data.SP.Y - LHook.Y * Data.CosAngle * Data.Scale - LHook.X * Data.SinAngle
            If Not LHook.Z = 0 Then
                pline.AddVertexAt(N, New Point2d(X - LHook.Z * Data.CosAngle, Y - LHook.Z * Data.SinAngle), 0, 40, 40)
                N += 1
            End If

            pline.AddVertexAt(N, New Point2d(X, Y), 0, 40, 40)
            N += 1
        Else
            ' With no hook Y, the tail starts 100 along the line from the end point and 57 × Scale
            ' on the (−sin, cos) side. At angle 0 with SP (0,0) and EP (1000,0), the tails sit at
            ' (100,57) and (900,57), both pointing inward on the same side.
            pline.AddVertexAt(N, New Point2d(Data.SP.X + Data.CosAngle * 100 - Data.SinAngle * 57 * Data.Scale, Data.SP.Y + Data.SinAngle * 100 + Data.CosAngle * 57 * Data.Scale), 0, 40, 40)
            N += 1
        End If
        pline.AddVertexAt(N, New Point2d(Data.SP.X, Data.SP.Y), 0, 40, 40)
        N += 1
        pline.AddVertexAt(N, New Point2d(Data.EP.X, Data.EP.Y), 0, 40, 40)
        N += 1
        If Not RHook.Y = 0 Then
            Dim X As Double = Data.EP.X + RHook.Y * Data.SinAngle * Data.Scale + RHook.X * Data.CosAngle
            Dim Y As Double = Data.EP.Y - RHook.Y * Data.CosAngle * Data.Scale + RHook.X * Data.SinAngle
            pline.AddVertexAt(N, New Point2d(X, Y), 0, 40, 40)
            N += 1
            If Not RHook.Z = 0 Then
                ' The last vertex is added here, so N is not incremented.
                pline.AddVertexAt(N, New Point2d(X + RHook.Z * Data.CosAngle, Y + RHook.Z * Data.SinAngle), 0, 40, 40)
            End If
        Else
            pline.AddVertexAt(N, New Point2d(Data.EP.X - Data.CosAngle * 100 - Data.SinAngle * 57 * Data.Scale, Data.EP.Y - Data.SinAngle * 100 + Data.CosAngle * 57 * Data.Scale), 0, 40, 40)
        End If
        Return pline
    End Function

End Class
