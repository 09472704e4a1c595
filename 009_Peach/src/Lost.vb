Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports System.Text.RegularExpressions

' Members of the plug-in's own types that their callers use and the decompiled files lost.

Partial Public Class CalSteelLine
    Partial Public Structure Data
        ''' <summary>
        ''' From a bar line: ends, direction, and the reading side. A bar running leftward (or
        ''' straight down) reads from its end: ViewDirection is reversed and Scale is -1, so offsets
        ''' across the bar land on the same side of its text.
        ''' </summary>
        Public Sub New(ByVal L As Line)
            Me.New(New X_LineD(L))
        End Sub
        Public Sub New(ByVal L As X_LineD)
            SP = New Point3d(L.StartX, L.StartY, 0)
            EP = New Point3d(L.EndX, L.EndY, 0)
            Dim v = EP - SP
            Angle = Math.Atan2(v.Y, v.X)
            If Angle < 0 Then Angle += 2 * Math.PI
            SinAngle = Math.Sin(Angle) : CosAngle = Math.Cos(Angle)
            Dim n As Integer
            ViewDirection = L.GetVec(n).GetNormal
            Scale = n
            YAxisVector = New Vector3d(-ViewDirection.Y, ViewDirection.X, 0)
        End Sub
    End Structure

    ''' <summary>
    ''' A break inside a joint (within half its length, at least 100, of its centre) splits the bar
    ''' at the joint's two ends, so the pieces overlap by the joint: Lx keeps up to the joint's far
    ''' end, the returned line runs from its near end to the bar's end with the later joints.
    ''' Nothing when the break is not at a joint.
    ''' </summary>
    Private Shared Function DaduanJieTou(ByVal Lx As Line, ByVal L As Double, ByVal XV As TypedValue(), ByVal Data As Data) As Line
        Dim S As Double = 0
        For i As Integer = 9 To XV.Length - 1
            If XV(i).TypeCode <> 1010 Then Continue For
            Dim P As Point3d = XV(i).Value
            S += P.X
            If Math.Abs(L - S) > Math.Max(100, P.Z / 2) Then Continue For
            Dim A As Double = S - P.Z / 2, B As Double = S + P.Z / 2
            Dim LineB As New Line(New Point3d(Data.SP.X + Data.CosAngle * A, Data.SP.Y + Data.SinAngle * A, 0), Data.EP)
            LineB.SetDatabaseDefaults()
            LineB.Layer = Lx.Layer
            LineB.Color = Lx.Color
            Dim Rb As New ResultBuffer
            For k = 0 To 8
                Rb.Add(If(k = 5, New TypedValue(1010, New Point3d(0, 0, 0)), If(k = 8, New TypedValue(1040, (Data.SP.DistanceTo(Data.EP) - A) / 2), XV(k))))
            Next
            Dim first As Boolean = True
            For k = i + 1 To XV.Length - 1
                If XV(k).TypeCode <> 1010 Then Continue For
                Dim Q As Point3d = XV(k).Value
                If first Then Q = New Point3d(Q.X + P.Z / 2, Q.Y, Q.Z) : first = False
                Rb.Add(New TypedValue(1010, Q))
            Next
            LineB.XData = CheckJetou(Rb, GetDbLineLength(LineB))
            Lx.EndPoint = New Point3d(Data.SP.X + Data.CosAngle * B, Data.SP.Y + Data.SinAngle * B, 0)
            Dim Ra As New ResultBuffer
            For k = 0 To i - 1
                Ra.Add(If(k = 6, New TypedValue(1010, New Point3d(0, 0, 0)), If(k = 8, New TypedValue(1040, B / 2), XV(k))))
            Next
            Lx.XData = Ra
            Return LineB
        Next
        Return Nothing
    End Function
End Class

Partial Public Class 基础构件
    ''' <summary>
    ''' Extends the picked end of a raft bar by the first length, and its other end by the second
    ''' when one is given. False when the pick is cancelled.
    ''' </summary>
    Private Shared Function CuttingF(ByVal YSd As List(Of Double)) As Boolean
        Dim utr As PromptEntityResult = GetEntity(vbLf & "选择钢筋端部", GetType(Line))
        If utr Is Nothing Then Return False
        Using trans As Transaction = 数据库.TransactionManager.StartTransaction()
            Dim Lx As Line = trans.GetObject(utr.ObjectId, OpenMode.ForWrite)
            Dim NV As ResultBuffer = Lx.GetXDataForApplication("fenvilix")
            If NV Is Nothing OrElse Math.Abs(NV(1).Value) <> 11 Then Return True
            Dim Data As New Data(Lx)
            Dim nearStart As Boolean = Lx.StartPoint.DistanceTo(utr.PickedPoint) < Lx.EndPoint.DistanceTo(utr.PickedPoint)
            Dim a As Double = YSd(0), b As Double = If(YSd.Count > 1, YSd(1), 0)
            Dim ds As Double = If(nearStart, a, b), de As Double = If(nearStart, b, a)
            Lx.StartPoint = New Point3d(Data.SP.X - Data.CosAngle * ds, Data.SP.Y - Data.SinAngle * ds, 0)
            Lx.EndPoint = New Point3d(Data.EP.X + Data.CosAngle * de, Data.EP.Y + Data.SinAngle * de, 0)
            Lx.XData = SetXDataAt(CheckJetou(NV, GetDbLineLength(Lx)).AsArray, 8, New TypedValue(1040, GetDbLineLength(Lx) / 2))
            trans.Commit()
        End Using
        Return True
    End Function
End Class

Partial Public Class CtForm_Tool
    ''' <summary>
    ''' The outline from the picked lines' ends (two points a line, shared corners twice), in order
    ''' around it, each corner once, turning clockwise as Pianyi needs to move the corners inward.
    ''' </summary>
    Private Shared Function MToBao(ByVal PP As List(Of Double())) As List(Of Double())
        Dim Same = Function(a As Double(), b As Double()) Math.Abs(a(0) - b(0)) < 1 AndAlso Math.Abs(a(1) - b(1)) < 1
        Dim segs As New List(Of Double()())
        For i = 0 To PP.Count - 2 Step 2
            segs.Add({PP(i), PP(i + 1)})
        Next
        Dim ring As New List(Of Double()) From {segs(0)(0), segs(0)(1)}
        segs.RemoveAt(0)
        Do While segs.Count > 0
            Dim last = ring.Last
            Dim k = segs.FindIndex(Function(s) Same(s(0), last) OrElse Same(s(1), last))
            If k < 0 Then Exit Do
            Dim nxt = If(Same(segs(k)(0), last), segs(k)(1), segs(k)(0))
            segs.RemoveAt(k)
            If Same(nxt, ring(0)) Then Exit Do
            ring.Add(nxt)
        Loop
        If Enumerable.Range(0, ring.Count).Sum(Function(i) ring(i)(0) * ring((i + 1) Mod ring.Count)(1) - ring((i + 1) Mod ring.Count)(0) * ring(i)(1)) > 0 Then ring.Reverse()
        Return ring
    End Function

    ''' <summary>
    ''' Bar lengths sorted into groups {length, count}; with ranges, more than three different
    ''' lengths make one group {longest, shortest, count}.
    ''' </summary>
    Private Shared Function 长度分捡(ByVal L As List(Of Long), ByVal ranges As Boolean) As List(Of Long())
        Dim groups = L.GroupBy(Function(v) v).OrderByDescending(Function(g) g.Key).Select(Function(g) New Long() {g.Key, g.Count}).ToList
        If ranges AndAlso groups.Count > 3 Then Return New List(Of Long()) From {New Long() {L.Max, L.Min, L.Count}}
        Return groups
    End Function
End Class

Partial Public Class DrawRuleLine
    Private Function GetTextStyle(ByVal H As Integer) As TextStyle
        Dim ts As New TextStyle
        ts.TextSize = H
        ts.FileName = "romans.shx"
        ts.BigFontFileName = "gbcbig.shx"
        Return ts
    End Function

    ''' <summary>
    ''' Text of height H centred on the middle of line, offset across it (to its left for side 1,
    ''' its right for side -1) and written along dir.
    ''' </summary>
    Private Sub DrawMText(ByVal line As X_LineD, ByVal text As String, ByVal H As Double, ByVal offset As Double, ByVal dir As Vector3d, ByVal side As Integer, ByVal wd As WorldDraw)
        Dim m = line.Middle
        Dim a = line.Angle
        Dim ts = GetTextStyle(H)
        Dim w = ts.ExtentsBox(text, False, False, wd).MaxPoint.X
        Dim u = dir.GetNormal
        Dim p As New Point3d(m(0) - Math.Sin(a) * offset * side - u.X * w / 2, m(1) + Math.Cos(a) * offset * side - u.Y * w / 2, 0)
        wd.Geometry.Text(p, Vector3d.ZAxis, dir, text, True, ts)
    End Sub
End Class

Partial Public Class 底筋标注
    ''' <summary>A length label: its position, rotation and value.</summary>
    Public Sub AddL(ByVal pt As Point3d, ByVal rotation As Double, ByVal length As Integer)
        AddL(New Object() {pt, rotation, length})
    End Sub
End Class

Partial Public Class 板属性
    ''' <summary>
    ''' Reads a slab label that is not a plain length: a bar spec goes to X (or Y when the text
    ''' names Y first), the numbers left over are the top bars' reaches CANG1 and CANG2.
    ''' </summary>
    Public Sub FaiYi(ByVal t As String, ByRef XBar As OddsBet, ByRef YBar As OddsBet, ByRef CANG1 As Integer, ByRef CANG2 As Integer)
        Dim s = Symbol(t).ToUpper
        Dim b As New OddsBet(s, True)
        If b.Value1 > 0 Then
            If s.IndexOf("Y") > -1 AndAlso (s.IndexOf("X") < 0 OrElse s.IndexOf("Y") < s.IndexOf("X")) Then YBar = b Else XBar = b
        End If
        For Each m As Match In Regex.Matches(s, "\d{2,5}")
            If CANG1 = 0 Then
                CANG1 = Val(m.Value)
            ElseIf CANG2 = 0 Then
                CANG2 = Val(m.Value)
            End If
        Next
    End Sub
End Class

Partial Public Structure X_LineF
    ''' <summary>True when the segment crosses the rectangle or lies in it.</summary>
    Public Function isIntersect(ByVal rect As System.Drawing.RectangleF) As Boolean
        If rect.Contains(SPoint) OrElse rect.Contains(EPoint) Then Return True
        Dim c = {New System.Drawing.PointF(rect.Left, rect.Top), New System.Drawing.PointF(rect.Right, rect.Top), New System.Drawing.PointF(rect.Right, rect.Bottom), New System.Drawing.PointF(rect.Left, rect.Bottom)}
        For i = 0 To 3
            If isIntersect(New X_LineF(c(i), c((i + 1) Mod 4))) > 0 Then Return True
        Next
        Return False
    End Function
End Structure

''' <summary>The beam page's setting, kept in the 梁 section of Settings_Default.</summary>
Public Class 梁设置
    ''' <summary>The anchorage in bar diameters (梁分析.ScaleFactor); 35, as the joint formula's 35*d, until set.</summary>
    <System.ComponentModel.DisplayName("锚固长度(d)"), System.ComponentModel.Category("基本")>
    Property ScaleFactor() As Integer
        Get
            Dim s = Settings_Default("梁", "锚固")
            Return If(s = "", 35, Val(s))
        End Get
        Set(ByVal value As Integer)
            Settings_Default("梁", "锚固") = value
        End Set
    End Property
End Class

Partial Public Class 梁分析
    ''' <summary>
    ''' Adds one beam's steel: the wide segments of its polyline are the spans, the narrow ones
    ''' the supports between them; the collected annotation gives section, stirrups, waist and
    ''' through bars, each span's texts its own bars. A beam that fails is counted and noted.
    ''' </summary>
    Private Sub GetData(ByVal pl As Polyline, ByVal d As LangPolyline.LData)
        LanSL += 1
        Try
            Dim J As String = Symbol(d.JiZong)
            Dim ty = Regex.Match(J, "[A-Z]+")
            L_Ty = If(ty.Success, ty.Value, "KL")
            L_Jm = New Jiemian(J)
            L_GJ = New Gujing(J, True)
            L_YJ = New LGjing(J, True)
            Dim tops As New GjingP(J, False)
            L_TJ = tops.Text
            L_BJ = New GjingP(J, True).Text
            Dim spans As New List(Of BeamSpan)
            Dim support As SpanSupport = Nothing
            For i = 0 To pl.NumberOfVertices - 2
                Dim len As Long = pl.GetPoint2dAt(i).GetDistanceTo(pl.GetPoint2dAt(i + 1))
                If pl.GetEndWidthAt(i) = 0 Then
                    support = New SpanSupport(len)
                    If spans.Count > 0 AndAlso spans.Last.RightSupport Is Nothing Then
                        spans.Last.RightSupport = support : support.LeftSpan = spans.Last
                    End If
                Else
                    Dim n = spans.Count
                    Dim s As New BeamSpan(len)
                    If support IsNot Nothing AndAlso support.RightSpan Is Nothing Then s.LeftSupport = support : support.RightSpan = s
                    s.TopLeftBars = New GjingP(If(n < d.TopLeftTexts.Count AndAlso Symbol(d.TopLeftTexts(n)) <> "", Symbol(d.TopLeftTexts(n)), L_TJ))
                    s.TopRightBars = New GjingP(If(n < d.TopRightTexts.Count AndAlso Symbol(d.TopRightTexts(n)) <> "", Symbol(d.TopRightTexts(n)), L_TJ))
                    s.TopCenterBars = New GjingP(If(n < d.CenterTexts.Count AndAlso Symbol(d.CenterTexts(n)) <> "", Symbol(d.CenterTexts(n)), L_TJ))
                    s.BottomCenterBars = New GjingP(If(n < d.BottomTexts.Count AndAlso Symbol(d.BottomTexts(n)) <> "", Symbol(d.BottomTexts(n)), L_BJ))
                    s.Stirrup = L_GJ
                    s.WaistBar = L_YJ
                    s.Section = L_Jm
                    If n < d.FujaS.Count AndAlso d.FujaS(n) <> "" Then s._Diao = {Symbol(d.FujaS(n))}
                    spans.Add(s)
                    support = Nothing
                End If
            Next
            For Each s In spans
                s.GetData()
            Next
        Catch ex As Exception
            CLanSL += 1
            ErText &= d.JiZong.Replace(vbCrLf, " ") & ": " & ex.Message & vbCrLf
        End Try
    End Sub
End Class

Partial Public Class Brept
    Public Sub New(ByVal p As Point3d)
        Point = New Point2d(p.X, p.Y)
    End Sub
End Class

Partial Public Class RebarMark
    Public Sub New()
    End Sub
    ''' <summary>A stirrup mark read back from the xdata that Buff writes.</summary>
    Public Sub New(ByVal rb As ResultBuffer)
        Dim t As String = rb(2).Value
        Spec = New GJing(t)
        Data = rb(3).Value
        Mark = rb(4).Value
        Dim p5 As Point3d = rb(5).Value, p6 As Point3d = rb(6).Value, p7 As Point3d = rb(7).Value, p8 As Point3d = rb(8).Value
        Elevation = p5.Z
        mSize.Width = p6.X : mSize.Height = p6.Y
        Height1 = p7.X : Height2 = p7.Y
        Offset1 = p8.X : Offset2 = p8.Y
    End Sub
End Class

Partial Public Class 梁属性
    Public Sub New(ByVal pl As Polyline)
        InitializeComponent()
        Me.PL = pl
        XData = New LangPolyline.LData(pl.GetXDataForApplication("fenvilix"))
        TextBox1.Text = XData.JiZong
    End Sub
End Class

Partial Public Class LineRecJig2
    ''' <summary>Drags a copy of the bar: x, y is where it is picked up; X1..Y2 lead from there back to its ends.</summary>
    Public Sub New(ByVal L As Line, ByVal x As Double, ByVal y As Double)
        Lf = L
        UPT = New Point3d(x, y, 0)
        outPt = UPT
        X1 = x - L.StartPoint.X : Y1 = y - L.StartPoint.Y
        X2 = x - L.EndPoint.X : Y2 = y - L.EndPoint.Y
    End Sub
End Class

Partial Public Class NumEval
    ''' <summary>Eval with the variable names and values given as objects (turned to text).</summary>
    Public Shared Function Eval(ByVal Express As String, ByVal ParamArray Values() As Object) As String
        Return Eval(Express, Values.Select(Function(v) CStr(v)).ToArray)
    End Function
End Class

Partial Public Class 平板计算
    ''' <summary>The slab's bar layer, and its bar labels from its spec: X first, Y second (X when there is none).</summary>
    Private Shared Sub SetLabels(ByVal layer As String)
        AddLayer(layer)
        Dim s As String = 板属性.规格间距
        DJ_Xjj = New OddsBet(s, True)
        DJ_Yjj = New OddsBet(s, False)
        If DJ_Yjj.Rate = 0 Then DJ_Yjj = DJ_Xjj
        GjLabel = DJ_Xjj
    End Sub

    <Autodesk.AutoCAD.Runtime.CommandMethod("GangJingToolPinBanBuJingA")>
    Public Shared Sub PinBanBuJingA()
        SetLabels("E计算_板底筋")
        Do While 底筋()
        Loop
    End Sub
    <Autodesk.AutoCAD.Runtime.CommandMethod("GangJingToolPinBanBuJingA2")>
    Public Shared Sub PinBanBuJingA2()
        SetLabels("E计算_板底筋")
        Do While 底筋单向(False)
        Loop
    End Sub
    <Autodesk.AutoCAD.Runtime.CommandMethod("GangJingToolPinBanBuJingB")>
    Public Shared Sub PinBanBuJingB()
        SetLabels("E计算_板盖筋")
        Do While 盖筋(False)
        Loop
    End Sub
    <Autodesk.AutoCAD.Runtime.CommandMethod("GangJingToolPinBanBuJingB2")>
    Public Shared Sub PinBanBuJingB2()
        SetLabels("E计算_板盖筋")
        Do While 盖筋(True)
        Loop
    End Sub
    <Autodesk.AutoCAD.Runtime.CommandMethod("GangJingToolPinBanBuJingB3")>
    Public Shared Sub PinBanBuJingB3()
        SetLabels("E计算_板盖筋")
        Do While 盖筋2()
        Loop
    End Sub
    <Autodesk.AutoCAD.Runtime.CommandMethod("GangJingToolPinBanBuJingC")>
    Public Shared Sub PinBanBuJingC()
        SetLabels("E计算_分步筋")
        Do While 分步筋()
        Loop
    End Sub
End Class
