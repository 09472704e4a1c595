' Lines that carry "fenvilix" extended data are drawn as annotated polylines. The DrawableOverrule
' reads the xdata array: slot 1 is a kind code, slots 2–4 hold text, 5–6 hold end values, 7 holds
' label heights, 8 a distance, and from slot 9 on come joint points. A Data object built from each
' Line supplies the start point, end point, angle sine/cosine and scale used by every placement
' formula. LineRecJig2 previews the same polyline at a picked point. The grip classes draw label
' text, hook-length annotations and circular markers around grip points.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Geometry
Imports System.Drawing
Public Class LineRecJig2
    Inherits DrawJig

    Private m_Pt As Point3d
    Dim Lf As Line

    ''' <summary>
    ''' Offsets subtracted from the picked point to get the preview line's start (X1,Y1) and end
    ''' (X2,Y2); e.g. outPt (1000,500) with X1=0,Y1=0,X2=-2000,Y2=0 gives a line from (1000,500) to
    ''' (3000,500).
    ''' </summary>
    Public X1, Y1, X2, Y2 As Double
    ''' <summary>
    ''' Last picked point, already converted into UCS coordinates by Sampler.
    ''' </summary>
    Public outPt As Point3d
    Dim UPT As Point3d
    ''' <summary>
    ''' Rebuilds the preview from outPt on each redraw, reusing Lf's xdata so the shape matches the
    ''' source line.
    ''' </summary>
    Protected Overrides Function WorldDraw(ByVal draw As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean
        Dim NV() As TypedValue = Lf.XData.AsArray
        Dim NewX1 As New Point3d(outPt.X - X1, outPt.Y - Y1, 0)
        Dim NewX2 As New Point3d(outPt.X - X2, outPt.Y - Y2, 0)
        Dim Data As New Data(New Line(NewX1, NewX2))
        Dim Elmegt As Point3d = NV(5).Value
        Dim Excise As Point3d = NV(6).Value
        ' Both end flags are True, so the preview never suppresses an end the way DrawJoint can.
        Dim L As Polyline = GetPolyline(Data, NV, {True, True})
        L.SetDatabaseDefaults()
        ' Uses the source line's colour index so the preview looks like the real entity.
        draw.SubEntityTraits.Color = CShort(Lf.ColorIndex)
        draw.Geometry.Polyline(L, 0, L.NumberOfVertices - 1)
        L.Dispose()
        Return True
    End Function
    ''' <summary>
    ''' Asks for one insertion point per sample, with a rubber band from UPT.
    ''' </summary>
    Protected Overrides Function Sampler(ByVal prompts As Autodesk.AutoCAD.EditorInput.JigPrompts) As Autodesk.AutoCAD.EditorInput.SamplerStatus
        Dim Editor As Editor = 文档.Editor
        Dim curUCS As Matrix3d = Editor.CurrentUserCoordinateSystem
        Dim joptP As New JigPromptPointOptions(vbLf & "指定插入点 ")
        joptP.UserInputControls = UserInputControls.AcceptOtherInputString
        joptP.BasePoint = UPT.TransformBy(curUCS)
        joptP.UseBasePoint = True
        joptP.Cursor = CursorType.NoSpecialCursor
        Dim prP As PromptPointResult = prompts.AcquirePoint(joptP)
        Dim pt As Point3d = prP.Value
        ' Cancel ends the jig; any other status falls through to the change test.
        If prP.Status = PromptStatus.Cancel Then Return SamplerStatus.Cancel
        ' Returning NoChange when the cursor has not moved avoids redrawing an identical preview.
        If m_Pt <> pt Then
            m_Pt = pt
            ' AcquirePoint returns world coordinates; the inverse UCS transform turns them into
            ' the UCS coordinates that WorldDraw subtracts offsets from.
            outPt = m_Pt.TransformBy(curUCS.Inverse())
            Return SamplerStatus.OK
        Else
            Return SamplerStatus.NoChange
        End If
    End Function

End Class
''' <summary>
''' Grip that draws an optional caption and, for midpoint grips, hook-length labels, before drawing
''' its marker circle.
''' </summary>
Public Class LineGrip
    Inherits GripData
    Public GType As GripType
    Public Index As Integer
    Public TopText As String = ""
    Public TopHeight As Integer = 100
    ''' <summary>
    ''' Y is the hook's perpendicular offset (multiplied by Data.Scale), X shifts the hook back
    ''' along the line, and a non-zero Z adds a further leg whose length is labelled.
    ''' </summary>
    Public LHook As Point3d
    Public RHook As Point3d
    ''' <summary>
    ''' Supplies the endpoints, angle and scale for every offset below; it must be set before
    ''' ViewportDraw runs.
    ''' </summary>
    Public Data As Data
    Public Enum GripType
        标注点
        接头点
        中点
        总长
    End Enum
    Sub New(ByVal pt As Point3d, ByVal tp As GripType, Optional ByVal i As Integer = -1)
        GripPoint = pt
        GType = tp
        Index = i
    End Sub
    Sub New(ByVal pt As Point3d, Optional ByVal i As Integer = -1)
        GripPoint = pt
        Index = i
    End Sub

    Public Overrides Function ViewportDraw(ByVal worldDraw As Autodesk.AutoCAD.GraphicsInterface.ViewportDraw, ByVal entityId As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByVal type As Autodesk.AutoCAD.DatabaseServices.GripData.DrawType, ByVal imageGripPoint As System.Nullable(Of Autodesk.AutoCAD.Geometry.Point3d), ByVal gripSizeInPixels As Integer) As Boolean
        ' Hook labels are drawn only for midpoint grips.
        If GType = GripType.中点 Then
            Dim Kind As Integer = 0
            Dim HookX, HookY As Double
            Dim HookX2, HookY2 As Double
            Dim HookXYV3d As Vector3d
            Dim HookLen As Integer
            Dim HookV3d As Vector3d
            Dim RHookX, RHookY, RHookX2, RHookY2 As Double, RHookLen As Integer
            Dim RHookV3d As Vector3d
            If LHook.Y <> 0 Then
                ' The left hook point sits beside SP, Y*Scale across the line and X back along it;
                ' e.g. a horizontal line, Scale 1, LHook (0,-300,0) gives SP + (0,300).
                HookX = Data.SP.X + (LHook.Y) * Data.SinAngle * Data.Scale - LHook.X * Data.CosAngle
                HookY = Data.SP.Y - (LHook.Y) * Data.CosAngle * Data.Scale - LHook.X * Data.SinAngle
                If LHook.Z <> 0 Then
                    HookX2 = HookX - LHook.Z * Data.CosAngle
                    HookY2 = HookY - LHook.Z * Data.SinAngle
                    HookXYV3d = GetVector3d(New Point3d(HookX2, HookY2, 0), New Point3d(HookX, HookY, 0))
                    worldDraw.Geometry.Text(GetVertical(New Point3d(HookX2, HookY2, 0), New Point3d(HookX, HookY, 0), -80, -50), New Vector3d(0, 0, 1), HookXYV3d, CInt(Math.Abs(LHook.Z)), True, GetTextStyle(50, False))
                End If
                ' The label shows the rounded distance from the hook point to SP.
                HookLen = CInt(New Point2d(HookX, HookY).GetDistanceTo(New Point2d(Data.SP.X, Data.SP.Y)))
                HookV3d = GetVector3d(New Point3d(HookX, HookY, 0), Data.SP)
                worldDraw.Geometry.Text(GetVertical(New Point3d(HookX, HookY, 0), Data.SP, 30, -50), New Vector3d(0, 0, 1), HookV3d, HookLen, True, GetTextStyle(50, False))
            End If
            ' The right hook mirrors the left one at EP, with X and Z extending forward along the
            ' line.
            If RHook.Y <> 0 Then
                RHookX = Data.EP.X + (RHook.Y) * Data.SinAngle * Data.Scale + RHook.X * Data.CosAngle
                RHookY = Data.EP.Y - (RHook.Y) * Data.CosAngle * Data.Scale + RHook.X * Data.SinAngle
                RHookV3d = GetVector3d(Data.EP, New Point3d(RHookX, RHookY, 0))
                RHookLen = CInt(New Point2d(RHookX, RHookY).GetDistanceTo(New Point2d(Data.EP.X, Data.EP.Y)))
                worldDraw.Geometry.Text(GetVertical(Data.EP, New Point3d(RHookX, RHookY, 0), 30, -50), New Vector3d(0, 0, 1), RHookV3d, RHookLen, True, GetTextStyle(50, False))
                If RHook.Z <> 0 Then
                    RHookX2 = RHookX + RHook.Z * Data.CosAngle
                    RHookY2 = RHookY + RHook.Z * Data.SinAngle
                    HookV3d = GetVector3d(New Point3d(RHookX, RHookY, 0), New Point3d(RHookX2, RHookY2, 0))
                    worldDraw.Geometry.Text(GetVertical(New Point3d(RHookX, RHookY, 0), New Point3d(RHookX2, RHookY2, 0), -80, -50), New Vector3d(0, 0, 1), HookV3d, CInt(Math.Abs(RHook.Z)), True, GetTextStyle(50, False))
                End If
            End If
            ' A midpoint grip with Index -1 is annotation only: no caption and no circle.
            If Index = -1 Then Return True
        End If
        If TopText <> "" Then
            ' The caption sits 50 units back along the line and 30 to its left, scaled; e.g.
            ' horizontal, Scale 1: (X-50, Y+30).
            Dim xt As Double = GripPoint.X - (Data.CosAngle * 50 + Data.SinAngle * 30) * Data.Scale
            Dim yt As Double = GripPoint.Y + (Data.CosAngle * 30 - Data.SinAngle * 50) * Data.Scale
            worldDraw.Geometry.Text(New Point3d(xt, yt, 0), New Vector3d(0, 0, 1), Data.ViewDirection, TopText, True, GetTextStyle(TopHeight, False))
        End If
        ' Total-length grips show only their caption and get no circle.
        If GType = GripType.总长 Then Return True
        Dim pixelsPerUnit As Point2d = worldDraw.Viewport.GetNumPixelsInUnitSquare(GripPoint)
        ' Converts the grip size from pixels to drawing units; e.g. size 10 at 2 pixels per unit
        ' gives radius 4.5.
        worldDraw.Geometry.Circle(GripPoint, 0.9 * gripSizeInPixels / pixelsPerUnit.X, worldDraw.Viewport.ViewDirection)
        Return True
    End Function

    ''' <summary>
    ''' isCn selects the big font; every call in this code passes False.
    ''' </summary>
    Private Function GetTextStyle(ByVal H As Double, ByVal isCn As Boolean) As TextStyle
        Dim ts As New TextStyle
        ts.TextSize = H
        ts.FileName = "tssdeng.shx"
        ts.BigFontFileName = If(isCn, "gbcbig.shx", "@extfont2.shx")
        Return ts
    End Function
End Class
''' <summary>
''' Plain grip drawn only as a circle marker; Index defaults to 1.
''' </summary>
Public Class LineDGrip
    Inherits GripData
    Public Index As Integer
    Sub New(ByVal pt As Point3d, Optional ByVal i As Integer = 1)
        GripPoint = pt
        Index = i
    End Sub
    Public Overrides Function ViewportDraw(ByVal worldDraw As Autodesk.AutoCAD.GraphicsInterface.ViewportDraw, ByVal entityId As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByVal type As Autodesk.AutoCAD.DatabaseServices.GripData.DrawType, ByVal imageGripPoint As System.Nullable(Of Autodesk.AutoCAD.Geometry.Point3d), ByVal gripSizeInPixels As Integer) As Boolean
        Dim pixelsPerUnit As Point2d = worldDraw.Viewport.GetNumPixelsInUnitSquare(GripPoint)
        worldDraw.Geometry.Circle(GripPoint, 0.9 * gripSizeInPixels / pixelsPerUnit.X, worldDraw.Viewport.ViewDirection)
        Return True
    End Function
End Class
''' <summary>
''' Overrule that replaces the normal display of Lines carrying the application's xdata.
''' </summary>
Public Class DrawaSteelLine
    Inherits DrawableOverrule
    Public Sub New()
        MyBase.New()
    End Sub
    Public Overrides Function WorldDraw(ByVal drawable As Autodesk.AutoCAD.GraphicsInterface.Drawable, ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean

        Dim lineEnt As Line = DirectCast(drawable, Line)
        Dim xdata As ResultBuffer = lineEnt.GetXDataForApplication("fenvilix")
        ' Lines without this xdata keep their default display.
        If xdata Is Nothing Then Return MyBase.WorldDraw(drawable, wd)
        Try
            Dim NV() As TypedValue = xdata.AsArray
            ' Fewer than five values cannot supply the kind code and text slots, so the default
            ' display is used.
            If NV.Length < 5 Then Return MyBase.WorldDraw(drawable, wd)
            Dim Data As New Data(lineEnt)
            ' Kind 11 returns True without calling the base, so only the polyline and labels
            ' appear, not the Line itself.
            If NV(1).Value = 11 Then
                Dim IsDrawR() As Boolean = DrawJoint(Data, NV, wd)
                Dim L As Polyline = GetPolyline(Data, NV, IsDrawR)
                wd.Geometry.Polyline(L, 0, L.NumberOfVertices - 1)
                L.Dispose()
                Return True
            ElseIf NV(1).Value = 12 Then
                GUClass.WorldDraw(lineEnt, wd)
                Return MyBase.WorldDraw(drawable, wd)
            End If
        Catch

        End Try

        Return MyBase.WorldDraw(drawable, wd)
    End Function

    ''' <summary>
    ''' Draws the mark text, extra text and segment lengths, and returns the left/right end flags
    ''' that GetPolyline receives.
    ''' </summary>
    Private Function DrawJoint(ByVal Data As Data, ByVal NV() As TypedValue, ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean()
        Dim IsDrawL As Boolean = True
        Dim IsDrawR As Boolean = True
        Dim L0 As Integer
        Dim R0 As Integer
        Dim X1 As Double = Data.SP.X
        Dim Y1 As Double = Data.SP.Y
        Dim TextH As Point3d = NV(7).Value
        Dim Dist As Double = NV(8).Value
        Dim X, Y As Double

        ' The mark-text anchor is Dist along the line and 50*Scale to its left.
        X = Data.SP.X + Data.CosAngle * Dist - Data.SinAngle * 50 * Data.Scale
        Y = Data.SP.Y + Data.SinAngle * Dist + Data.CosAngle * 50 * Data.Scale
        Dim NT As String = NV(2).Value
        Dim ET As String = NV(4).Value
        Dim DrawNT As Boolean = True
        ' The TextH heights also act as switches: mark text is drawn only above 5, and ET and
        ' lengths only above 50.
        If TextH.Y > 5 Then
            ' Letters A–D in the mark become %% control codes rendered by the shape font.
            NT = NT.Replace("A", "%%130")
            NT = NT.Replace("B", "%%131")
            NT = NT.Replace("C", "%%132")
            NT = NT.Replace("D", "%%133")
            ' A trailing "&" merges the extra text in front of the mark on one line and stops it
            ' being drawn separately.
            If ET.EndsWith("&") Then
                ET = ET.Substring(0, ET.Length - 1)
                If ET <> "" Then
                    NT = ET & " " & NT
                End If
                DrawNT = False
            End If
            DrawText(Data, NT & NV(3).Value, TextH.Y, X, Y, False, wd, 0.7)
        End If
        ' Otherwise the extra text goes one text height plus 10 further out, above the mark.
        If TextH.Z > 50 Then
            If DrawNT Then
                X -= Data.SinAngle * (TextH.Y + 10) * Data.Scale
                Y += Data.CosAngle * (TextH.Y + 10) * Data.Scale
                DrawText(Data, ET, TextH.Z, X, Y, True, wd, 0.7)
            End If
        End If
        ' Length labels start on the opposite side of the line, (TextH.X+50)*Scale out from SP.
        X = X1 + Data.SinAngle * (TextH.X + 50) * Data.Scale
        Y = Y1 - Data.CosAngle * (TextH.X + 50) * Data.Scale
        Dim ZJ As Double = GetZJ(NV(2).Value)
        L0 = HookLen(NV(5).Value, ZJ)
        R0 = HookLen(NV(6).Value, ZJ)
        If NV.Length > 9 Then
            Dim Kz As Double = 0
            Dim I As Integer = 0
            Dim E As Integer
            For ZI = 9 To NV.Length - 1
                ' Only point entries (code 1010) are joints; each Z1.X is the distance from the
                ' previous joint.
                If NV(ZI).TypeCode = 1010 Then
                    Dim Z1 As Point3d = NV(ZI).Value
                    ' A first joint under 300 from the start clears the left-end flag.
                    If I = 0 And Z1.X < 300 Then IsDrawL = False
                    X1 = X1 + Data.CosAngle * Z1.X
                    Y1 = Y1 + Data.SinAngle * Z1.X
                    Dim NL() As Polyline = GetPolyline(Data, X1, Y1, Z1)
                    For LI As Integer = 0 To NL.Length - 1
                        NL(LI).SetDatabaseDefaults()
                        wd.Geometry.Polyline(NL(LI), 0, NL(LI).NumberOfVertices - 1)
                        NL(LI).Dispose()
                    Next
                    If TextH.X > 50 Then
                        Dim jt As Double = Z1.Z / 2
                        X += Data.CosAngle * Z1.X
                        Y += Data.SinAngle * Z1.X
                        ' Each segment length counts half of each adjoining overlap (Z1.Z/2); e.g.
                        ' joints at 1000 and then 2000 further on, overlaps 400: T=1200 labelled
                        ' at 600, then T=2400 labelled at 2000.
                        Dim T As Integer = Z1.X + Kz + jt
                        Dim Off As Double = jt - T / 2
                        Kz = jt
                        ' Zero or negative lengths are not labelled.
                        If T > 0 Then
                            DrawText(Data, T, TextH.X, X + Data.CosAngle * Off, Y + Data.SinAngle * Off, False, wd, 0.7)
                        End If
                    End If
                    I += 1
                End If
            Next
            ' E runs from the start of the last overlap to EP; e.g. EP at 5000, last joint at 3000
            ' with Kz 200: E=2200.
            E = Data.EP.DistanceTo(New Point3d(X1 - Data.CosAngle * Kz, Y1 - Data.SinAngle * Kz, 0))
            ' A last joint under 300 from EP clears the right-end flag.
            If E - Kz < 300 Then IsDrawR = False
            ' Places the final label mid-segment: 2200/2-200=900 past the last joint, i.e. 3900.
            Dim FLen As Double = E / 2 - Kz
            If E > 0 And TextH.X > 50 Then
                DrawText(Data, E, TextH.X, X + Data.CosAngle * FLen, Y + Data.SinAngle * FLen, False, wd, 0.7)
            End If
        Else
            If TextH.X > 50 Then
                ' With no joint slots the whole rounded line length is labelled, Dist along the
                ' line.
                Dim L As Long = Data.EP.DistanceTo(Data.SP)
                X += Data.CosAngle * Dist
                Y += Data.SinAngle * Dist
                DrawText(Data, L, TextH.X, X, Y, False, wd, 0.7)
            End If
        End If
        Return {IsDrawL, IsDrawR}

    End Function

End Class
