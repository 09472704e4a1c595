' Adds custom grips to steel-bar lines and edits the bar's XData when those grips are dragged.
' GetGripPoints reads the "fenvilix" XData: position 1 must hold 11, 5 and 6 hold the hook points,
' 7 holds the text size, 8 holds the 标注点 distance, and from 9 on there are 1010 joint points. It
' lays out LineGrip and LineDGrip markers from these values. MoveGripPointsAt tells the two grip
' kinds apart by grips(0) and rewrites the XData. After a base move, it calls the shared
' SetXDataAt, which re-lays the joints against the line's new length.
Imports Autodesk.AutoCAD.DatabaseServices
Imports adm = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Geometry

Public Class GripSteelLine
    Inherits Autodesk.AutoCAD.DatabaseServices.GripOverrule


    ''' <summary>
    ''' Custom grips are added first and the base grips last. Any exception goes to the empty Catch,
    ''' which ends the custom grips early but still falls through to the base grips.
    ''' </summary>
    Public Overrides Sub GetGripPoints(ByVal entity As Autodesk.AutoCAD.DatabaseServices.Entity, ByVal grips As Autodesk.AutoCAD.DatabaseServices.GripDataCollection, ByVal curViewUnitSize As Double, ByVal gripSize As Integer, ByVal curViewDir As Autodesk.AutoCAD.Geometry.Vector3d, ByVal bitFlags As Autodesk.AutoCAD.DatabaseServices.GetGripPointsFlags)
        Dim dL As Line = entity
        Dim DBhaveHook As Boolean = False
        Dim XRds As ResultBuffer = dL.GetXDataForApplication("fenvilix")

        Try
            If XRds Is Nothing = False Then
                Dim TVS() As TypedValue = XRds.AsArray

                ' Buffers shorter than 5 get only the base grips. Fewer than 9 values make the
                ' index reads below throw, and that exception lands in the Catch.
                If TVS.Length < 5 Then
                    MyBase.GetGripPoints(entity, grips, curViewUnitSize, gripSize, curViewDir, bitFlags)
                    Exit Sub
                End If
                Dim CData As CalSteelLine.Data = New CalSteelLine.Data(dL)
                If TVS(1).Value = 11 Then
                    DBhaveHook = True

                    ' A nonzero Y on the hook point adds a LineDGrip 200 units beyond that end
                    ' along the line. MoveGripPointsAt flips the sign of that Y on drag.
                    If TVS(5).Value.Y <> 0 Then
                        grips.Add(New LineDGrip(New Point3d(CData.SP.X - CData.CosAngle * 200, CData.SP.Y - CData.SinAngle * 200, 0), 1))
                    End If
                    If TVS(6).Value.Y <> 0 Then
                        grips.Add(New LineDGrip(New Point3d(CData.EP.X + CData.CosAngle * 200, CData.EP.Y + CData.SinAngle * 200, 0), 2))
                    End If

                    Dim ZJ As Double = TVS(8).Value
                    Dim ZJYS As Point3d = TVS(7).Value
                    Dim XL, YL As Double

                    ' The 标注点 grip sits ZJ along the line and 150*Scale to its left, using the
                    ' (-sin, cos) normal.
                    XL = CData.SP.X + CData.CosAngle * ZJ - CData.SinAngle * 150 * CData.Scale
                    YL = CData.SP.Y + CData.SinAngle * ZJ + CData.CosAngle * 150 * CData.Scale
                    grips.Add(New LineGrip(New Point3d(XL, YL, 0), LineGrip.GripType.标注点))

                    Dim zj1 As Double = CalSteelLine.GetZJ(TVS(2).Value)

                    Dim HL As Integer = CalSteelLine.HookLen(TVS(5).Value, zj1)

                    Dim HR As Integer = CalSteelLine.HookLen(TVS(6).Value, zj1)

                    ' JSL starts as the full length, and each joint's X is taken off it, so after
                    ' the loop it holds the tail past the last joint.
                    Dim JSL As Double = GetDbLineLength(dL)
                    Dim I As Integer

                    If TVS.Length > 9 Then

                        ' Joint grips start 150*Scale to the right of the start point, using the
                        ' (sin, -cos) normal. Each joint's X advances them along the line, so X is
                        ' the length since the previous joint, not an absolute position.
                        XL = CData.SP.X + CData.SinAngle * 150 * CData.Scale
                        YL = CData.SP.Y - CData.CosAngle * 150 * CData.Scale
                        Dim RJL As Point3d
                        Dim LastRJ As Point3d? = Nothing
                        Dim rjbl As LineGrip
                        Dim C As Integer = 0
                        For i = 9 To TVS.Length - 1
                            If TVS(i).TypeCode = 1010 Then
                                RJL = TVS(i).Value

                                LastRJ = RJL
                                JSL -= RJL.X
                                XL = XL + CData.CosAngle * RJL.X
                                YL = YL + CData.SinAngle * RJL.X

                                ' The grip index is the value's offset past position 9.
                                ' MoveGripPointsAt compares it with its running count of 1010
                                ' entries.
                                rjbl = New LineGrip(New Point3d(XL, YL, 0), LineGrip.GripType.接头点, i - 9)
                                If RJL.Z > 0 Then
                                    rjbl.TopText = CStr(CInt(RJL.Z))
                                    rjbl.TopHeight = 50
                                    rjbl.Data = CData
                                End If
                                grips.Add(rjbl)

                                ' The first segment gets a 总长 label only when the left hook has
                                ' length. For example, X=3000 and Z=40 give ylen 3020, so with
                                ' HL=100 the text reads 3120. Assigning to Integer rounds ylen.
                                If C = 0 And HL > 0 Then

                                    Dim ylen As Integer = RJL.X + RJL.Z / 2
                                    Dim xwz, ywz As Double

                                    ' The label is centred on half the segment, pulled back by
                                    ' ZJYS.X*Scale, and pushed (120+2*ZJYS.X)*Scale to the right.
                                    xwz = CData.SP.X + CData.CosAngle * (ylen / 2 - ZJYS.X * CData.Scale) + CData.SinAngle * (120 + ZJYS.X * 2) * CData.Scale
                                    ywz = CData.SP.Y + CData.SinAngle * (ylen / 2 - ZJYS.X * CData.Scale) - CData.CosAngle * (120 + ZJYS.X * 2) * CData.Scale

                                    Dim T As New LineGrip(New Point3d(xwz, ywz, 0), LineGrip.GripType.总长)
                                    T.TopText = ylen + HL

                                    T.TopHeight = ZJYS.X
                                    T.Data = CData

                                    grips.Add(T)
                                End If
                                C += 1
                            End If


                        Next
                        ' The tail label is measured back from the end point. It is shown only
                        ' when joints exist, a positive tail is left and the right hook has
                        ' length.
                        If LastRJ.HasValue AndAlso JSL > 0 AndAlso HR > 0 Then

                            Dim RP As Point3d = LastRJ.Value

                            Dim ylen As Integer = JSL + RP.Z / 2

                            Dim xwz, ywz As Double

                            xwz = CData.EP.X - CData.CosAngle * (ylen / 2 + ZJYS.X * CData.Scale) + CData.SinAngle * (120 + ZJYS.X * 2) * CData.Scale
                            ywz = CData.EP.Y - CData.SinAngle * (ylen / 2 + ZJYS.X * CData.Scale) - CData.CosAngle * (120 + ZJYS.X * 2) * CData.Scale

                            Dim T As New LineGrip(New Point3d(xwz, ywz, 0), LineGrip.GripType.总长)
                            T.TopText = ylen + HR

                            T.TopHeight = ZJYS.X
                            T.Data = CData

                            grips.Add(T)
                        End If

                    Else '无接头钢筋
                        ' With no joints, one 总长 label gives the length plus both hook lengths.
                        ' For example, 6000+100+150 gives 6250.
                        If HL > 0 Or HR > 0 Then
                            XL = CData.SP.X + CData.CosAngle * (ZJ - ZJYS.X * CData.Scale) + CData.SinAngle * (100 + ZJYS.X * 2) * CData.Scale
                            YL = CData.SP.Y + CData.SinAngle * (ZJ - ZJYS.X * CData.Scale) - CData.CosAngle * (100 + ZJYS.X * 2) * CData.Scale

                            Dim T As New LineGrip(New Point3d(XL, YL, 0), LineGrip.GripType.总长)
                            T.TopText = CStr(CInt(JSL + HL + HR))
                            T.TopHeight = ZJYS.X
                            T.Data = CData
                            grips.Add(T)
                        End If
                    End If
                    If DBhaveHook Then
                        ' The 中点 grip carries both hook points and CData so its display can show
                        ' them.
                        Dim ZD As New LineGrip(New Point3d((CData.SP.X + CData.EP.X) / 2, (CData.SP.Y + CData.EP.Y) / 2, 0), LineGrip.GripType.中点)
                        ZD.LHook = TVS(5).Value
                        ZD.RHook = TVS(6).Value
                        ZD.TopHeight = 50
                        ZD.Data = CData
                        grips.Add(ZD)

                    End If
                End If
            End If
        Catch
        End Try

        MyBase.GetGripPoints(entity, grips, curViewUnitSize, gripSize, curViewDir, bitFlags)

    End Sub
    ''' <summary>
    ''' Only grips(0) is examined. A LineGrip drag edits XData and returns before the base move, so
    ''' the line itself is not moved.
    ''' </summary>
    Public Overrides Sub MoveGripPointsAt(ByVal entity As Autodesk.AutoCAD.DatabaseServices.Entity, ByVal grips As Autodesk.AutoCAD.DatabaseServices.GripDataCollection, ByVal offset As Autodesk.AutoCAD.Geometry.Vector3d, ByVal bitFlags As Autodesk.AutoCAD.DatabaseServices.MoveGripPointsFlags)
        Dim dL As Line = entity
        Dim XRds As ResultBuffer = dL.GetXDataForApplication("fenvilix")

        If TypeOf grips.Item(0) Is LineGrip Then
            If XRds Is Nothing = False Then

                Dim Grip As LineGrip = grips(0)

                Dim TVS() As TypedValue = XRds.AsArray
                Dim CData As CalSteelLine.Data = New CalSteelLine.Data(dL)
                If TVS(1).Value = 11 Then

                    Select Case Grip.GType
                        Case LineGrip.GripType.标注点
                            ' The offset is projected onto the line direction, so only motion
                            ' along the bar shifts ZJ. 1070-30 is 1040, the XData real code, which
                            ' keeps ZJ a double.
                            Dim ZJ As Double = TVS(8).Value + offset.X * CData.CosAngle + offset.Y * CData.SinAngle

                            dL.XData = CalSteelLine.SetXDataAt(TVS, 8, New TypedValue(1070 - 30, ZJ))
                            Exit Sub
                        Case LineGrip.GripType.接头点
                        Case Else

                            Exit Sub

                    End Select
                    ' XW is the along-line part of the drag. It is added only to the dragged
                    ' joint's X, so later joints keep their lengths and shift with it.
                    Dim XW As Double = offset.X * CData.CosAngle + offset.Y * CData.SinAngle

                    Dim JTL As Point3d

                    Dim C As Integer = 0


                    Dim RJList As New List(Of Point3d)

                    For i = 9 To TVS.Length - 1
                        If TVS(i).TypeCode = 1010 Then
                            JTL = TVS(i).Value
                            If Grip.Index = C Then
                                JTL = New Point3d(JTL.X + XW, JTL.Y, JTL.Z)

                            End If
                            RJList.Add(JTL)
                            C += 1

                        End If

                    Next

                    Dim zj1 As Double = CalSteelLine.GetZJ(TVS(2).Value)
                    Dim HL As Integer = CalSteelLine.HookLen(TVS(5).Value, zj1)


                    ' Position 8 makes SetXDataAt keep values 0 to 8 and rebuild every joint from
                    ' RJList.
                    SetXDataAt(dL, TVS, 8, RJList, GetDbLineLength(dL), HL)
                End If
            End If
            Exit Sub
        ElseIf TypeOf grips.Item(0) Is LineDGrip Then
            Dim Grip As LineDGrip = grips(0)
            ' Index 1 is the start hook and 2 the end hook. Negating Y toggles whether
            ' GetGripPoints shows that hook's grip.
            If Grip.Index = 1 Then
                Dim JL As Point3d = XRds(5).Value
                JL = New Point3d(JL.X, JL.Y * -1, JL.Z)
                dL.XData = CalSteelLine.SetXDataAt(XRds.AsArray, 5, New TypedValue(1010, JL))
            ElseIf Grip.Index = 2 Then
                Dim JL As Point3d = XRds(6).Value
                JL = New Point3d(JL.X, JL.Y * -1, JL.Z)
                dL.XData = CalSteelLine.SetXDataAt(XRds.AsArray, 6, New TypedValue(1010, JL))
            End If

        End If

        ' Custom grips are removed backwards so the remaining indices stay valid. The base move
        ' then handles only the standard grips.
        For i = grips.Count - 1 To 0 Step -1
            If TypeOf grips.Item(i) Is LineGrip Or TypeOf grips.Item(i) Is LineDGrip Then
                grips.Remove(grips(i))
            End If
        Next

        MyBase.MoveGripPointsAt(entity, grips, offset, bitFlags)

        If XRds Is Nothing = True Then '如果不是主要线
            Exit Sub
        End If

        ' A line shorter than 50 after the move is reset to 100 along X from its start point.
        If GetDbLineLength(dL) < 50 Then
            dL.EndPoint = New Point3d(dL.StartPoint.X + 100, dL.StartPoint.Y, 0)
        End If

        ' The XData is read again after the move, and the joints are re-laid against the new length.
        Dim TVS1() As TypedValue = dL.GetXDataForApplication("fenvilix").AsArray


        ' Only buffers with joint slots are re-laid. The hook length again comes from position 5,
        ' so the first segment includes the left hook.
        If TVS1.Length > 9 Then

            Dim RJList As New List(Of Point3d)
            Dim JL As Point3d


            Dim C As Integer = 0
            For i = 9 To TVS1.Length - 1
                If TVS1(i).TypeCode = 1010 Then
                    JL = TVS1(i).Value
                    RJList.Add(JL)
                    C += 1

                End If

            Next

            Dim zj1 As Double = CalSteelLine.GetZJ(TVS1(2).Value)

            Dim HL As Integer = CalSteelLine.HookLen(TVS1(5).Value, zj1)

            SetXDataAt(dL, TVS1, 8, RJList, GetDbLineLength(dL), HL)
        End If
    End Sub
    ''' <summary>
    ''' Value(0) through Value(i) are copied unchanged and the old joints after i are dropped. Each
    ''' Jlist point is then re-checked in order, using X as segment length, Y as a flag and Z as the
    ''' overlap width, and the buffer replaces the entity's XData.
    ''' </summary>
    Public Shared Sub SetXDataAt(ByVal W As Entity, ByVal Value() As TypedValue, ByVal i As Int32, ByVal Jlist As List(Of Point3d), ByVal Length As Double, ByVal Lg As Integer)

        Dim NewRd As New ResultBuffer

        For n = 0 To Value.Length - 1
            NewRd.Add(Value(n))
            If n = i Then Exit For
        Next

        Dim YLen, ZJ, ZZJ, XZJ, XB As Double
        Dim YB As Boolean = False

        ZZJ = 0
        XZJ = 0
        For x = 0 To Jlist.Count - 1
            ZJ = Jlist(x).Z / 2
            ' YLen is the segment's clear length once half of this overlap and half of the
            ' previous written one are removed. Segments below -100 are skipped.
            YLen = Jlist(x).X - ZJ - XZJ
            If YLen < -100 Then Continue For

            ' A short segment with flag 1 or 2 is kept once, as a zero-length joint, and only
            ' while no joint has been written yet.
            If YLen < 100 And YB = False And (Jlist(x).Y = 1 Or Jlist(x).Y = 2) Then

                Jlist(x) = New Point3d(0, Jlist(x).Y, Jlist(x).Z)
                NewRd.Add(New TypedValue(1010, Jlist(x)))
                YB = True
            ElseIf YLen >= 100 Then

                ' The first joint also counts the left hook length Lg.
                XB = CalSteelLine.GetInt(Jlist(x).X + ZJ + XZJ + If(x = 0, Lg, 0))
                Jlist(x) = New Point3d(Jlist(x).X + XB, Jlist(x).Y, Jlist(x).Z)

                ZZJ += Jlist(x).X
                ' J is how far this joint plus half its overlap reaches past the line end. At -100
                ' or below, it fits and its half overlap is carried forward.
                Dim J As Double = ZZJ - Length + ZJ
                If J <= -100 Then

                    XZJ = ZJ
                    NewRd.Add(New TypedValue(1010, Jlist(x)))
                    YB = True
                Else
                    If (Jlist(x).Y = 1 Or Jlist(x).Y = 2) = False Then Exit For

                    ' A joint ending within 100 of the end is clamped. For example, with Length
                    ' 9000, earlier joints summing to 6000, X 2950 and ZJ 20, J is -30, so X
                    ' becomes 3000 and the loop stops. Any later joint is dropped.
                    If J < 100 Then

                        ZZJ -= Jlist(x).X
                        ZZJ = Length - ZZJ

                        Jlist(x) = New Point3d(ZZJ, Jlist(x).Y, Jlist(x).Z)

                        NewRd.Add(New TypedValue(1010, Jlist(x)))


                        Exit For
                    End If
                    Exit For

                End If

            End If

        Next
        W.XData = NewRd
    End Sub
End Class
