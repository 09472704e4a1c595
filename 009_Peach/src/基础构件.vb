' Builds and edits rebar lines in an AutoCAD drawing. Each line carries "fenvilix" extended data.
' The boundary command turns a picked polygon into a grid: it rotates the points so the first edge
' is axis-aligned when that edge is slanted, lays X and Y lines at the X筋.Rate and Y筋.Rate steps,
' and clips them ClearGap short of every edge crossing. It then drops pieces whose midpoint falls
' outside, rotates the rest back and writes them through AddNetwork. The cutting commands (line,
' rectangle, polygon) use GetBoxObj to collect lines whose XData item 1 is -11. They shorten or
' split those lines by 缩进 at each crossing and rewrite the XData with 弯钩2 at the ends they create.
' The joint and layout commands merge parallel, near-equal, overlapping lines into one reference
' line with a count, erase the rest and rewrite the survivor. The shared fields hold settings that
' all of these commands read, and this file assigns only YanShenData.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Runtime
Imports System.Text.RegularExpressions

Partial Public Class 基础构件
    ''' <summary>
    ''' AddNetwork writes this value into both hook slots of every grid line it creates.
    ''' </summary>
    Public Shared 弯钩 As Point3d                '直线代表的弯钩长度 
    ''' <summary>
    ''' Rate is the step between successive horizontal grid lines; Kind1, Value1, Kind2, Value2 and
    ''' Text3 supply the XData text of the X lines.
    ''' </summary>
    Public Shared X筋 As OddsBet
    ''' <summary>
    ''' Rate is the step between successive vertical grid lines; its other members supply the XData
    ''' text of the Y lines, just as X筋 does for the X lines.
    ''' </summary>
    Public Shared Y筋 As OddsBet
    ''' <summary>
    ''' Written into the hook slot at whichever end a cut creates, while the other end keeps its old
    ''' hook value.
    ''' </summary>
    Public Shared 弯钩2 As Point3d                '直线代表的弯钩长度 
    ''' <summary>
    ''' The distance each cut end is offset from the crossing along the line's direction, so with 缩进
    ''' = 25 and a horizontal cut at x = 1000 the left piece ends at 1025 and the right piece starts
    ''' at 975.
    ''' </summary>
    Public Shared 缩进 As Integer
    ''' <summary>
    ''' Grid lines stop this far from each boundary crossing, so a line crossing an edge at x = 3000
    ''' becomes pieces ending at 2950 and starting at 3050.
    ''' </summary>
    Public Shared ClearGap As Integer = 50
    ''' <summary>
    ''' GetJoint uses this as the length limit below which no joint split is made, and passes it on
    ''' to 接头计算.
    ''' </summary>
    Public Shared StockLength As Long = 9000
    ''' <summary>
    ''' Evaluated with d set to the bar value to give the minimum joint spacing; with d = 20 the
    ''' default gives 700.
    ''' </summary>
    Public Shared JointFormula As String = "35*d"
    ''' <summary>
    ''' In GetJoint, values 1 to 3 force the spacing from JointFormula to zero; any other value
    ''' keeps it.
    ''' </summary>
    Public Shared JointType As Integer = 1
    ''' <summary>
    ''' Holds the last extension text that produced at least one number, and is shown as the default
    ''' the next time the prompt appears.
    ''' </summary>
    Public Shared YanShenData As String = "1000"
    ''' <summary>
    ''' Boundary command: the user picks polygon vertices, and a clipped X/Y grid is drawn inside
    ''' them.
    ''' </summary>
    <CommandMethod("JiChuGangJingToolCoomA")> _
    Public Shared Sub 寻找边界()
        ' Both layers are created before drawing because AddNetwork assigns each line to "E计算_筏板"
        ' plus "X" or "Y" by name.
        AddLayer("E计算_筏板X")
        AddLayer("E计算_筏板Y")
        Dim outPlist As List(Of Double()) '返回的坐标
        Dim PlineJig As PolyLineJig

        Dim acMatrix3D As Matrix3d = 文档.Editor.CurrentUserCoordinateSystem

        PlineJig = New PolyLineJig(acMatrix3D, 100, 1, True, "边界") '已经定义好的PlineJig类

        ' Each accepted drag adds another vertex. Any other status, such as Enter or Esc, ends the
        ' picking and calls RemoveDummyVertex before GetPointS reads the points.
        Dim bGoOn As Boolean = True
        While bGoOn = True
            Dim prPlist As PromptResult = 文档.Editor.Drag(PlineJig)
            If prPlist.Status = PromptStatus.OK Then
                PlineJig.AddDummyVertex()
            Else
                bGoOn = False
                PlineJig.RemoveDummyVertex()
            End If
        End While
        outPlist = PlineJig.GetPointS '获取用户选择的点
        ' Fewer than three points cannot enclose an area, so nothing is drawn.
        If outPlist.Count > 2 Then
            Call Network(outPlist)
        End If
    End Sub

    ''' <summary>
    ''' Works in a frame where the first edge is axis-aligned, builds the grid there and clips it,
    ''' then rotates the kept lines back to world coordinates.
    ''' </summary>
    Private Shared Sub Network(ByVal PotS As List(Of Double()))
        Dim Angle As Double = 0
        ' Rotating the first point about itself leaves it where it is, so bPt serves as the pivot
        ' both for rotating into the frame and for rotating back out.
        Dim bPt = PotS.Item(0)
        Dim ePt = PotS.Item(PotS.Count - 1)
        ' A closing point is added when the last point is more than 10 from the first in X or Y.
        ' The edge loops below and IsInside pair consecutive points, so they need a closed ring.
        If Math.Abs(ePt(0) - PotS.Item(0)(0)) > 10 Or Math.Abs(ePt(1) - PotS.Item(0)(1)) > 10 Then
            PotS.Add(PotS.Item(0))
        End If '第一个点与最后一个点不重合时，添加一个与第一个点相重合的点--

        Dim Xmin As Double, Ymin As Double, Xmax As Double, Ymax As Double
        ' Rotation happens only when the first edge runs more than 1 in both X and Y. An edge that
        ' is already nearly horizontal or vertical leaves Angle at 0, and the grid is then built
        ' on world axes.
        If Math.Abs(PotS.Item(0)(0) - PotS.Item(1)(0)) > 1 And Math.Abs(PotS.Item(0)(1) - PotS.Item(1)(1)) > 1 Then
            Dim fL As New X_LineD(PotS.Item(0), PotS.Item(1))
            With fL
                Angle = .GetAngle()
                For i = 0 To PotS.Count - 1
                    PotS(i) = Geometry.Rotation(PotS(i)(0), PotS(i)(1), bPt, -Angle)
                Next
            End With
        End If
        ' These bounds are taken after rotation, so they frame the polygon in the aligned frame.
        Xmin = PotS.Min(Function(p) p(0)) : Ymin = PotS.Min(Function(p) p(1))
        Xmax = PotS.Max(Function(p) p(0)) : Ymax = PotS.Max(Function(p) p(1))

        ' Both spans must exceed 200 because the grid starts 100 in from each side; a narrower
        ' region produces no lines.
        If Math.Abs(Xmin - Xmax) > 200 And Math.Abs(Ymin - Ymax) > 200 Then
            Dim xLineS As New List(Of X_LineD)
            Dim yLineS As New List(Of X_LineD)
            ' Vertical lines start at Xmin + 100 and step by Y筋.Rate while below Xmax. With Xmin =
            ' 0, Xmax = 1000 and Rate = 200 this gives x = 100, 300, 500, 700 and 900. Rate must
            ' be positive for the loop to end.
            Dim tempX As Double = Xmin + 100
            While tempX < Xmax
                yLineS.Add(New X_LineD(tempX, Ymin, tempX, Ymax))
                tempX += Y筋.Rate
            End While
            ' Horizontal lines are laid the same way from Ymin + 100, stepping by X筋.Rate.
            Dim tempY As Double = Ymin + 100
            While tempY < Ymax
                xLineS.Add(New X_LineD(Xmin, tempY, Xmax, tempY))
                tempY += X筋.Rate
            End While

            Dim SxLine As X_LineD
            Dim sYn, sxn As Integer
            Dim xLin As X_LineD
            ' Every boundary edge is tested against every horizontal piece. The list is walked
            ' backwards so that a piece inserted at st2 during a split is not visited again for
            ' the same edge.
            For st1 As Integer = 0 To PotS.Count - 2
                SxLine = New X_LineD(PotS.Item(st1), PotS.Item(st1 + 1))
                For st2 As Integer = xLineS.Count - 1 To 0 Step -1
                    xLin = xLineS(st2)
                    sxn = xLin.isIntersect(SxLine)
                    ' A result of 1 splits the piece into two parts that each stop ClearGap from
                    ' the crossing; a result of 2 trims only the end at the crossing.
                    If (sxn = 1) Then
                        Dim Pt() As Double = SxLine.IntersectPt(xLineS(st2))
                        ' The left part runs from the original start to Pt(0) - ClearGap. It is
                        ' inserted before the right part, which keeps the pieces ordered along X.
                        Dim sLine As New X_LineD(xLineS(st2).StartX, xLineS(st2).StartY, Pt(0) - ClearGap, xLin.StartY)
                        xLineS(st2) = New X_LineD(Pt(0) + ClearGap, xLin.StartY, xLineS(st2).EndX, xLin.StartY)
                        xLineS.Insert(st2, sLine)
                    ElseIf (sxn = 2) Then
                        Dim Pt() As Double = SxLine.IntersectPt(xLineS(st2))
                        ' A crossing within 2 of the start is treated as lying at the start, so
                        ' the start moves inward; otherwise the end moves back by ClearGap.
                        If Math.Abs(Pt(0) - xLin.StartX) < 2 Then
                            xLineS(st2) = New X_LineD(xLin.StartX + ClearGap, xLin.StartY, xLineS(st2).EndX, xLin.StartY)
                        Else
                            xLineS(st2) = New X_LineD(xLin.StartX, xLin.StartY, xLineS(st2).EndX - ClearGap, xLin.StartY)
                        End If
                    End If
                Next
            Next
            ' The vertical pieces get the same split-and-trim pass, measured along Y.
            For st1 As Integer = 0 To PotS.Count - 2
                SxLine = New X_LineD(PotS.Item(st1), PotS.Item(st1 + 1))
                For st2 As Integer = yLineS.Count - 1 To 0 Step -1
                    xLin = yLineS(st2)
                    sYn = xLin.isIntersect(SxLine)
                    If (sYn = 1) Then
                        Dim Pt() As Double = SxLine.IntersectPt(yLineS(st2))
                        Dim sLine As New X_LineD(yLineS(st2).StartX, yLineS(st2).StartY, yLineS(st2).StartX, Pt(1) - ClearGap)
                        yLineS(st2) = New X_LineD(yLineS(st2).StartX, Pt(1) + ClearGap, xLin.StartX, yLineS(st2).EndY)
                        yLineS.Insert(st2, sLine)
                    ElseIf (sYn = 2) Then
                        Dim Pt() As Double = SxLine.IntersectPt(yLineS(st2))
                        If Math.Abs(Pt(1) - xLin.StartY) < 2 Then
                            yLineS(st2) = New X_LineD(xLin.StartX, xLin.StartY + ClearGap, xLin.StartX, yLineS(st2).EndY)
                        Else
                            yLineS(st2) = New X_LineD(xLin.StartX, xLin.StartY, xLin.StartX, yLineS(st2).EndY - ClearGap)
                        End If
                    End If
                Next
            Next

            ' Each remaining piece is kept or dropped by testing its midpoint against the rotated
            ' polygon.
            For st2 As Integer = xLineS.Count - 1 To 0 Step -1
                xLin = xLineS(st2)
                If IsInside(xLin.Middle, PotS) = False Then
                    xLineS.RemoveAt(st2)
                End If
            Next
            For st2 As Integer = yLineS.Count - 1 To 0 Step -1
                xLin = yLineS(st2)
                If IsInside(xLin.Middle, PotS) = False Then
                    yLineS.RemoveAt(st2)
                End If
            Next
            ' Lines are rotated back by +Angle about bPt. Each is then reversed if needed so it
            ' starts at the smaller X, or at the smaller Y when X is equal, which gives every line
            ' a consistent direction.
            If Angle <> 0 Then
                For st2 As Integer = 0 To xLineS.Count - 1
                    xLineS(st2) = xLineS(st2).Rotation(bPt, Angle)
                    If xLineS(st2).StartX > xLineS(st2).EndX Or (xLineS(st2).StartX = xLineS(st2).EndX And xLineS(st2).StartY > xLineS(st2).EndY) Then
                        xLineS(st2) = New X_LineD(xLineS(st2).EPoint, xLineS(st2).SPoint)
                    End If
                Next
                For st2 As Integer = 0 To yLineS.Count - 1
                    yLineS(st2) = yLineS(st2).Rotation(bPt, Angle)
                    If yLineS(st2).StartX > yLineS(st2).EndX Or (yLineS(st2).StartX = yLineS(st2).EndX And yLineS(st2).StartY > yLineS(st2).EndY) Then
                        yLineS(st2) = New X_LineD(yLineS(st2).EPoint, yLineS(st2).SPoint)
                    End If
                Next
            End If
            AddNetwork(xLineS, yLineS)
        End If
    End Sub
    ''' <summary>
    ''' Ray-crossing test. It collects the X of each edge's crossing with the horizontal line
    ''' through Pt and counts the distinct crossings at or left of Pt and right of it. For the
    ''' square 0..1000 and Pt (500,500) the counts are 1 and 1, so the result is True. For Pt
    ''' (1500,500) they are 2 and 0; an even count returns False.
    ''' </summary>
    Public Shared Function IsInside(ByVal Pt As Double(), ByVal PotS As List(Of Double())) As Boolean
        Dim T1 As New X_LineD(Pt(0), Pt(1), Pt(0) + 100, Pt(1))
        Dim xline As X_LineD
        Dim TlList As New List(Of Double)
        For i = 0 To PotS.Count - 2
            xline = New X_LineD(PotS.Item(i), PotS.Item(i + 1))
            ' Horizontal edges are skipped. The half-open Y test counts a vertex lying exactly at
            ' Pt's height for only one of its two edges.
            If xline.StartY <> xline.EndY AndAlso ((xline.StartY <= Pt(1) And xline.EndY > Pt(1)) Or (xline.StartY > Pt(1) And xline.EndY <= Pt(1))) Then
                Dim Pot() As Double = xline.IntersectPt(T1)
                TlList.Add(Pot(0))
            End If
        Next
        ' Distinct merges identical X values, so two edges meeting at the same crossing add only
        ' one count.
        Dim NewTlList = (From p In TlList Distinct Order By p)
        Dim zCount = NewTlList.Sum(Function(u) If(u <= Pt(0), 1, 0))
        Dim yCount = NewTlList.Sum(Function(u) If(u > Pt(0), 1, 0))
        ' One crossing on each side means inside. Otherwise any even count means outside, and two
        ' odd counts mean inside.
        If zCount = 1 And yCount = 1 Then
            Return True
        ElseIf zCount Mod 2 = 0 Or yCount Mod 2 = 0 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Writes the X and Y grid lines in one transaction, then moves all of them to the bottom of
    ''' the draw order.
    ''' </summary>
    Private Shared Sub AddNetwork(ByVal xLinS As List(Of X_LineD), ByVal yLinS As List(Of X_LineD))
        Using tran As Transaction = 数据库.TransactionManager.StartTransaction

            Dim bt As BlockTable = tran.GetObject(数据库.BlockTableId, OpenMode.ForRead)
            Dim btr As BlockTableRecord = tran.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim Nobjects As New ObjectIdCollection()

            ' Draws one list of lines on layer "E计算_筏板" plus Ha, taking the XData text from the
            ' given spacing object.
            Dim CTLine = Sub(LinS As List(Of X_LineD), JJ As OddsBet, Ha As String)
                             Dim os() As String

                             ' The text is "1" followed by Kind1 and Value1; for example, Kind1
                             ' "C" and Value1 12 give "1C12".
                             Dim JJVAR As String = 1 & JJ.Kind1 & JJ.Value1
                             ' When Value2 is zero or less the second text equals the first, so
                             ' every line gets the same text; otherwise lines alternate between
                             ' the two.
                             Dim JJVAR2 As String = If(JJ.Value2 > 0, 1 & JJ.Kind2 & JJ.Value2, JJVAR)
                             os = New String() {JJVAR, JJVAR2}
                             Dim osK As Integer = 0
                             For i = 0 To LinS.Count - 1
                                 Dim L As New Line(New Point3d(LinS.Item(i).StartX, LinS.Item(i).StartY, 0), New Point3d(LinS.Item(i).EndX, LinS.Item(i).EndY, 0))
                                 L.SetDatabaseDefaults()
                                 L.Layer = "E计算_筏板" & Ha
                                 ' Type -11 is what GetBoxObj and the joint command later filter
                                 ' on. Both hook slots get 弯钩, and the half-length is taken from
                                 ' the new Line itself.
                                 L.XData = CalSteelLine.SetNewXData(-11, os(osK), Ha, JJ.Text3, 弯钩, 弯钩, GetDbLineLength(L) / 2, New Point3d(200, 200, 200))
                                 btr.AppendEntity(L)
                                 tran.AddNewlyCreatedDBObject(L, True)
                                 Nobjects.Add(L.ObjectId)
                                 ' osK cycles 0, 1, 0, 1…, so consecutive lines alternate between
                                 ' os(0) and os(1).
                                 osK += 1
                                 If osK > 1 Then osK = 0
                             Next
                         End Sub

            CTLine(xLinS, X筋, "X")
            CTLine(yLinS, Y筋, "Y")

            Dim dr As DrawOrderTable = tran.GetObject(btr.DrawOrderTableId, OpenMode.ForWrite)
            dr.MoveToBottom(Nobjects)
            tran.Commit()
        End Using
    End Sub


    ''' <summary>
    ''' Repeats single-line cuts until Cutting1 returns False.
    ''' </summary>
    <CommandMethod("JiChuGangJingToolCoomC")> _
    Public Shared Sub subCutting1()
        Dim bGoOn As Boolean = True
        While bGoOn = True
            bGoOn = Cutting1()
        End While
    End Sub

    ''' <summary>
    ''' Cuts every tagged line crossed by one picked segment. It returns True after a completed cut
    ''' so the caller asks for another, and False when the user cancels.
    ''' </summary>
    Public Shared Function Cutting1() As Boolean
        Dim pStartp As Object = COM_GetPoint("" & vbLf & "指定起点 ")
        If pStartp Is Nothing Then Return False
        Dim DBp As New Point3d(pStartp(0), pStartp(1), 0)
        Dim pline As New LineRecJig(DBp, 50, 1, "指定终点 ")  '已经定义好的LineRecJig类
        Dim prPlist As PromptResult = 文档.Editor.Drag(pline)
        If (prPlist.Status = PromptStatus.OK) Then
            Dim eP As Point3d = pline.outPt
            Using tran As Transaction = 数据库.TransactionManager.StartTransaction
                Dim bt As BlockTable = tran.GetObject(数据库.BlockTableId, OpenMode.ForRead)
                Dim btr As BlockTableRecord = tran.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Dim LS As New List(Of Line)
                Dim Sx As Double = Math.Min(pStartp(0), eP.X)
                Dim Sy As Double = Math.Min(pStartp(1), eP.Y)
                Dim Ex As Double = Math.Max(pStartp(0), eP.X)
                Dim Ey As Double = Math.Max(pStartp(1), eP.Y)
                ' The search box is grown to at least 200 on each axis, so a purely vertical cut
                ' from (0,0) to (0,5000) still searches x 0..200.
                If Math.Abs(Sx - Ex) < 200 Then Ex = Sx + 200
                If Math.Abs(Sy - Ey) < 200 Then Ey = Sy + 200

                LS.AddRange(GetBoxObj(tran, {Sx, Sy}, {Ex, Ey}))
                If (LS.Count > 0) Then

                    Dim obLine As New X_LineD(pStartp, {eP.X, eP.Y})
                    For i = 0 To LS.Count - 1
                        ' Lines parallel to the cut are left alone, and only a crossing result of
                        ' 1 cuts a line.
                        If obLine.isParallel2(LS.Item(i)) = False Then
                            Dim xL As New X_LineD(LS.Item(i))
                            If (obLine.isIntersect(xL) = 1) Then
                                LS.Item(i).UpgradeOpen()
                                Dim Pt() As Double = obLine.IntersectPt(xL)
                                ' The line's angle gives the unit direction from start to end, and
                                ' the cut ends are offset by 缩进 along that direction.
                                Dim sa As Double = LS.Item(i).Angle
                                Dim sins As Double = Math.Sin(sa)
                                Dim coss As Double = Math.Cos(sa)
                                Dim ePt As Point3d = LS.Item(i).EndPoint
                                ' XData items 2 to 7 are carried over to both pieces; the type
                                ' slot is rewritten as -11.
                                Dim X As ResultBuffer = LS.Item(i).GetXDataForApplication("fenvilix")
                                Dim SegL = New X_LineD(Pt, ePt)
                                ' The far part, from the crossing to the old end, becomes a new
                                ' line only if it is longer than 100. It starts 缩进 before the
                                ' crossing, takes 弯钩2 as its start hook and keeps the old end hook
                                ' X(6).
                                If SegL.Length > 100 Then
                                    Dim Sp As New Point3d(Pt(0) - 缩进 * coss, Pt(1) - 缩进 * sins, 0)
                                    Dim line As New Line(Sp, ePt)
                                    line.SetDatabaseDefaults()
                                    btr.AppendEntity(line)
                                    tran.AddNewlyCreatedDBObject(line, True)
                                    line.XData = CalSteelLine.SetNewXData(-11, X(2).Value, X(4).Value, X(3).Value, 弯钩2, X(6).Value, GetDbLineLength(line) / 2, X(7).Value)
                                    line.Color = LS.Item(i).Color
                                    line.Layer = LS.Item(i).Layer
                                End If
                                ' The near part stays on the original entity, which now ends 缩进
                                ' past the crossing with 弯钩2 as its end hook. If that part is 100
                                ' or shorter, the original is erased.
                                SegL = New X_LineD(Pt, LS.Item(i).StartPoint)
                                If SegL.Length > 100 Then
                                    LS.Item(i).EndPoint = New Point3d(Pt(0) + 缩进 * coss, Pt(1) + 缩进 * sins, 0)
                                    LS.Item(i).XData = CalSteelLine.SetNewXData(-11, X(2).Value, X(4).Value, X(3).Value, X(5).Value, 弯钩2, GetDbLineLength(LS.Item(i)) / 2, X(7).Value)
                                Else
                                    LS.Item(i).Erase(True)
                                End If
                            End If
                        End If
                    Next
                End If
                tran.Commit()
            End Using
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Repeats rectangle cuts until Cutting2 returns False.
    ''' </summary>
    <CommandMethod("JiChuGangJingToolCoomD")> _
    Public Shared Sub subCutting2()
        Dim bGoOn As Boolean = True
        While bGoOn = True
            bGoOn = Cutting2()
        End While
    End Sub

    ''' <summary>
    ''' Builds a closed rectangle from two picked corners and removes the inside stretch of every
    ''' tagged line that crosses it.
    ''' </summary>
    Public Shared Function Cutting2() As Boolean
        Dim pStartp As Object = COM_GetPoint("" & vbLf & "指定角点 ")
        If pStartp Is Nothing Then Return False
        Dim DBp As New Point3d(pStartp(0), pStartp(1), 0)
        Dim ePt As Point3d
        Dim pline As New ElRecJig(DBp, 50, 1, "指定下一角点 ")  '已经定义好的ElRecJig类
        Dim prPlist As PromptResult = 文档.Editor.Drag(pline)
        If prPlist.Status = PromptStatus.OK Then
            ePt = pline.outPt
            Dim Sx As Double = Math.Min(pStartp(0), ePt.X)
            Dim Sy As Double = Math.Min(pStartp(1), ePt.Y)
            Dim Ex As Double = Math.Max(pStartp(0), ePt.X)
            Dim Ey As Double = Math.Max(pStartp(1), ePt.Y)
            Dim oLineS As New List(Of Double())
            ' The rectangle is passed as a closed ring of five points with the first repeated
            ' last, because OpenBox and IsInside read consecutive pairs as edges.
            oLineS.Add({Sx, Sy})
            oLineS.Add({Sx, Ey})
            oLineS.Add({Ex, Ey})
            oLineS.Add({Ex, Sy})
            oLineS.Add({Sx, Sy})
            OpenBox(oLineS)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Polygon cut: the user picks vertices just as in the boundary command, and OpenBox removes
    ''' what lies inside.
    ''' </summary>
    <CommandMethod("JiChuGangJingToolCoomE")> _
    Public Shared Sub subCutting3()
        Dim outPlist As List(Of Double()) '返回的坐标

        Dim bGoOn As Boolean
        Dim acMatrix3D As Matrix3d = 文档.Editor.CurrentUserCoordinateSystem
        Dim PlineJig As PolyLineJig = New PolyLineJig(acMatrix3D, 50, 1, True, "多边形")  '已经定义好的PlineJig类

        bGoOn = True
        While bGoOn = True
            Dim prPlist As PromptResult = 文档.Editor.Drag(PlineJig)
            If prPlist.Status = PromptStatus.OK Then
                PlineJig.AddDummyVertex()
            Else
                bGoOn = False
                PlineJig.RemoveDummyVertex()
            End If
        End While
        outPlist = PlineJig.GetPointS()  '获取用户选择的点

        If outPlist.Count > 2 Then '至少3个点
            Dim ePt = outPlist.Item(outPlist.Count - 1)
            ' The ring is closed when the last point is more than 10 from the first in X or Y,
            ' because OpenBox and IsInside read consecutive points as edges.
            If Math.Abs(ePt(0) - outPlist.Item(0)(0)) > 10 Or Math.Abs(ePt(1) - outPlist.Item(0)(1)) > 10 Then
                outPlist.Add(outPlist.Item(0))
            End If '第一个点与最后一个点不重合时，添加一个与第一个点相重合的点--
            OpenBox(outPlist)
        End If
    End Sub

    ''' <summary>
    ''' Takes the tagged lines in the polygon's bounding box and finds their crossings with the
    ''' polygon. With one crossing, the end lying inside is moved to the crossing. With several,
    ''' each sorted pair of crossings whose gap lies inside is cut out with Interrupt2P.
    ''' </summary>
    Private Shared Sub OpenBox(ByVal Pts As List(Of Double()))                                       '用所画的线，截切所有的重合线
        Using acTrans As Transaction = 数据库.TransactionManager.StartTransaction
            Dim acBlkTbl As BlockTable = acTrans.GetObject(数据库.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim Sx As Double = Pts.Min(Function(P) P(0))
            Dim Sy As Double = Pts.Min(Function(P) P(1))
            Dim Ex As Double = Pts.Max(Function(P) P(0))
            Dim Ey As Double = Pts.Max(Function(P) P(1))
            Dim LS As New List(Of Line)
            LS.AddRange(GetBoxObj(acTrans, {Sx, Sy}, {Ex, Ey}))
            If LS.Count > 0 Then
                For i = 0 To LS.Count - 1
                    Dim LX As New X_LineD(LS.Item(i))
                    Dim PT = IntersectPt(Pts, LX)
                    If PT.Count > 0 Then
                        If PT.Count = 1 Then
                            ' If the start lies inside, the start moves to 缩进 before the crossing
                            ' and its hook slot becomes 弯钩2; otherwise the end is tested the same
                            ' way.
                            If IsInside(LX.SPoint, Pts) Then
                                LS.Item(i).UpgradeOpen()
                                Dim sa As Double = LS.Item(i).Angle
                                LS.Item(i).StartPoint = New Point3d(PT(0)(0) - 缩进 * Math.Cos(sa), PT(0)(1) - 缩进 * Math.Sin(sa), 0)
                                Dim X As ResultBuffer = LS.Item(i).GetXDataForApplication("fenvilix")
                                LS.Item(i).XData = CalSteelLine.SetNewXData(X(1).Value, X(2).Value, X(4).Value, X(3).Value, 弯钩2, X(6).Value, GetDbLineLength(LS.Item(i)) / 2, X(7).Value)
                            ElseIf IsInside(LX.EPoint, Pts) Then
                                LS.Item(i).UpgradeOpen()
                                Dim sa As Double = LS.Item(i).Angle
                                LS.Item(i).EndPoint = New Point3d(PT(0)(0) + 缩进 * Math.Cos(sa), PT(0)(1) + 缩进 * Math.Sin(sa), 0)
                                Dim X As ResultBuffer = LS.Item(i).GetXDataForApplication("fenvilix")
                                LS.Item(i).XData = CalSteelLine.SetNewXData(X(1).Value, X(2).Value, X(4).Value, X(3).Value, X(5).Value, 弯钩2, GetDbLineLength(LS.Item(i)) / 2, X(7).Value)
                            End If
                        Else
                            ' Consecutive crossings bound the candidate gaps, and each gap's
                            ' midpoint decides whether that stretch lies inside the polygon.
                            For st1 = 0 To PT.Count - 2
                                Dim LX2 = New X_LineD(PT(st1), PT(st1 + 1))
                                ' A gap whose midpoint is within 0.1 of an edge midpoint is
                                ' skipped (see isLineUp).
                                If isLineUp(LX2.Middle, Pts) = False Then
                                    If IsInside(LX2.Middle, Pts) = True Then
                                        ' LS(i) is passed ByRef, which Visual Basic handles by
                                        ' copying back into the list. After a split, LS(i)
                                        ' therefore refers to the far piece, and a later pair cuts
                                        ' that piece.
                                        Interrupt2P(LS(i), PT(st1), PT(st1 + 1), acTrans, acBlkTblRec)
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            End If
            acTrans.Commit()
        End Using
    End Sub
    Private Shared Sub Interrupt2P(ByRef L As Line, ByVal Pt1() As Double, ByVal Pt2() As Double, ByVal acTrans As Transaction, ByVal acBlkTblRec As BlockTableRecord)
        Dim LX As New X_LineD(L)
        L.UpgradeOpen()
        Dim sa As Double = L.Angle
        Dim sins As Double = Math.Sin(sa)
        Dim coss As Double = Math.Cos(sa)
        ' The old end is saved before L.EndPoint changes, because the new piece must run to it.
        Dim ePt As Point3d = L.EndPoint
        Dim X As ResultBuffer = L.GetXDataForApplication("fenvilix")
        Dim Sp As New Point3d(Pt2(0) - 缩进 * coss, Pt2(1) - 缩进 * sins, 0)
        Dim line As New Line(Sp, ePt)
        L.EndPoint = New Point3d(Pt1(0) + 缩进 * coss, Pt1(1) + 缩进 * sins, 0)
        L.XData = CalSteelLine.SetNewXData(X(1).Value, X(2).Value, X(4).Value, X(3).Value, X(5).Value, 弯钩2, GetDbLineLength(L) / 2, X(7).Value)
        line.XData = CalSteelLine.SetNewXData(X(1).Value, X(2).Value, X(4).Value, X(3).Value, 弯钩2, X(6).Value, GetDbLineLength(L) / 2, X(7).Value)
        line.SetDatabaseDefaults()
        line.Color = L.Color
        line.Layer = L.Layer
        acBlkTblRec.AppendEntity(line)
        acTrans.AddNewlyCreatedDBObject(line, True)
        ' The caller's reference is swapped to the new piece so that further cuts on this line act
        ' on the remaining stretch.
        L = line
    End Sub

    ''' <summary>
    ''' Crossing-window selection of LINE entities that carry "fenvilix" XData. Only lines whose
    ''' XData item 1 is -11 are returned. The selection is made between ZoomStart and ZoomEnd on the
    ''' same corners, because on-screen selection only finds entities in view.
    ''' </summary>
    Private Shared Function GetBoxObj(ByVal acTrans As Transaction, ByVal p1 As Double(), ByVal p2 As Double()) As List(Of Line)
        Dim pp1 As New Point3d(p1(0), p1(1), 0)
        Dim pp2 As New Point3d(p2(0), p2(1), 0)
        Dim Tvs(1) As TypedValue
        Tvs.SetValue(New TypedValue(DxfCode.Start, "LINE"), 0)
        Tvs.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "fenvilix"), 1)
        Dim Selector As New SelectionFilter(Tvs)  '定义选择过滤器

        E_API.ZoomStart(New Point2d(p1(0), p1(1)), New Point2d(p2(0), p2(1)))
        Dim pr As PromptSelectionResult = 文档.Editor.SelectCrossingWindow(pp1, pp2, Selector)
        E_API.ZoomEnd()
        Dim Lines As New List(Of Line)
        Dim Sl As SelectionSet = pr.Value
        ' A cancelled or empty selection returns an empty list.
        If pr.Status = PromptStatus.OK Then
            For Each item As SelectedObject In Sl
                If Not IsDBNull(item) Then
                    Dim L As Line = acTrans.GetObject(item.ObjectId, OpenMode.ForRead)
                    Dim X As ResultBuffer = L.GetXDataForApplication("fenvilix")
                    If (X(1).Value = -11) Then
                        Lines.Add(L)
                    End If
                End If
            Next
        End If
        Return Lines
    End Function
    ''' <summary>
    ''' Collects the crossings of L with each non-parallel polygon edge where the result is 1 or 2.
    ''' When there is more than one, it removes duplicates with 重复坐标, such as a crossing at a shared
    ''' vertex, and orders them with 坐标排序.
    ''' </summary>
    Private Shared Function IntersectPt(ByVal Pts As List(Of Double()), ByVal L As X_LineD) As List(Of Double())
        Dim Pot As New List(Of Double())
        For i = 0 To Pts.Count - 2
            Dim xl As New X_LineD(Pts.Item(i), Pts.Item(i + 1))
            If L.isParallel(xl) Then
            Else
                Dim INT As Integer = L.isIntersect(xl)
                If INT = 1 Or INT = 2 Then
                    Pot.Add(L.IntersectPt(xl))
                End If
            End If
        Next
        If Pot.Count > 1 Then
            Dim RePot = Pot.Distinct(New 重复坐标())
            Pot = RePot.OrderBy(Function(Wr) Wr, New 坐标排序()).ToList()
        End If
        Return Pot
    End Function
    ''' <summary>
    ''' Returns True when pt lies within 0.1 of the midpoint of any polygon edge.
    ''' </summary>
    Private Shared Function isLineUp(ByVal pt() As Double, ByVal Pts As List(Of Double())) As Boolean
        Dim R As Boolean = False
        For i = 0 To Pts.Count - 2
            Dim L As New X_LineD(Pts.Item(i), Pts.Item(i + 1))
            Dim Ln2 As New X_LineD(pt, L.Middle)
            With Ln2
                If .Length < 0.1 Then
                    R = True : Exit For
                End If
            End With
        Next
        Return R
    End Function


    ''' <summary>
    ''' Joint command. It groups the selected tagged lines, keeps the first line of each group with
    ''' the group's size as its count, and rewrites that line's XData from GetJoint. When GetJoint
    ''' returns two buffers, a companion line is added.
    ''' </summary>
    <CommandMethod("JiChuGangJingToolCoomB")> _
    Public Shared Sub RunJointSplitCommand()
        Dim L As Line
        NumEval.Deformation(JointFormula)
        Using acTrans As Transaction = 数据库.TransactionManager.StartTransaction
            Dim Tvs(1) As TypedValue
            Tvs.SetValue(New TypedValue(DxfCode.Start, "LINE"), 0)
            Tvs.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "fenvilix"), 1)

            Dim Selector As New SelectionFilter(Tvs)  '定义选择过滤器
            Dim pr As PromptSelectionResult = 文档.Editor.GetSelection(Selector)
            Dim Lines As New List(Of Line)
            Dim Sl As SelectionSet = pr.Value
            If pr.Status = PromptStatus.OK Then
                For Each item As SelectedObject In Sl
                    L = acTrans.GetObject(item.ObjectId, OpenMode.ForRead)
                    If Not IsDBNull(item) Then
                        Dim X As ResultBuffer = L.GetXDataForApplication("fenvilix")
                        If (X(1).Value = -11) Then
                            Lines.Add(L)
                        End If
                    End If
                Next
            End If
            Dim bt As BlockTable = acTrans.GetObject(数据库.BlockTableId, OpenMode.ForRead)
            Dim btr As BlockTableRecord = acTrans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)


            ' Each pass takes the first remaining line as the reference and erases every line Pick
            ' matches to it. Three overlapping copies therefore leave one line with Num = 3.
            While Lines.Count > 0
                Dim ReferenceLine As Line = Lines(0) : Lines.RemoveAt(0)
                Dim Num As Integer = 1
                If Lines.Count > 0 Then
                    Dim LC = Lines.Where(Function(xL) Pick(ReferenceLine, xL)).ToList()
                    If LC.Count > 0 Then
                        Num += LC.Count
                        For i = LC.Count - 1 To 0 Step -1
                            L = LC.Item(i)
                            Lines.Remove(L)
                            LC.RemoveAt(i)
                            L.UpgradeOpen()
                            L.Erase(True)
                        Next
                    End If
                End If
                ' Reference lines of 100 or less are erased instead of being processed.
                If ReferenceLine.Length > 100 Then
                    Dim X As ResultBuffer = ReferenceLine.GetXDataForApplication("fenvilix")
                    ' The bar text comes from XData item 2, and its count is replaced by the size
                    ' of the group.
                    Dim JJ As New ComboBet(X(2).Value, False)
                    JJ.Count1 = Num
                    Dim Rxa = GetJoint(ReferenceLine, JJ, X)
                    ReferenceLine.UpgradeOpen()
                    ReferenceLine.XData = Rxa(0)
                    ' The companion line is offset 300 to the left of the reference's direction
                    ' and runs the opposite way. For (0,0)-(6000,0) it runs from (6000,300) to
                    ' (0,300), and it takes the second buffer.
                    If Rxa.Count > 1 Then
                        Dim Sp1 = ReferenceLine.StartPoint
                        Dim ep1 = ReferenceLine.EndPoint
                        Dim aa1 As Double = ReferenceLine.Angle
                        Dim x12 As Double = 300 * Math.Cos(aa1)
                        Dim y22 As Double = 300 * Math.Sin(aa1)
                        Dim Sp2 As New Point3d(ep1.X - y22, ep1.Y + x12, 0)
                        Dim ep2 As New Point3d(Sp1.X - y22, Sp1.Y + x12, 0)
                        Dim Lx As New Line(Sp2, ep2)
                        Lx.SetDatabaseDefaults()
                        Lx.Layer = ReferenceLine.Layer
                        btr.AppendEntity(Lx)
                        acTrans.AddNewlyCreatedDBObject(Lx, True)
                        Lx.XData = Rxa(1)
                    End If
                Else
                    ReferenceLine.UpgradeOpen()
                    ReferenceLine.Erase(True)
                End If
            End While
            acTrans.Commit()
        End Using
    End Sub
    ''' <summary>
    ''' Two lines match when they are parallel, differ in length by at most 50, have equal XData
    ''' items 2, 4, 5 and 6, and L2's midpoint lies within 50 of the point RecentlyPt gives on L1.
    ''' </summary>
    Private Shared Function Pick(ByVal L1 As Line, ByVal L2 As Line) As Boolean
        Dim L As New X_LineD(L1)
        With L
            If .isParallel(L2) = False Then
                Return False
            End If
            If Math.Abs(GetDbLineLength(L1) - GetDbLineLength(L2)) > 50 Then
                Return False
            End If
            Dim JJ1 As ResultBuffer = L1.GetXDataForApplication("fenvilix")
            Dim JJ2 As ResultBuffer = L2.GetXDataForApplication("fenvilix")
            If JJ1(2).Value <> JJ2(2).Value Then Return False
            If JJ1(4).Value <> JJ2(4).Value Then Return False
            If JJ1(5).Value <> JJ2(5).Value Then Return False
            If JJ1(6).Value <> JJ2(6).Value Then Return False
            '-------------------------------两根线满足条件---------------------------
            Dim xpL1 = New X_LineD(L1)
            Dim Pt() As Double = xpL1.Middle()
            Dim Pt2() As Double = xpL1.RecentlyPt(New X_LineD(L2).Middle)
            Dim les As New X_LineD(Pt, Pt2)
            If les.Length > 50 Then Return False
            Return True
        End With
    End Function
    ''' <summary>
    ''' Decides whether a bar needs joints and builds one or two XData buffers of type 11. Each
    ''' end's extra length is its hook's planar length plus |Z|, so (0,150,100) gives 250; this is
    ''' reduced by YanShen times the bar value. All but an immediate single-buffer result go through
    ''' 接头计算.
    ''' </summary>
    Public Shared Function GetJoint(ByVal L As Line, ByVal JJ As ComboBet, ByVal XV As ResultBuffer) As List(Of ResultBuffer)
        Dim minSpacer As Integer
        Dim Sp2 As Point3d = XV(5).Value
        Dim ep2 As Point3d = XV(6).Value
        Dim Dip1 As Integer = Math.Abs(Math.Sqrt(Sp2.X ^ 2 + Sp2.Y ^ 2)) + Math.Abs(Sp2.Z)
        Dim Dip2 As Integer = Math.Abs(Math.Sqrt(ep2.X ^ 2 + ep2.Y ^ 2)) + Math.Abs(ep2.Z)
        Dim jdr1 As Single = CalSteelLine.YanShen(Sp2)
        Dim jdr2 As Single = CalSteelLine.YanShen(ep2)

        Dim jD() As Integer = New Integer() {StockLength, 1800, 2250, 3000, 4500, 6000, 1800, 2250, 3000, 1000, 1500}
        Dim ListRx As New List(Of ResultBuffer)
        Dim L1 As Double = GetDbLineLength(L)
        Dim KxS As Integer = 0
        Dim Pjk As Integer = 0
        Dim jdv As New Vector2d(L.EndPoint.X - L.StartPoint.X, L.EndPoint.Y - L.StartPoint.Y)
        Dim jds As Double = jdv.Length * 0.5
        ' When the total fits within StockLength, a single buffer is returned at once, without
        ' 接头计算.
        If (Dip1 + L1 + Dip2) - (jdr1 + jdr2) * JJ.Value1 <= StockLength Then
            Dim X As ResultBuffer = CalSteelLine.SetNewXData(11, JJ.Text, XV(4).Value, XV(3).Value, XV(5).Value, XV(6).Value, jds, XV(7).Value)
            ListRx.Add(X) : Return ListRx
        ElseIf (Dip1 <> Dip2) And JJ.Count1 > 1 Then
            Pjk = JJ.Count1 / 2
            KxS = JJ.Count1 - Pjk
            Dim X111 = CalSteelLine.SetNewXData(11, Pjk & JJ.Kind1 & JJ.Value1, XV(4).Value, XV(3).Value, XV(5).Value, XV(6).Value, jds, XV(7).Value)
            Dim X222 = CalSteelLine.SetNewXData(11, KxS & JJ.Kind1 & JJ.Value1, XV(4).Value, XV(3).Value, XV(6).Value, XV(5).Value, jds, XV(7).Value)
            ListRx.Add(X111) : ListRx.Add(X222)
        Else
            Dim X As ResultBuffer = CalSteelLine.SetNewXData(11, JJ.Text, XV(4).Value, XV(3).Value, XV(5).Value, XV(6).Value, jds, XV(7).Value)
            ListRx.Add(X)
        End If
        ' The formula result is parsed with Val; JointType 1 to 3 then forces it to zero.
        minSpacer = Val(NumEval.Eval(JointFormula, New String() {"d", JJ.Value1}))
        If JointType > 0 And JointType < 4 Then minSpacer = 0

        ' The first buffer is computed with start and end in line order. Later buffers swap the
        ' two ends to match their swapped hook slots.
        For i = 0 To ListRx.Count - 1
            If i = 0 Then
                接头计算(ListRx(i), JJ.Value1, StockLength, Dip1 - jdr1 * JJ.Value1, Dip2 - jdr2 * JJ.Value1, L1, JointType, minSpacer)
            Else
                接头计算(ListRx(i), JJ.Value1, StockLength, Dip2 - jdr2 * JJ.Value1, Dip1 - jdr1 * JJ.Value1, L1, JointType, minSpacer)
            End If
        Next
        Return ListRx
    End Function
    ''' <summary>
    ''' Encodes the hook codes of both ends as "left;right". Y = 0 gives 0. X = 0 gives 1 or 2 by
    ''' the sign of Y, and otherwise 3 or 4. A line running right-to-left or downward flips each
    ''' pair. A non-zero Z maps 3→5, 4→6, and 1/2 to 7/8 or 11/12 by the sign of Z. For LP
    ''' (0,200,0), RP at the origin and a left-to-right line, the result is "2;0".
    ''' </summary>
    Public Shared Function GetWg(ByVal L As Line, ByVal LP As Point3d, ByVal RP As Point3d) As String
        Dim RWG As Integer = 0, LWG As Integer = 0
        Dim IL As Boolean = False
        If L.StartPoint.X > L.EndPoint.X Or (L.StartPoint.X = L.EndPoint.X And L.StartPoint.Y > L.EndPoint.Y) Then IL = True
        If LP.Y <> 0 Then
            If LP.X = 0 Then '圆弯钩
                If LP.Y > 0 Then
                    If IL = True Then
                        LWG = 1
                    Else
                        LWG = 2
                    End If
                Else
                    If IL = True Then
                        LWG = 2
                    Else
                        LWG = 1
                    End If
                End If
            Else
                If LP.Y > 0 Then
                    If IL = True Then
                        LWG = 3
                    Else
                        LWG = 4
                    End If
                Else
                    If IL = True Then
                        LWG = 4
                    Else
                        LWG = 3
                    End If
                End If
            End If
            If LP.Z <> 0 Then
                If LWG = 3 Then LWG = 5
                If LWG = 4 Then LWG = 6
                If LP.Z > 0 Then
                    If LWG = 1 Then LWG = 7
                    If LWG = 2 Then LWG = 8
                Else
                    If LWG = 1 Then LWG = 11
                    If LWG = 2 Then LWG = 12
                End If
            End If
        End If
        If RP.Y <> 0 Then
            If RP.X = 0 Then '圆弯钩
                If RP.Y > 0 Then
                    If IL = True Then
                        RWG = 1
                    Else
                        RWG = 2
                    End If
                Else
                    If IL = True Then
                        RWG = 2
                    Else
                        RWG = 1
                    End If
                End If
            Else
                If RP.Y > 0 Then
                    If IL = True Then
                        RWG = 3
                    Else
                        RWG = 4
                    End If
                Else
                    If IL = True Then
                        RWG = 4
                    Else
                        RWG = 3
                    End If
                End If
            End If
            If RP.Z <> 0 Then
                If RWG = 3 Then RWG = 5
                If RWG = 4 Then RWG = 6
                If RP.Z > 0 Then
                    If RWG = 1 Then RWG = 7
                    If RWG = 2 Then RWG = 8
                Else
                    If RWG = 1 Then RWG = 11
                    If RWG = 2 Then RWG = 12
                End If
            End If
        End If
        Return LWG & ";" & RWG
    End Function
    ''' <summary>
    ''' Adds one text row for a line to OutArr under the key parsed from the text with "号". Each row
    ''' holds "0|kind+value|hooks|lengths|" and the bar count.
    ''' </summary>
    Public Shared Sub GetData(ByVal Lx As Line, ByVal OutArr As Dictionary(Of String, List(Of Object)))
        Dim Texts As New List(Of Object), TL As String, Jk As List(Of Integer)
        Dim X As ResultBuffer = Lx.GetXDataForApplication("fenvilix")
        Dim jjc As String = X(3).Value
        TL = Expression.GetValue(jjc, "号", False)

        Dim jjb As New OddsBet(jjc, False)
        Dim f As Point3d = X(4).Value
        Dim t As Point3d = X(5).Value
        ' Converting to Integer rounds the planar hook length, so 300.4 becomes 300.
        Dim Dip1 As Integer = Math.Abs(Math.Sqrt(f.X ^ 2 + f.Y ^ 2))
        Dim Dip2 As Integer = Math.Abs(Math.Sqrt(t.X ^ 2 + t.Y ^ 2))
        Dim TRx As String = "{0}|{1}|{2}|{3}|{4}"
        ' A hook with Z is written as "Z;planar" at the start but "planar;Z" at the end. For
        ' example, (0,300,100) gives "100;300" and "300;100"; a zero planar length gives an empty
        ' string.
        Dim s1 As String = If(Dip1 > 0, If(f.Z <> 0, Math.Abs(f.Z) & ";" & Dip1, Dip1), "")
        Dim s2 As String = If(Dip2 > 0, If(t.Z <> 0, Dip2 & ";" & Math.Abs(t.Z), Dip2), "")
        Dim Wg As String = GetWg(Lx, f, t)
        Jk = Expression.GetJtouS(X(3).Value)
        Dim L As Long = GetDbLineLength(Lx)

        ' For each joint segment the text gets the segment length, and L drops by that length
        ' minus the lap Jkk. With L = 12000, one segment of 9000 and Jkk = 700, the lengths read
        ' "9000;3700", the separator is "搭", and the text ends "搭700 总长12000".
        If Jk IsNot Nothing Then
            Dim Jkk As Integer = Val(Expression.GetValue(X(3).Value, "JC", False))
            Dim LL As Long = L, Zh As String = "", Dra As String = "", Dk As String = If(Jkk > 0, "搭", "套")
            For i = 0 To Jk.Count - 1
                Zh &= Jk.Item(i) & ";" : Dra &= Dk & If(i < Jk.Count - 1, ",", "")
                L -= Jk.Item(i) - Jkk
            Next
            Zh &= L
            Zh = s1 & "+" & Zh & "+" & s2 & "+" & Dra & "+" & If(Jkk > 0, "搭" & Jkk, "") & " 总长" & LL
            Texts.Add(New Object() {String.Format(TRx, 0, jjb.Kind1 & jjb.Value1, Wg, Zh, ""), jjb.Count1})
        Else
            ' With no joints, the single length is written between the two hook texts, and the
            ' joint fields are left empty.
            Dim S3 As String = s1 & "+" & L & "+" & s2 & "++"
            Texts.Add(New Object() {String.Format(TRx, 0, jjb.Kind1 & jjb.Value1, Wg, S3, ""), jjb.Count1})
        End If

        ' Rows are appended when the key already exists; otherwise the key is added with this
        ' list.
        If OutArr.ContainsKey(TL) Then OutArr(TL).AddRange(Texts) Else OutArr.Add(TL, Texts)
    End Sub

    ''' <summary>
    ''' Layout command. It reads the spacing spec, groups any selected lines with Pick2, and erases
    ''' the duplicates. Each reference line longer than 100 is trimmed by V2(0) at the start and
    ''' V2(1) at the end, then passed to SetData3 with the count text; shorter reference lines are
    ''' left unchanged.
    ''' </summary>
    <CommandMethod("JiChuGangJingToolCoomS")> _
    Public Shared Sub RunRebarLayoutCommand()
        Dim L As Line
        Dim JJC As New OddsBet(钢筋工具.设置.SpacingSpec, False)
        ' A spec whose Value1 is zero ends the command before anything is selected.
        If JJC.Value1 = 0 Then Exit Sub
        钢筋工具.左钩长 = CalSteelLine.GetDanPot(钢筋工具.设置.LeftHook)
        钢筋工具.右钩长 = CalSteelLine.GetDanPot(钢筋工具.设置.RightHook)

        Dim bfcs = 钢筋工具.设置.ProtectiveLayer, V2 = 钢筋工具.GetV2(bfcs, JJC.Value1)

        Using acTrans As Transaction = 数据库.TransactionManager.StartTransaction
            Dim Tvs(0) As TypedValue
            Tvs.SetValue(New TypedValue(DxfCode.Start, "LINE"), 0)
            Dim Selector As New SelectionFilter(Tvs)  '定义选择过滤器
            Dim pr As PromptSelectionResult = 文档.Editor.GetSelection(Selector)
            Dim Lines As New List(Of Line)
            Dim Sl As SelectionSet = pr.Value
            If pr.Status = PromptStatus.OK Then
                For Each item As SelectedObject In Sl
                    L = acTrans.GetObject(item.ObjectId, OpenMode.ForRead)
                    If Not IsDBNull(item) Then
                        Lines.Add(L)
                    End If
                Next
            End If
            Dim bt As BlockTable = acTrans.GetObject(数据库.BlockTableId, OpenMode.ForRead)
            Dim btr As BlockTableRecord = acTrans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)


            While Lines.Count > 0
                Dim ReferenceLine As Line = Lines(0) : Lines.RemoveAt(0)
                Dim Num As Integer = 1
                If Lines.Count > 0 Then                                                                            '如果Lines中还有符合条件的元素
                    Dim LC = Lines.Where(Function(xL) Pick2(ReferenceLine, xL)).ToList()                 '将所有符合条件的元素放入LC中
                    If LC.Count > 0 Then
                        Num += LC.Count                                                                            '数量累加
                        For i = LC.Count - 1 To 0 Step -1                                                    '从大到小的迭代，减少中间量移动的时间消耗
                            L = LC.Item(i)
                            Lines.Remove(L)
                            LC.RemoveAt(i)
                            L.UpgradeOpen()
                            L.Erase(True)
                        Next
                    End If
                End If

                If ReferenceLine.Length > 100 Then
                    ReferenceLine.UpgradeOpen()
                    Dim sa As Double = ReferenceLine.Angle
                    Dim VA As New Vector3d(V2(0) * Math.Cos(sa), V2(0) * Math.Sin(sa), 0)
                    Dim VB As New Vector3d(V2(1) * Math.Cos(sa), V2(1) * Math.Sin(sa), 0)
                    ReferenceLine.StartPoint += VA
                    ReferenceLine.EndPoint -= VB
                    钢筋工具.SetData3(ReferenceLine, ReferenceLine.Length, Num & JJC.Kind1 & JJC.Value1)
                End If
            End While
            acTrans.Commit()
        End Using
    End Sub
    ''' <summary>
    ''' Same grouping test as Pick but without comparing XData, so it works on plain lines.
    ''' </summary>
    Private Shared Function Pick2(ByVal L1 As Line, ByVal L2 As Line) As Boolean
        Dim L As New X_LineD(L1)
        With L
            If .isParallel(L2) = False Then
                Return False
            End If
            If Math.Abs(GetDbLineLength(L1) - GetDbLineLength(L2)) > 50 Then
                Return False
            End If
            '-------------------------------两根线满足条件---------------------------
            Dim xpL1 = New X_LineD(L1)
            Dim Pt() As Double = xpL1.Middle()
            Dim Pt2() As Double = xpL1.RecentlyPt(New X_LineD(L2).Middle)
            Dim les As New X_LineD(Pt, Pt2)
            If les.Length > 50 Then Return False

            Return True
        End With
    End Function

    ''' <summary>
    ''' Reads every run of digits in the typed text in order, so "1000,500 300" gives 1000, 500 and
    ''' 300. It then repeats CuttingF with those values until it returns False.
    ''' </summary>
    <CommandMethod("JiChuGangJingToolCoomF")> _
    Public Shared Sub subCuttingF()
        Dim YSd As New List(Of Double)
        Dim PSO = New PromptStringOptions(vbLf & "输入延伸长度: ")
        PSO.DefaultValue = YanShenData
        Dim RS = 文档.Editor.GetString(PSO)
        If RS.Status = PromptStatus.OK Then
            Dim DS = RS.StringResult
            Dim Ds2 As String = DS
            ' Each pass removes only the first match, so the loop ends once no digits remain.
            Do While Regex.IsMatch(Ds2, "\d+")
                Dim mh = Regex.Match(Ds2, "\d+")
                YSd.Add(Val(mh.Value))
                Ds2 = New Regex("\d+").Replace(Ds2, "", 1)
            Loop
            ' Text without digits ends the command and leaves the stored default unchanged.
            If YSd.Count = 0 Then Exit Sub
            YanShenData = DS
            Dim bGoOn As Boolean = True
            While bGoOn = True
                bGoOn = CuttingF(YSd)
            End While
        End If
    End Sub

End Class
