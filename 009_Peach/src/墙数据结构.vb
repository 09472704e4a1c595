' Builds one wall record from a wall block reference in an AutoCAD drawing and turns it into rebar
' schedule rows. New reads the block's attributes and its first two polylines to get bar length
' strings and shape codes, then stores a rectangle around the wall in drawing coordinates.
' AddStandData keeps only stand bars whose end points fall inside that rectangle. RowData combines
' the horizontal bar rows built by 分解接头 with the kept bars' own rows and, in the upper case, the
' tie rows from GetLago. New must run first, since every other member reads the fields it fills.
Imports System.Math
Imports Autodesk.AutoCAD.DatabaseServices

Public Structure 墙数据结构
    Dim 编号, 配筋1, 配筋2 As String, 墙厚, 层高 As Integer, 基点() As Double
    Dim 角度, 长度 As Double
    ''' <summary>
    ''' One entry per polyline read in New, in the form "startHook+length+endHook"; a side without a
    ''' hook leaves an empty part, e.g. "+3000+".
    ''' </summary>
    Dim 水平筋长度() As String
    Dim StandDataS As List(Of StandData)
    ''' <summary>
    ''' Corners holds four X,Y pairs in drawing coordinates; ShapeCodes holds one two-character code
    ''' per polyline, matching 水平筋长度 by index.
    ''' </summary>
    Dim Corners() As Double, ShapeCodes() As String
    Public Sub New(ByVal Bk As BlockReference, ByVal acTrans As Transaction)
        StandDataS = New List(Of StandData)
        ' Polyline q takes its start hook text from 钩长(q*2) and its end hook text from 钩长(q*2+1).
        Dim 钩长(3) As String, 筋长串(1) As String, 形状码(1) As String
        基点 = {Bk.Position.X, Bk.Position.Y}
        Dim b As AttributeCollection = Bk.AttributeCollection
        Dim l As ObjectId, t As AttributeReference
        ' Tags not listed are ignored; numeric tags go through Val, so text that does not start
        ' with a number reads as 0.
        For Each id In b
            l = id
            t = acTrans.GetObject(l, OpenMode.ForRead)
            Select Case t.Tag
                Case "编号" : 编号 = t.TextString
                Case "墙厚" : 墙厚 = Val(t.TextString)
                Case "长度" : 长度 = Val(t.TextString)
                Case "角度" : 角度 = Val(t.TextString)
                Case "层高" : 层高 = Val(t.TextString)
                Case "钩长1" : 钩长(0) = t.TextString
                Case "钩长2" : 钩长(1) = t.TextString
                Case "钩长3" : 钩长(2) = t.TextString
                Case "钩长4" : 钩长(3) = t.TextString
                Case "间距1" : 配筋1 = t.TextString
                Case "间距2" : 配筋2 = t.TextString
            End Select
        Next
        Dim BTR As BlockTableRecord = acTrans.GetObject(Bk.BlockTableRecord, OpenMode.ForRead)
        Dim BTRenumerator = BTR.GetEnumerator()
        Dim q As Integer = 0
        While BTRenumerator.MoveNext()
            Dim obj = acTrans.GetObject(BTRenumerator.Current, OpenMode.ForRead)
            ' Only the first two Polyline entities met while enumerating the block definition are
            ' read; later ones are skipped.
            If obj.GetType.Name = "Polyline" AndAlso q < 2 Then
                Dim 多段线 As Polyline = obj '多段线对象
                ' Vertices 0 and 3 are hook ends and 1 to 2 is the straight bar, so each polyline
                ' read must have at least four vertices.
                Dim pt0 = 多段线.GetPoint2dAt(0), pt1 = 多段线.GetPoint2dAt(1)
                Dim pt2 = 多段线.GetPoint2dAt(2), pt3 = 多段线.GetPoint2dAt(3)
                Dim 长 = CInt(pt1.GetDistanceTo(pt2))
                Dim L0 As New X_LineD(pt1.X, pt1.Y, pt2.X, pt2.Y), L0f0, L0f1 As Integer
                ' Code "11" needs both hooks and the two cross products, held as Integer, to be
                ' equal, not merely of the same sign; both hooks otherwise give "12", start only
                ' "10", end only "01", none "00".
                L0f0 = L0.CrossProduct({pt0.X, pt0.Y})
                L0f1 = L0.CrossProduct({pt3.X, pt3.Y})
                Dim 起钩 As Boolean = False, 终钩 As Boolean = False
                ' A hook exists where the end vertex differs from its neighbouring bar vertex.
                If pt0 <> pt1 Then 起钩 = True : 筋长串(q) = 钩长(q * 2)
                筋长串(q) &= "+" & 长 & "+"
                If pt3 <> pt2 Then 终钩 = True : 筋长串(q) &= 钩长(q * 2 + 1)
                If 起钩 And 终钩 Then
                    If L0f0 = L0f1 Then
                        形状码(q) = "11"
                    Else
                        形状码(q) = "12"
                    End If
                ElseIf 起钩 And Not 终钩 Then
                    形状码(q) = "10"
                ElseIf Not 起钩 And 终钩 Then
                    形状码(q) = "01"
                Else
                    形状码(q) = "00"
                End If
                q += 1
            End If
        End While
        水平筋长度 = 筋长串
        ' 角度 goes straight into Sin and Cos, so it is in radians. The corners trace a rectangle
        ' reaching 50 past each wall end and 墙厚 to each side of the axis; e.g. 角度 0, 墙厚 200, 长度
        ' 3000 gives (-50,-200), (3050,-200), (3050,200), (-50,200) before 基点 is added.
        Dim a = Sin(角度), b0 = Cos(角度)
        Dim pt(7) As Double
        pt(0) = 墙厚 * a - 50 * b0
        pt(1) = -墙厚 * b0 - 50 * a
        pt(2) = pt(0) + (长度 + 100) * b0
        pt(3) = pt(1) + (长度 + 100) * a
        pt(4) = pt(2) - 墙厚 * 2 * a
        pt(5) = pt(3) + 墙厚 * 2 * b0
        pt(6) = pt(4) - (长度 + 100) * b0
        pt(7) = pt(5) - (长度 + 100) * a
        '为了方便后面判断数据是否在区域内，这里直接将坐标 = 基点 + 平移后的坐标。
        pt(0) += 基点(0) : pt(1) += 基点(1) : pt(2) += 基点(0) : pt(3) += 基点(1)
        pt(4) += 基点(0) : pt(5) += 基点(1) : pt(6) += 基点(0) : pt(7) += 基点(1)
        Corners = pt : ShapeCodes = 形状码
    End Sub
    ''' <summary>
    ''' Stores the bar and returns True only when both sPt and ePt pass isRegional; otherwise the
    ''' list is unchanged.
    ''' </summary>
    Public Function AddStandData(ByVal W As StandData) As Boolean
        If isRegional(W.sPt) And isRegional(W.ePt) Then StandDataS.Add(W) : Return True
        Return False
    End Function
    ''' <summary>
    ''' The point must give a strictly negative cross product against each edge taken in corner
    ''' order, so a point on an edge line fails.
    ''' </summary>
    Public Function isRegional(ByVal Pt() As Double) As Boolean
        If Not New X_LineD(Corners(0), Corners(1), Corners(2), Corners(3)).CrossProduct(Pt) < 0 Then Return False
        If Not New X_LineD(Corners(2), Corners(3), Corners(4), Corners(5)).CrossProduct(Pt) < 0 Then Return False
        If Not New X_LineD(Corners(4), Corners(5), Corners(6), Corners(7)).CrossProduct(Pt) < 0 Then Return False
        If Not New X_LineD(Corners(6), Corners(7), Corners(0), Corners(1)).CrossProduct(Pt) < 0 Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Returns {编号, rows}, each row an Object array {text, count}. isSJ picks the upper (上接) or
    ''' lower (下插) case, Lbf is subtracted from 墙厚 in tie rows, Ll is the lap expression, Ycc the
    ''' longest piece 分解接头 may use, and Ms overrides or adjusts counts.
    ''' </summary>
    Public Function RowData(ByVal Lbf As Integer, ByVal isSJ As Boolean, ByVal Ll As String,
                            ByVal Ycc As Integer, Optional ByVal Ms As Integer = 0)
        Dim result As New List(Of Object)
        Dim ss1 = "{0}|{1}|{2}|{3}|水平筋@"
        Dim 配筋() As String = {配筋1, 配筋2}
        For dd = 0 To 1
            Dim ba1 As New OddsBet(配筋(dd), False)
            If ba1.Rate > 0 Then
                Dim MD = Split(水平筋长度(dd), "+")
                ' A second diameter is passed only when Value2 is positive.
                Dim fzj = If(ba1.Value2 > 0, {ba1.Value1, ba1.Value2}, {ba1.Value1})
                Dim List_Ld_Str As List(Of String) = 分解接头(fzj, Ycc, MD, Ll)
                If ba1.Value2 = 0 Then
                    Dim Sl = 0
                    ' Upper case: Count1 if given, else the count from 层高, plus a negative Ms (-1
                    ' drops one bar). Lower case: a positive Ms replaces the count.
                    If isSJ Then Sl = If(ba1.Count1 > 0, ba1.Count1, 计算水平筋数量(ba1.Rate)) : If Ms < 0 Then Sl += Ms '上接-1根
                    If Not isSJ Then Sl = If(Ms > 0, Ms, If(ba1.Count1 > 0, ba1.Count1, 计算水平筋数量(ba1.Rate))) '下插 自定义根数Ms
                    If List_Ld_Str.Count > 1 And Sl > 1 Then '计算搭接配筋长度
                        ' When 分解接头 returned two variants the bars are shared; Sl / 2 stored as
                        ' Integer rounds halves to even, so Sl 5 gives 2 and 3, Sl 7 gives 4 and
                        ' 3.
                        Dim M As Integer = Sl / 2
                        result.Add({String.Format(ss1, 1, ba1.Kind1 & ba1.Value1, ShapeCodes(dd), List_Ld_Str(0)) & ba1.Rate, M})
                        result.Add({String.Format(ss1, 1, ba1.Kind1 & ba1.Value1, ShapeCodes(dd), List_Ld_Str(1)) & ba1.Rate, Sl - M})
                    Else
                        result.Add({String.Format(ss1, 1, ba1.Kind1 & ba1.Value1, ShapeCodes(dd), List_Ld_Str(0)) & ba1.Rate, Sl})
                    End If
                Else
                    ' The first diameter's row uses Kind1 and List_Ld_Str(0), the second Kind2 and
                    ' List_Ld_Str(1); a count of zero drops its row.
                    Dim M1 = 0, M2 = 0
                    If Ms > 0 Then
                        M1 = If(Ms = 1, 1, Ms * 0.5) : M2 = If(Ms = 1, 0, Ms - M1) '自定义根数Ms 均分M1+M2 = Ms
                    Else
                        If ba1.Count1 > 0 And ba1.Count2 > 0 Then
                            M1 = ba1.Count1 : M2 = ba1.Count2
                        Else
                            ' A missing count is filled so M1 + M2 equals the count from 层高; with
                            ' neither given, that count is halved.
                            Dim rr = 计算水平筋数量(ba1.Rate)
                            If ba1.Count1 > 0 And ba1.Count2 = 0 Then
                                M1 = ba1.Count1 : M2 = rr - M1
                            ElseIf ba1.Count1 = 0 And ba1.Count2 > 0 Then
                                M2 = ba1.Count2 : M1 = rr - M2
                            Else
                                M1 = rr * 0.5 : M2 = rr - M1
                            End If
                        End If
                        ' Ms = -1 comes off the first diameter only; other negative values are
                        ' split between both.
                        If Ms < 0 Then
                            If Ms = -1 Then
                                M1 += Ms '上接-1根
                            Else
                                Dim M As Integer = Ms / 2 : M1 += M : M2 += Ms - M
                            End If
                        End If
                    End If
                    If M1 > 0 Then result.Add({String.Format(ss1, 1, ba1.Kind1 & ba1.Value1, ShapeCodes(dd), List_Ld_Str(0)) & ba1.Rate, M1})
                    If M2 > 0 Then result.Add({String.Format(ss1, 1, ba1.Kind2 & ba1.Value2, ShapeCodes(dd), List_Ld_Str(1)) & ba1.Rate, M2})
                End If
            End If
        Next
        If isSJ Then
            If StandDataS.Count > 0 Then
                For i1 = 0 To StandDataS.Count - 1
                    result.AddRange(StandDataS(i1).上接数据())
                Next
            End If
            result.AddRange(GetLago(Lbf))
        Else
            If StandDataS.Count > 0 Then
                For i1 = 0 To StandDataS.Count - 1
                    result.AddRange(StandDataS(i1).下插数据())
                Next
            End If
        End If
        Return {编号, result}
    End Function
    ''' <summary>
    ''' Bars over 层高 less 100 at spacing JJ: the quotient rounds up only when its fraction exceeds
    ''' 0.45, then one is added; e.g. 层高 3000, JJ 200 gives 14.5, then 15, then 16.
    ''' </summary>
    Private Function 计算水平筋数量(ByVal JJ As Integer) As Integer
        Dim M = (层高 - 100) / JJ, r As Integer = Fix(M)
        If M - r > 0.45 Then r += 1
        r = r + 1
        Return r
    End Function
    Private Function GetLago(ByVal bf As Integer) As List(Of Object)
        Dim result As New List(Of Object)

        Dim list_x As New List(Of Object())
        If StandDataS.Count > 0 Then
            ' Each kept bar is projected onto the wall axis from 基点 along 角度 for 长度, so
            ' overlapping bars can be merged below.
            Dim 墙线 As New X_LineD(基点(0), 基点(1), 基点(0) + 长度 * Cos(角度), 基点(1) + 长度 * Sin(角度))
            For m1 = 0 To StandDataS.Count - 1
                Dim pt = 墙线.RecentlyPt(StandDataS(m1).sPt)
                Dim pt1 = 墙线.RecentlyPt(StandDataS(m1).ePt)
                pt(0) = Round(pt(0)) : pt1(0) = Round(pt1(0))
                ' Each loose bar is reduced to the segment between 墙线.RecentlyPt of its two end
                ' points, with X rounded to whole units.
                list_x.Add({New X_LineD(pt, pt1), StandDataS(m1).Lgo})
            Next
            ' Each live entry absorbs every other entry isIntersect reports as positive, becoming
            ' the segment from the minimum X,Y to the maximum X,Y of both; the absorbed entry is
            ' set to Nothing and skipped. The merged entry keeps its own LAGOUBAO.
            For m1 = 0 To list_x.Count - 1
                Dim obj As Object = list_x(m1)
                If obj IsNot Nothing Then
                    For m2 = 0 To list_x.Count - 1
                        Dim obj1 As Object = list_x(m2)
                        If m1 <> m2 AndAlso obj1 IsNot Nothing Then
                            Dim k1 = obj(0).isIntersect(obj1(0))
                            If k1 > 0 Then
                                Dim MinX As Double = Enumerable.Min(New Object() {obj(0).StartX, obj(0).EndX, obj1(0).StartX, obj1(0).EndX})
                                Dim MinY As Double = Enumerable.Min(New Object() {obj(0).StartY, obj(0).EndY, obj1(0).StartY, obj1(0).EndY})
                                Dim MaxX As Double = Enumerable.Max(New Object() {obj(0).StartX, obj(0).EndX, obj1(0).StartX, obj1(0).EndX})
                                Dim MaxY As Double = Enumerable.Max(New Object() {obj(0).StartY, obj(0).EndY, obj1(0).StartY, obj1(0).EndY})
                                list_x(m2) = Nothing
                                list_x(m1)(0) = New X_LineD(MinX, MinY, MaxX, MaxY)
                            End If
                        End If
                    Next
                    Dim Ldf As LAGOUBAO = list_x(m1)(1)
                    Dim l0 As Double = list_x(m1)(0).Length
                    If Ldf.Rate > 0 And l0 > Ldf.Rate Then
                        Dim LLc = l0 / Ldf.Rate, Sl As Integer = Ldf.EffectiveTimes, HSL0 As Integer : If Ldf.IsMultiply Then Sl /= 2
                        Dim HSL1 As Double = 层高 / Sl, HSL As Integer, Ly As Double
                        HSL = Fix(LLc) : HSL0 = Fix(HSL1) + 1 : If Ldf.IsMultiply Then Ly = HSL1 - Fix(HSL1) : If Ly >= 0.4 Then HSL0 += 1
                        ' 墙厚 - bf is computed before joining, since & binds more loosely than -.
                        Dim Lgo = "4|" & Ldf.Kind & Ldf.Value & "|74220|" & 墙厚 - bf & "|" & Ldf.Remark
                        result.Add({Lgo, CInt(HSL * HSL0)})
                    End If
                End If
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns one text per diameter: "startHook+pieces+endHook+joints" plus a lap suffix, or
    ''' "startHook+length+endHook+" when one piece is enough. Ld holds start hook, straight length
    ''' and end hook; hook and lap expressions are evaluated with d set to the diameter.
    ''' </summary>
    Public Function 分解接头(ByVal ZJ() As Single, ByVal Ycc As Integer, ByVal Ld() As String, ByVal Ll As String) As List(Of String)
        NumEval.Deformation(Ld(0)) : NumEval.Deformation(Ld(1)) : NumEval.Deformation(Ld(2))
        NumEval.Deformation(Ll)
        ' Candidate first-piece lengths, tried in order until the last piece passes its test;
        ' index 0 is a full Ycc piece.
        Dim JJTie() As Integer = {Ycc, 1800, 2250, 3000, 4500, 6000, 1800, 2250, 3000, 1000, 1500}
        ' One diameter with unequal hooks is used twice, the second pass splitting from the other
        ' end, giving two variants.
        If ZJ.Length < 2 And Not Ld(0) = Ld(2) Then ZJ = {ZJ(0), ZJ(0)}
        Dim result As New List(Of String)
        Dim lh As Integer = Val(Ld(1))
        Dim L0X As Integer = 0, L0Y As Integer = 0
        For m1 = 0 To ZJ.Length - 1
            Dim L0 As Integer = Val(NumEval.Eval(Ld(0), {"d", CStr(ZJ(m1))})), L1 As Integer = Val(NumEval.Eval(Ld(2), {"d", CStr(ZJ(m1))}))
            Dim GS = ""
            If L0 + lh + L1 - 2 * ZJ(0) > Ycc Then
                Dim Js = "搭", Ln As Integer = Val(NumEval.Eval(Ll, {"d", CStr(ZJ(m1))}))
                ' Minimum joint offset: 1.3 times the lap, or with no lap (sleeve joint 套) the
                ' larger of 35d and 500.
                Dim LG0 As Integer = If(Ln > 0, Ln * 1.3, Max(35 * ZJ(m1), 500))
                If Ln = 0 Then Js = "套"
                GS = "+" + If(Ln > 0, "搭" & Ln, "") & " 总长:" & lh
                If m1 = 1 Then
                    Dim Temp = L0 : L0 = L1 : L1 = Temp
                End If
                Dim tieIdx = 0, 分段串 = ""
                If m1 = 0 Then L0X = JJTie(tieIdx)
                ' The start hook's length beyond two diameters is taken off the first piece.
                Dim L00 As Integer = (JJTie(tieIdx) - If(L0 > 0, L0 - 2 * ZJ(m1), 0))
                Dim Js1 = ""
                While True
                    Js1 = "" : 分段串 = L00
                    ' Full Ycc pieces overlapping by Ln are added while short of lh. Example: Ycc
                    ' 9000, lh 20000, hooks 0, d 12, Ln 600: 9000, then 17400 reached, last piece
                    ' 20000 - 17400 + 600 = 3200, giving "9000;9000;3200" and "搭,搭". The second
                    ' pass prepends pieces.
                    While L00 + Ycc - Ln < lh
                        If m1 = 0 Then 分段串 &= ";" & Ycc Else 分段串 = Ycc & ";" & 分段串
                        Js1 &= If(Js1 = "", "", ",") & Js
                        L00 += Ycc - Ln
                    End While
                    Dim L01 = lh - L00 + Ln
                    If m1 = 0 Then L0Y = L01
                    If m1 = 0 Then 分段串 &= ";" & L01 Else 分段串 = L01 & ";" & 分段串
                    Js1 &= If(Js1 = "", "", ",") & Js
                    ' Equal hooks: the last piece must exceed 800 and sit at least LG0 from L0X,
                    ' the first pass's first piece; in the example |3200 - 9000| = 5800 ≥ 780
                    ' passes. Otherwise the next JJTie candidate is tried.
                    If Ld(0) = Ld(2) Then
                        If Abs(L01 + L1 - L0X) >= LG0 And L01 > 800 Then
                            If m1 = 0 Then
                                result.Add(L0 & "+" & 分段串 & "+" & L1 & "+" & Js1 & GS)
                                Exit While
                            Else
                                result.Add(L1 & "+" & 分段串 & "+" & L0 & "+" & Js1 & GS)
                                Exit While
                            End If
                        Else
                            ' The first piece is rebuilt from the current index before it is
                            ' stepped, so the next pass repeats the current candidate once.
                            If m1 = 0 Then L0X = JJTie(tieIdx)
                            L00 = (JJTie(tieIdx) - If(L0 > 0, L0 - 2 * ZJ(m1), 0))
                            If m1 = 0 Then L0X = JJTie(tieIdx)
                            tieIdx += 1
                        End If
                    Else
                        ' Unequal hooks: the first pass needs only the 800 minimum, the second
                        ' also the LG0 offset.
                        If (m1 = 0 Or Abs(L01 + L1 - L0X) >= LG0) And L01 > 800 Then
                            If m1 = 0 Then
                                result.Add(L0 & "+" & 分段串 & "+" & L1 & "+" & Js1 & GS)
                                Exit While
                            Else
                                result.Add(L1 & "+" & 分段串 & "+" & L0 & "+" & Js1 & GS)
                                Exit While
                            End If
                        Else
                            L00 = (JJTie(tieIdx) - If(L0 > 0, L0 - 2 * ZJ(m1), 0))
                            If m1 = 0 Then L0X = JJTie(tieIdx)
                            tieIdx += 1
                        End If
                    End If
                End While
            Else
                result.Add(L0 & "+" & lh & "+" & L1 & "+")
            End If
        Next
        Return result
    End Function

End Structure
