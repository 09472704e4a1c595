' Implements AutoCAD commands and helpers for rebar drawn as lines or lightweight polylines that
' carry XData under the application name "fenvilix". On lines that buffer holds the following
' entries: 0 is the application name and 1 an integer id, where 11 marks a bar. Entries 2 to 4 are
' strings. Entries 5 and 6 are the left and right hook points, 7 is a text-height point and 8 is
' half the line length. From 9 on there is one point per joint: X is the offset from the previous
' joint, Y the type code and Z the joint length. Each command opens its own transaction, reads
' that buffer, rebuilds it through SetXDataAt, CheckJetou or CalSpecialLine.ModifyXdata, and
' commits. Polyline bars use a different layout reached only through CalSpecialLine, and GetData
' and BJdata turn a line's buffer into schedule text.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports System.Text.RegularExpressions

Partial Public Class CalSteelLine
    ''' <summary>
    ''' Parsed by GetDanPot into the hook point that 修改端部 writes; an empty or unparsable string
    ''' yields the zero point, which GetPolyline, HookLen and GetWg2 all treat as no hook because
    ''' its Y is 0.
    ''' </summary>
    Public Shared EndPotText As String = "" '钢筋端部
    ''' <summary>
    ''' Selects the XData text field that 修改参数 and 编号 overwrite. 修改参数 and 修改编号 accept only 2
    ''' to 4. On polylines 4 is written at index 3, and 修改参数 skips 3.
    ''' </summary>
    Public Shared FieldIndex As Short = 0
    ''' <summary>
    ''' With FieldIndex 2 this text is parsed with ComboBet or OddsBet and merged with the stored
    ''' description; with 3 it is written as is; with 4 it is first passed through
    ''' Expression.RaiseNO2 or Expression.RaiseNO.
    ''' </summary>
    Public Shared RebarText As String = "" '钢筋编号
    ''' <summary>
    ''' Joint type codes 1 to 3 store no length. Any other code takes its length from
    ''' ChangeJointFormula, evaluated with d and D set to the bar diameter.
    ''' </summary>
    Public Shared ChangeJointType As Short = 0 '钢筋接头
    ''' <summary>
    ''' Evaluated per picked bar by NumEval.Eval, so one formula yields different lengths for
    ''' different diameters; the result is made absolute and stored as an Integer in the joint's Z.
    ''' </summary>
    Public Shared ChangeJointFormula As String = "" '钢筋接头长度
    ''' <summary>
    ''' Type code written into the Y of each joint 添加接头 inserts; 1 to 3 store length 0, and 1 and 2
    ''' also snap to the bar start within 100 of it or to the bar end within 150 of it.
    ''' </summary>
    Public Shared AddJointType As Short = 0
    ''' <summary>
    ''' Length formula for 添加接头, evaluated with d and D set to the diameter GetZJ reads from entry
    ''' 2; a zero result cancels the insertion for that pick.
    ''' </summary>
    Public Shared AddJointFormula As String = ""
    ''' <summary>
    ''' Last value entered in 延伸钢筋 and reused as the prompt default; a negative value moves the
    ''' picked end inward along the bar instead of outward.
    ''' </summary>
    Public Shared ExtendLength As Integer = 0 '延伸钢筋长度
    ''' <summary>
    ''' Read by 设置字高 by index. Index 0 is for the 编号 attribute and the point's Z, 1 for the 间距
    ''' attributes and Y, and 2 for the L attributes and X. On attributes zero hides, a positive
    ''' value sets the height and shows, and a negative value leaves it alone. On XData points any
    ''' value that is not negative is written.
    ''' </summary>
    Public Shared TextHeights() As Integer
    ''' <summary>
    ''' Type code 重算钢筋 writes into every joint it lays out; codes 1 to 3 use length 0 and skip
    ''' RecalcJointFormula.
    ''' </summary>
    Public Shared RecalcJointType As Short = 0
    ''' <summary>
    ''' Evaluated by 重算钢筋 with d and D set to the bar diameter; a zero result leaves the picked bar
    ''' unchanged.
    ''' </summary>
    Public Shared RecalcJointFormula As String = "" '接头长度
    ''' <summary>
    ''' Last text entered in 重算钢筋; every run of digits in it is a stock length, e.g. "9000 6000"
    ''' gives 9000 for the first piece and 6000 for every later one.
    ''' </summary>
    Public Shared ConnectLengthText As String = "9000" '最大长度
    ''' <summary>
    ''' Raised after 修改参数, 修改编号 and 设置字高 commit, with the current FieldIndex and RebarText.
    ''' </summary>
    Public Shared Event onSetText(ByVal i As Short, ByVal Value As String)
    Private JeDuanZI As Integer = 1
    ''' <summary>
    ''' Shared across 绘制箍筋 runs: created once, edited in Dialog1, and its Buff copied onto each line
    ''' G_Jin draws.
    ''' </summary>
    Private Shared GUU As RebarMark
    ''' <summary>
    ''' Takes the hook points from entries 5 and 6, so NV must be a bar buffer with at least seven
    ''' entries.
    ''' </summary>
    Public Shared Function GetPolyline(ByVal Data As Data, ByVal NV() As TypedValue, ByVal Hok() As Boolean) As Polyline
        Dim LHook, RHook As Point3d
        LHook = CType(NV(5).Value, Point3d)
        RHook = CType(NV(6).Value, Point3d)
        Return GetPolyline(Data, LHook, RHook, Hok)
    End Function
    ''' <summary>
    ''' Builds a bar outline with every vertex at width 40: optional left-hook vertices, the two
    ''' Data points, then optional right-hook vertices. A hook's X runs along the bar away from its
    ''' end, and its Y runs across the bar scaled by Data.Scale. A nonzero Z adds a further leg
    ''' parallel to the bar, pointing outward. For the same sign of Y, both hooks bend to the same
    ''' side.
    ''' </summary>
    Public Shared Function GetPolyline(ByVal Data As Data, ByVal LHook As Point3d, ByVal RHook As Point3d, ByVal Hok() As Boolean) As Polyline
        Dim Pl As New Polyline
        Pl.SetDatabaseDefaults()
        Dim i As Integer = 0
        Dim L, U, L1, U1 As Double
        ' The Z leg's far point goes in first so the polyline runs from the hook tip toward
        ' Data.SP. For example, with Data.SP (0,0), angle 0, Scale 1 and LHook (0,300,100), the
        ' vertices are (-100,-300), (0,-300), then (0,0).
        If LHook.Y <> 0 Then
            L = Data.SP.X + LHook.Y * Data.SinAngle * Data.Scale - LHook.X * Data.CosAngle
            U = Data.SP.Y - LHook.Y * Data.CosAngle * Data.Scale - LHook.X * Data.SinAngle
            If LHook.Z <> 0 Then
                Pl.AddVertexAt(i, New Point2d(L - LHook.Z * Data.CosAngle, U - LHook.Z * Data.SinAngle), 0, 40, 40)
                i += 1
            End If
            Pl.AddVertexAt(i, New Point2d(L, U), 0, 40, 40)
            i += 1
        Else
            ' Without a left hook, Hok(0) adds a single vertex 100 along the bar from Data.SP and
            ' 57 across it (scaled by Data.Scale), on the side opposite a hook with positive Y.
            If Hok(0) Then
                Pl.AddVertexAt(i, New Point2d(Data.SP.X + Data.CosAngle * 100 - Data.SinAngle * 57 * Data.Scale, Data.SP.Y + Data.SinAngle * 100 + Data.CosAngle * 57 * Data.Scale), 0, 40, 40)
                i += 1
            End If

        End If
        Pl.AddVertexAt(i, New Point2d(Data.SP.X, Data.SP.Y), 0, 40, 40)
        i += 1
        Pl.AddVertexAt(i, New Point2d(Data.EP.X, Data.EP.Y), 0, 40, 40)
        i += 1
        ' Mirrors the left end: the hook point follows Data.EP, and its Z leg comes after it so
        ' the polyline ends at the tip.
        If RHook.Y <> 0 Then
            L1 = Data.EP.X + RHook.Y * Data.SinAngle * Data.Scale + RHook.X * Data.CosAngle
            U1 = Data.EP.Y - RHook.Y * Data.CosAngle * Data.Scale + RHook.X * Data.SinAngle
            Pl.AddVertexAt(i, New Point2d(L1, U1), 0, 40, 40)
            i += 1
            If RHook.Z <> 0 Then
                Pl.AddVertexAt(i, New Point2d(L1 + RHook.Z * Data.CosAngle, U1 + RHook.Z * Data.SinAngle), 0, 40, 40)
            End If
        Else
            ' Hok(1) adds a vertex 100 back from Data.EP and 57 across, on the same side as the
            ' left tick.
            If Hok(1) Then
                Pl.AddVertexAt(i, New Point2d(Data.EP.X - Data.CosAngle * 100 - Data.SinAngle * 57 * Data.Scale, Data.EP.Y - Data.SinAngle * 100 + Data.CosAngle * 57 * Data.Scale), 0, 40, 40)
            End If
        End If
        Return Pl
    End Function
    ''' <summary>
    ''' Returns the joint symbol for a joint centred at (X, Y). CInt(JP.Y) picks the shape and JP.Z
    ''' sizes it, oriented by Data.CosAngle and Data.SinAngle. Codes 1 and 2 give a 100-long segment
    ''' of width 80, and code 2 adds a thin S-shaped stroke. Code 3 gives a ring, 4 and 5 a diagonal
    ''' bar spanning JP.Z, and any other code, 0 included, gives a JP.Z-long line with thick marks.
    ''' </summary>
    Public Shared Function GetPolyline(ByVal Data As Data, ByVal X As Double, ByVal Y As Double, ByVal JP As Point3d) As Polyline()
        Dim S As Integer = CInt(JP.Y)
        If S = 1 Or S = 2 Then
            Dim Pl As New Polyline
            Pl.SetDatabaseDefaults()

            Pl.AddVertexAt(0, New Point2d(X - Data.CosAngle * 50, Y - Data.SinAngle * 50), 0, 80, 80)
            Pl.AddVertexAt(1, New Point2d(X + Data.CosAngle * 50, Y + Data.SinAngle * 50), 0, 80, 80)

            ' The stroke starts 65 behind the centre and 61 to one side and arcs with bulge 0.6 to
            ' 35 behind. It then crosses the bar in a straight segment to 35 ahead on the other
            ' side, and arcs with bulge -0.6 to 65 ahead.
            If S = 2 Then
                Dim corr As Double = Data.CosAngle * 61
                Dim cosi As Double = Data.SinAngle * 61
                Dim x1 As Double = X - Data.CosAngle * 65 + cosi
                Dim y1 As Double = Y - Data.SinAngle * 65 - corr
                Dim pl1 As New Polyline
                pl1.AddVertexAt(0, New Point2d(x1, y1), 0.6, 3, 3)
                x1 = X - Data.CosAngle * 35 + cosi
                y1 = Y - Data.SinAngle * 35 - corr
                pl1.AddVertexAt(1, New Point2d(x1, y1), 0, 3, 3)
                x1 = X + Data.CosAngle * 35 - cosi
                y1 = Y + Data.SinAngle * 35 + corr
                pl1.AddVertexAt(2, New Point2d(x1, y1), -0.6, 3, 3)
                x1 = X + Data.CosAngle * 65 - cosi
                y1 = Y + Data.SinAngle * 65 + corr
                pl1.AddVertexAt(3, New Point2d(x1, y1), 0, 3, 3)
                Return New Polyline() {Pl, pl1}
            Else
                Return New Polyline() {Pl}
            End If

        ElseIf S = 3 Then
            ' Two vertices 60 apart with bulge 1 on both segments of a closed polyline make two
            ' half circles, so the symbol is a ring of diameter 60 drawn at width 80.
            Dim x1 As Double = X - Data.CosAngle * 30
            Dim y1 As Double = Y - Data.SinAngle * 30
            Dim x2 As Double = X + Data.CosAngle * 30
            Dim y2 As Double = Y + Data.SinAngle * 30
            Dim pl As New Polyline
            pl.AddVertexAt(0, New Point2d(x1, y1), 1, 80, 80)
            pl.AddVertexAt(1, New Point2d(x2, y2), 1, 80, 80)
            pl.Closed = True
            Return New Polyline() {pl}
        ElseIf S = 4 Or S = 5 Then
            ' The segment runs from JP.Z/2 behind the centre, 20 to one side, to JP.Z/2 ahead, 20
            ' to the other side, so it crosses the bar diagonally; e.g. JP.Z 800 spans 800 along
            ' the bar.
            Dim L As Double = JP.Z / 2
            Dim X1 As Double = Data.CosAngle * 20
            Dim Y1 As Double = Data.SinAngle * 20
            Dim x2 As Double = X - Data.CosAngle * L + Y1
            Dim y2 As Double = Y - Data.SinAngle * L - X1
            Dim pl As New Polyline
            pl.AddVertexAt(0, New Point2d(x2, y2), 0, 80, 80)
            x2 = X + Data.CosAngle * L - Y1
            y2 = Y + Data.SinAngle * L + X1
            pl.AddVertexAt(1, New Point2d(x2, y2), 0, 80, 80)
            Return New Polyline() {pl}
        Else
            ' Each vertex width sets the segment that follows it: 100 over the first 20, the
            ' middle 20 and the last 20, and 60 in between. A joint of length 800 therefore shows
            ' thick marks at -400 to -380, -10 to 10 and 380 to 400 from the centre.
            Dim L As Double = JP.Z / 2
            Dim x1 As Double = X - Data.CosAngle * L
            Dim y1 As Double = Y - Data.SinAngle * L
            Dim pl As New Polyline
            pl.AddVertexAt(0, New Point2d(x1, y1), 0, 100, 100)
            x1 = x1 + Data.CosAngle * 20
            y1 = y1 + Data.SinAngle * 20
            pl.AddVertexAt(1, New Point2d(x1, y1), 0, 60, 60)
            x1 = X - Data.CosAngle * 10
            y1 = Y - Data.SinAngle * 10
            pl.AddVertexAt(2, New Point2d(x1, y1), 0, 100, 100)
            x1 = X + Data.CosAngle * 10
            y1 = Y + Data.SinAngle * 10
            pl.AddVertexAt(3, New Point2d(x1, y1), 0, 60, 60)
            x1 = X + Data.CosAngle * (L - 20)
            y1 = Y + Data.SinAngle * (L - 20)
            pl.AddVertexAt(4, New Point2d(x1, y1), 0, 100, 100)
            x1 = X + Data.CosAngle * L
            y1 = Y + Data.SinAngle * L
            pl.AddVertexAt(5, New Point2d(x1, y1), 0, 100, 100)
            Return New Polyline() {pl}
        End If
    End Function
    ''' <summary>
    ''' Centres txt on (X, Y): the style is set to height H and width factor XScale, the text is
    ''' measured with ExtentsBox, and the insertion point moves back half the measured width along
    ''' the bar direction, multiplied by Data.Scale, before WorldDraw draws it.
    ''' </summary>
    Public Shared Sub DrawText(ByVal Data As Data, ByVal txt As String, ByVal H As Double, ByVal X As Double, ByVal Y As Double, ByVal isCn As Boolean, ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw, Optional ByVal XScale As Double = 1)

        Dim Tst As New Autodesk.AutoCAD.GraphicsInterface.TextStyle
        Tst.TextSize = H
        Tst.XScale = XScale
        Tst.FileName = "tssdeng.shx"
        ' isCn only chooses which of the two big-font file names goes on the style.
        If isCn Then
            Tst.BigFontFileName = "gbcbig.shx"
        Else
            Tst.BigFontFileName = "GBCBIG.shx"
        End If

        ' The extents are measured with the finished style, so H and XScale must be set before
        ' this call for the centring to match the drawn text.
        Dim NM As Extents2d = Tst.ExtentsBox(txt, False, False, wd)
        Dim Hw As Double = (NM.MaxPoint.X - NM.MinPoint.X) / 2
        X = X - Hw * Data.CosAngle * Data.Scale
        Y = Y - Hw * Data.SinAngle * Data.Scale
        wd.Geometry.Text(New Point3d(X, Y, 0), New Autodesk.AutoCAD.Geometry.Vector3d(0, 0, 1), Data.ViewDirection, txt, False, Tst)
        Tst.Dispose()
    End Sub
    ''' <summary>
    ''' Rebuilds a bar buffer for a bar of the given Length. The nine header entries are always
    ''' copied, and a buffer with no joints returns just those. Joints are then kept in order only
    ''' while each clears the last kept one and the bar end. Sg is the running position of the kept
    ''' joints, and Se is the half length of the last one.
    ''' </summary>
    Public Shared Function CheckJetou(ByVal Value As Autodesk.AutoCAD.DatabaseServices.ResultBuffer, ByVal Length As Double) As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        Dim rb, rb1 As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        rb = Value
        Dim ax() As Autodesk.AutoCAD.DatabaseServices.TypedValue
        ax = rb.AsArray
        rb1 = New Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        For i As Integer = 0 To 8
            rb1.Add(ax(i))
        Next
        If ax.Length < 10 Then
            Return rb1
        End If

        Dim Sg As Double = 0
        Dim Se As Double = 0
        Dim PX As Point3d
        Dim V As Double
        Dim Ls As Double
        Dim Dx As Double = 0
        For i As Integer = 9 To ax.Length - 1
            If ax(i).TypeCode = 1010 Then
                PX = CType(ax(i).Value, Point3d)
                PX = New Point3d(PX.X + Dx, PX.Y, PX.Z)
                V = PX.Z / 2
                ' Drops a joint whose half length overlaps the half length of the last kept joint.
                ' Its offset is carried in Dx to the next joint, which keeps its place on the bar.
                If PX.X - V - Se < 0 Then Dx = PX.X : Continue For
                Dx = 0
                Ls = PX.X - V - Se
                ' A joint is also dropped when its position plus half its length passes Length.
                ' Take Length 10000 and joints (4000,0,800), (300,0,800), (3000,0,800). The first
                ' is kept. The second overlaps, so it is dropped and its 300 carried. The third
                ' becomes (3300,0,800) and stays at 7300.
                Sg = Sg + PX.X
                If Sg > Length - V Then Continue For
                Se = V
                rb1.Add(New TypedValue(1010, PX))
            End If
        Next
        Return rb1
    End Function
    ''' <summary>
    ''' Returns a new buffer copying Value with entry i replaced by V; an i outside the array yields
    ''' an unchanged copy, and Value itself is not modified, so callers assign the result back to
    ''' XData.
    ''' </summary>
    Public Shared Function SetXDataAt(ByVal Value() As TypedValue, ByVal i As Integer, ByVal V As TypedValue) As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        Dim rb As New Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        For z As Integer = 0 To Value.Length - 1
            If z = i Then
                rb.Add(V)
            Else
                rb.Add(Value(z))
            End If
        Next
        Return rb
    End Function
    ''' <summary>
    ''' Returns what to add to L so its last two digits become 00, 50 or the next hundred. A
    ''' remainder up to 0.2 of a hundred rounds down, up to 0.7 goes to 50, and above that rounds
    ''' up. E.g. 1215 gives -15, 1234 gives 16 and 1280 gives 20.
    ''' </summary>
    Public Shared Function GetInt(ByVal L As Double) As Double
        Dim SL As Double = L / 100
        SL = SL - Math.Truncate(SL)

        If SL <= 0.2 Then
            Return -SL * 100
        ElseIf SL > 0.2 And SL <= 0.7 Then
            Return 50 - SL * 100
        ElseIf SL > 0.7 Then
            Return 100 - SL * 100
        Else
            Return 0
        End If

    End Function
    ''' <summary>
    ''' Returns EP - SP turned so it points rightwards, or upwards when the bar is vertical, with Z
    ''' dropped and length kept; e.g. SP (1000,0) to EP (0,0) gives (1000,0,0), and SP (0,0) to EP
    ''' (0,1000) gives (0,1000,0).
    ''' </summary>
    Public Shared Function GetVector3d(ByVal SP As Point3d, ByVal EP As Point3d) As Vector3d
        Dim Vec As Vector3d
        Vec = EP - SP
        If Vec.X <= 0 Then
            Vec = SP - EP
        End If
        Dim YY As Integer = 1
        If Vec.X = 0 And Vec.Y < 0 Then YY = -1
        Vec = New Vector3d(Vec.X, Vec.Y * YY, 0)
        Return Vec
    End Function
    ''' <summary>
    ''' Returns a point offset from the midpoint of SP and EP, by mL along the bar and L across it.
    ''' For angles in (π/2, 3π/2], b flips both offsets, so the result is the same whichever end
    ''' comes first. E.g. SP (0,0), EP (1000,0), L 200, mL 0 gives (500,200), and swapping SP and EP
    ''' gives the same point.
    ''' </summary>
    Public Shared Function GetVertical(ByVal SP As Point3d, ByVal EP As Point3d, ByVal L As Double, ByVal mL As Double) As Point3d
        Dim p1 As New Point2d(SP.X, SP.Y)
        Dim p2 As New Point2d(EP.X, EP.Y)
        Dim ang As Double = p1.GetVectorTo(p2).Angle
        Dim b As Short = If(ang > Math.PI / 2 And ang <= 3 * Math.PI / 2, -1, 1)
        Dim Si As Double = Math.Sin(ang)
        Dim Co As Double = Math.Cos(ang)
        Dim Cx As Double = (SP.X + EP.X) / 2 + (Co * mL - Si * L) * b
        Dim Cy As Double = (SP.Y + EP.Y) / 2 + (Si * mL + Co * L) * b
        Return New Point3d(Cx, Cy, 0)
    End Function
    ''' <summary>
    ''' Takes the first A to D letter, either case, followed by one or two digits and an optional
    ''' single decimal, and returns that number. E.g. "2C25" gives 25 and "B12.5" gives 12.5. Text
    ''' with no such match gives 0.
    ''' </summary>
    Public Shared Function GetZJ(ByVal S As String) As Double
        Dim patten As String = "[ABCDabcd](?<A>\d{1,2}(\.\d)?)"
        If Regex.IsMatch(S, patten) Then
            Dim Match As Match = Regex.Match(S, patten)
            Return Val(Match.Groups("A").Value)
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Length of a hook: the leg sqrt(X²+Y²) rounded to Integer, plus |Z|, minus YanShen times the
    ''' diameter Zj; a hook with Y 0 counts as none. E.g. (0,300,100) with Zj 25 gives 300 + 100 -
    ''' 4×25 = 300.
    ''' </summary>
    Public Shared Function HookLen(ByVal P As Point3d, ByVal Zj As Double) As Integer
        If P.Y = 0 Then Return 0
        Dim L As Integer = CInt(Math.Abs(Math.Sqrt(Math.Pow(P.X, 2) + Math.Pow(P.Y, 2))))
        L = CInt(L + Math.Abs(P.Z))
        L = CInt(L - YanShen(P) * Zj)
        Return L
    End Function
    ''' <summary>
    ''' Diameter multiple HookLen subtracts: 0 with no hook, 2 for a leg straight across (X 0) or 4
    ''' when it also has a Z leg, 0.5 for an angled leg or 1 when it also has a Z leg.
    ''' </summary>
    Public Shared Function YanShen(ByVal P As Point3d) As Single
        If P.Y = 0 Then Return 0
        If P.X = 0 Then Return If(P.Z <> 0, 4, 2)
        Return If(P.Z <> 0, 1, 0.5)
    End Function
    ''' <summary>
    ''' Builds only the nine-entry header with the given id; callers append joints. The parameters
    ''' list Bhao before Bzu, but the buffer stores Sljb at 2, Bzu at 3 and Bhao at 4, the order
    ''' every reader in this class indexes.
    ''' </summary>
    Public Shared Function SetNewXData(ByVal ID As Integer, ByVal Sljb As String, ByVal Bhao As String, ByVal Bzu As String, ByVal Lhook As Point3d, ByVal Rhook As Point3d, ByVal nL As Double, ByVal Theight As Point3d) As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        Dim NV As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = New Autodesk.AutoCAD.DatabaseServices.ResultBuffer()
        NV.Add(New TypedValue(1001, "fenvilix"))
        NV.Add(New TypedValue(1070, ID))
        NV.Add(New TypedValue(1000, Sljb))
        NV.Add(New TypedValue(1000, Bzu))
        NV.Add(New TypedValue(1000, Bhao))
        NV.Add(New TypedValue(1010, Lhook))
        NV.Add(New TypedValue(1010, Rhook))
        NV.Add(New TypedValue(1010, Theight))
        NV.Add(New TypedValue(1040, nL))
        Return NV
    End Function
    ''' <summary>
    ''' Gives acLine a header with id 11 and one joint point per Jtos item, appended in the order
    ''' given. It then appends the line to model space of the active document and commits in its own
    ''' transaction. Jtos points must already be in relative-offset form.
    ''' </summary>
    Public Shared Sub AddSteelLine(ByVal acLine As Line, ByVal Sljb As String, ByVal Bhao As String, ByVal Bzu As String, ByVal Lhook As Point3d, ByVal Rhook As Point3d, ByVal Theight As Point3d, ByVal ParamArray Jtos() As Point3d)

        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Autodesk.AutoCAD.DatabaseServices.Database = doc.Database

        Using trans As Autodesk.AutoCAD.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()

            Dim acBlkTbl As Autodesk.AutoCAD.DatabaseServices.BlockTable
            acBlkTbl = trans.GetObject(db.BlockTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            Dim acBlkTblRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
            acBlkTblRec = trans.GetObject(acBlkTbl(Autodesk.AutoCAD.DatabaseServices.BlockTableRecord.ModelSpace), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)


            Dim NV As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = New Autodesk.AutoCAD.DatabaseServices.ResultBuffer()
            NV.Add(New TypedValue(1001, "fenvilix"))
            NV.Add(New TypedValue(1070, 11))
            NV.Add(New TypedValue(1000, Sljb))
            NV.Add(New TypedValue(1000, Bzu))
            NV.Add(New TypedValue(1000, Bhao))
            NV.Add(New TypedValue(1010, Lhook))
            NV.Add(New TypedValue(1010, Rhook))
            NV.Add(New TypedValue(1010, Theight))
            ' Entry 8 holds half the line length; GetJX rewrites it when it cuts a bar, and GetYS
            ' leaves it as it was.
            Dim nL As Double = GetDbLineLength(acLine) / 2
            NV.Add(New TypedValue(1040, nL))

            Dim i As Integer
            If Jtos.Length > 0 Then
                For i = 0 To Jtos.Length - 1
                    NV.Add(New TypedValue(1010, Jtos(i)))
                Next
            End If

            acLine.XData = NV
            acLine.SetDatabaseDefaults()
            acBlkTblRec.AppendEntity(acLine)
            trans.AddNewlyCreatedDBObject(acLine, True)
            trans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Parses EndPotText once and writes that hook point into whichever end of each picked bar lies
    ''' nearer the pick point, until GetEntity returns Nothing. Lines use entries 5 and 6. Polylines
    ''' get their ends from CalSpecialLine.GetLine, and the point is passed to
    ''' CalSpecialLine.ModifyXdata at index 4 or 5.
    ''' </summary>
    <CommandMethod("SteelLineToolCoomA")>
    Public Shared Sub 修改端部()
        Dim NewHook As Point3d = GetDanPot(EndPotText)
        Dim PickAndEditEnd = Function() As Boolean
                                 Dim utr As PromptEntityResult = GetEntity(vbLf & "选择钢筋端部", GetType(Line), GetType(Polyline))
                                 If utr Is Nothing Then Return False
                                 Using trans As Transaction = 数据库.TransactionManager.StartTransaction()
                                     Dim Eobj As Entity = trans.GetObject(utr.ObjectId, OpenMode.ForRead)
                                     Dim NV As ResultBuffer = Eobj.GetXDataForApplication("fenvilix")
                                     ' A pick without bar XData returns True so the loop keeps
                                     ' asking; leaving the Using block without Commit discards the
                                     ' transaction, which is also what happens for ids other than
                                     ' 11.
                                     If NV Is Nothing Then Return True
                                     If NV(1).Value = 11 Then
                                         Dim P As Point3d = utr.PickedPoint
                                         Eobj.UpgradeOpen()
                                         If TypeOf Eobj Is Line Then
                                             Dim Lx As Line = Eobj
                                             If Lx.StartPoint.DistanceTo(P) < Lx.EndPoint.DistanceTo(P) Then
                                                 Lx.XData = SetXDataAt(NV.AsArray, 5, New TypedValue(1010, NewHook))
                                             Else
                                                 Lx.XData = SetXDataAt(NV.AsArray, 6, New TypedValue(1010, NewHook))
                                             End If
                                         Else
                                             Dim XLine As X_LineD = CalSpecialLine.GetLine(Eobj, NV)
                                             Dim P1 As New Point3d(XLine.StartX, XLine.StartY, 0)
                                             Dim P2 As New Point3d(XLine.EndX, XLine.EndY, 0)
                                             If P1.DistanceTo(P) < P2.DistanceTo(P) Then
                                                 Eobj.XData = CalSpecialLine.ModifyXdata(NV, 4, New TypedValue(1010, NewHook))
                                             Else
                                                 Eobj.XData = CalSpecialLine.ModifyXdata(NV, 5, New TypedValue(1010, NewHook))
                                             End If
                                         End If
                                         trans.Commit()
                                     End If
                                 End Using
                                 Return True
                             End Function
        Do While PickAndEditEnd()

        Loop
    End Sub
    ''' <summary>
    ''' Writes RebarText to field FieldIndex of every selected bar in one transaction committed at
    ''' the end. Id 11 lines may merge field 2 with the stored description, while polylines go
    ''' through CalSpecialLine.ModifyXdata. Id 12 lines only take field 4.
    ''' </summary>
    <CommandMethod("SteelLineToolCoomB")>
    Public Shared Sub 修改参数()
        If RebarText Is Nothing Then Exit Sub
        If FieldIndex < 2 Or FieldIndex > 4 Then Exit Sub
        ' Computed once before the loop; when it is empty, each entity falls back to
        ' Expression.RaiseNO of RebarText.
        Dim RaiseBH As String = If(FieldIndex = 4, Expression.RaiseNO2(RebarText), "")
        Using trans As Transaction = 数据库.TransactionManager.StartTransaction()
            ' Filter: LINE or LWPOLYLINE carrying XData for "fenvilix". The app-name entry keeps
            ' plain lines out of the selection.
            Dim acTypValAr(4) As TypedValue
            acTypValAr.SetValue(New TypedValue(DxfCode.Operator, "<or"), 0)
            acTypValAr.SetValue(New TypedValue(DxfCode.Start, "LINE"), 1)
            acTypValAr.SetValue(New TypedValue(DxfCode.Start, "LWPOLYLINE"), 2)
            acTypValAr.SetValue(New TypedValue(DxfCode.Operator, "or>"), 3)
            acTypValAr.SetValue(New TypedValue(1001, "fenvilix"), 4)
            Dim acSelFtr As New SelectionFilter(acTypValAr)
            Dim acSSPrompt As PromptSelectionResult = 文档.Editor.GetSelection(acSelFtr)
            If acSSPrompt.Status = PromptStatus.OK Then
                Dim acSSet As SelectionSet = acSSPrompt.Value
                For Each acSSObj As SelectedObject In acSSet
                    Dim Eobj As Entity = trans.GetObject(acSSObj.ObjectId, OpenMode.ForRead)
                    If Not IsDBNull(acSSObj) Then
                        Dim NV As ResultBuffer = Eobj.GetXDataForApplication("fenvilix")
                        If NV(1).Value = 11 Then
                            Eobj.UpgradeOpen()
                            Dim BHao As String = RebarText
                            If FieldIndex = 4 Then
                                If RaiseBH <> "" Then
                                    BHao = RaiseBH
                                Else
                                    BHao = Expression.RaiseNO(RebarText)
                                End If
                            End If
                            If TypeOf Eobj Is Line Then
                                '线条
                                If FieldIndex = 2 Then
                                    Dim Nvalue As String = CType(NV(2).Value, String)
                                    Dim BJN1 As New ComboBet(Nvalue, False)
                                    Dim BJN As New ComboBet(RebarText, False)
                                    ' If RebarText parses with no Value1, it must be a positive
                                    ' number; that number becomes Count1 of the stored
                                    ' description, and the stored kind and value are kept.
                                    ' Otherwise the new description replaces the old one, and it
                                    ' inherits the stored Count1 when it has none of its own.
                                    If BJN.Value1 = 0 Then
                                        Dim z As Integer = Val(RebarText)
                                        If z <= 0 Then
                                            Continue For
                                        End If
                                        BJN1.Count1 = BHao
                                        BHao = BJN1.Text
                                    Else
                                        If BJN.Count1 = 0 Then
                                            BJN.Count1 = BJN1.Count1
                                        End If
                                        BHao = BJN.Text
                                    End If
                                End If
                                ' FieldIndex doubles as the buffer index, 2 to 4.
                                Eobj.XData = SetXDataAt(NV.AsArray, FieldIndex, New TypedValue(1000, BHao))

                            Else
                                '折弯钢筋
                                Dim Index As Integer = FieldIndex
                                If Index <> 3 Then
                                    '多变钢筋修改
                                    Dim ToUpdateLine As Boolean = False
                                    ' With a Rate in the new text, the stored Count1 is kept and
                                    ' Kind1, Value1 and Text3 come from the new text. Otherwise a
                                    ' new ComboBet diameter replaces only kind and value. Failing
                                    ' that, the text needs @ or - plus two or three digits,
                                    ' between 50 and the stored Count1 × Rate - 100. That match is
                                    ' appended to the stored count, kind and value, and triggers
                                    ' CalSpecialLine.ToUpdate.
                                    If Index = 2 Then
                                        Dim Nvalue As String = CType(NV(2).Value, String)
                                        Dim BJN1 As New OddsBet(Nvalue, False)
                                        Dim BJN As New OddsBet(RebarText, False)
                                        If BJN.Rate = 0 Then
                                            Dim BJZJ As New ComboBet(RebarText, False)
                                            If BJZJ.Value1 > 0 Then
                                                BHao = BJN1.Count1 & BJZJ.Kind1 & BJZJ.Value1 & BJN1.Text3
                                            Else
                                                Dim pan As String = "[@-]\d{2,3}"
                                                If Not Regex.IsMatch(RebarText, pan) Then Continue For
                                                Dim Match As Match = Regex.Match(RebarText, "[@-](?<A>\d{2,3})")
                                                Dim v As Integer = Val(Match.Groups("A").Value)
                                                If v < 50 Or v > (BJN1.Count1 * BJN1.Rate - 100) Then Continue For
                                                Dim str As String = Match.Value
                                                BHao = BJN1.Count1 & BJN1.Kind1 & BJN1.Value1 & str
                                                ToUpdateLine = True
                                            End If
                                        Else
                                            BHao = BJN1.Count1 & BJN.Kind1 & BJN.Value1 & BJN.Text3
                                        End If
                                    End If
                                    If Index = 4 Then '注 重新定义的序列号4代表的是编号位于多段线数据中序列号3！！！
                                        Index = 3
                                    End If

                                    Dim NewNV As ResultBuffer = CalSpecialLine.ModifyXdata(NV, Index, New TypedValue(1000, BHao))
                                    Eobj.XData = NewNV
                                    If ToUpdateLine Then CalSpecialLine.ToUpdate(Eobj, NewNV)
                                End If
                            End If
                        ElseIf NV(1).Value = 12 Then
                            '钢筋焊接头
                            If TypeOf Eobj Is Line And FieldIndex = 4 Then
                                ' Id 12 lines accept only field 4 and get the same numbering text
                                ' as id 11 lines; any other FieldIndex leaves them unchanged.
                                Dim BHao As String = RebarText
                                If RaiseBH <> "" Then
                                    BHao = RaiseBH
                                Else
                                    BHao = Expression.RaiseNO(RebarText)
                                End If
                                Eobj.UpgradeOpen()
                                Eobj.XData = SetXDataAt(NV.AsArray, FieldIndex, New TypedValue(1000, BHao))
                            End If
                        End If
                    End If
                Next
            End If
            trans.Commit()
        End Using
        ' The event follows the Using block unconditionally, so it fires even when the selection
        ' is cancelled.
        RaiseEvent onSetText(FieldIndex, RebarText)
    End Sub
    ''' <summary>
    ''' Gives one numbering text to every selected bar, grouping bars whose descriptions match. Each
    ''' id 11 or 12 entity is wrapped in 编号数据. It joins the first group whose first member has its
    ''' TextOne as TextOne or TextTwo; otherwise it starts a new group. Groups are ordered by their
    ''' first member's Length and every member is written through 编号.
    ''' </summary>
    <CommandMethod("SteelLineToolCoomBA")>
    Public Shared Sub 修改编号()
        If FieldIndex < 2 Or FieldIndex > 4 Then Exit Sub
        Dim NumList As New List(Of List(Of 编号数据))
        ' Unlike 修改参数, RaiseNO2 is called whatever FieldIndex is.
        Dim RaiseBH As String = Expression.RaiseNO2(RebarText)

        Using trans As Transaction = 数据库.TransactionManager.StartTransaction()
            Dim acTypValAr(4) As TypedValue
            acTypValAr.SetValue(New TypedValue(DxfCode.Operator, "<or"), 0)
            acTypValAr.SetValue(New TypedValue(DxfCode.Start, "LINE"), 1)
            acTypValAr.SetValue(New TypedValue(DxfCode.Start, "LWPOLYLINE"), 2)
            acTypValAr.SetValue(New TypedValue(DxfCode.Operator, "or>"), 3)
            acTypValAr.SetValue(New TypedValue(1001, "fenvilix"), 4)
            Dim acSelFtr As New SelectionFilter(acTypValAr)
            Dim acSSPrompt As PromptSelectionResult = 文档.Editor.GetSelection(acSelFtr)
            If acSSPrompt.Status = PromptStatus.OK Then
                Dim acSSet As SelectionSet = acSSPrompt.Value
                For Each acSSObj As SelectedObject In acSSet
                    Dim Eobj As Entity = trans.GetObject(acSSObj.ObjectId, OpenMode.ForRead)
                    If Not IsDBNull(acSSObj) Then
                        Dim NV As ResultBuffer = Eobj.GetXDataForApplication("fenvilix")
                        If NV(1).Value = 11 OrElse NV(1).Value = 12 Then
                            Dim NData As New 编号数据(Eobj)
                            ' In VB a Nothing string equals "", so id 12 entities, whose 编号数据
                            ' leaves TextOne unset, never join a group and are not renumbered.
                            If NData.TextOne <> "" Then
                                Dim Vle As Boolean = True
                                If NumList.Count > 0 Then
                                    For i As Integer = 0 To NumList.Count - 1
                                        Dim NV1 As 编号数据 = NumList(i)(0)
                                        ' TextTwo is the description BJdata reads from the
                                        ' opposite end, so a bar drawn in the other direction
                                        ' still falls into the same group.
                                        If NData.TextOne = NV1.TextOne OrElse NData.TextOne = NV1.TextTwo Then
                                            NumList(i).Add(NData)
                                            Vle = False
                                            Exit For
                                        End If
                                    Next
                                End If
                                If Vle Then NumList.Add(New List(Of 编号数据) From {NData})
                            End If
                        End If
                    End If
                Next
            End If

            Dim acDele = Function(s As List(Of 编号数据)) As Integer
                             Return s.Item(0).Length
                         End Function
            ' OrderBy is stable, so groups with equal first lengths keep the order they were found
            ' in; polylines have Length 0 and come first.
            NumList = NumList.OrderBy(acDele).ToList

            For i As Integer = 0 To NumList.Count - 1
                Dim LV As String = RebarText
                If RaiseBH <> "" Then
                    LV = RaiseBH
                Else
                    LV = Expression.RaiseNO(RebarText)
                End If
                For j As Integer = 0 To NumList.Item(i).Count - 1
                    Dim NV As 编号数据 = NumList(i)(j)
                    编号(NV.Entity, LV)
                Next
            Next
            trans.Commit()
        End Using
        RaiseEvent onSetText(FieldIndex, RebarText)
    End Sub
    ''' <summary>
    ''' Writes S into field FieldIndex of a type 11 entity; on polylines, 4 is written to 3. Other
    ''' ids are ignored. The entity must be open in the caller's transaction.
    ''' </summary>
    Private Shared Sub 编号(ByVal Eobj As Entity, ByVal S As String)
        Dim NV As ResultBuffer = Eobj.GetXDataForApplication("fenvilix")
        If NV(1).Value = 11 Then
            Eobj.UpgradeOpen()

            If TypeOf Eobj Is Line Then
                '线条
                Eobj.XData = SetXDataAt(NV.AsArray, FieldIndex, New TypedValue(1000, S))
            Else

                '折弯钢筋
                Dim Index As Integer = FieldIndex
                If Index = 4 Then '注 重新定义的序列号4代表的是编号位于多段线数据中序列号3！！！
                    Index = 3
                End If

                Dim NewNV As ResultBuffer = CalSpecialLine.ModifyXdata(NV, Index, New TypedValue(1000, S))
                Eobj.XData = NewNV
            End If
        End If
    End Sub
    ''' <summary>
    ''' Changes the type and length of the joint nearest a pick on an id 11 line that already has
    ''' joints, until GetEntity returns Nothing. The pick is projected onto the bar axis and matched
    ''' by JointHandler. The rebuilt buffer passes through CheckJetou, so a longer joint that now
    ''' overlaps a neighbour or the bar end removes joints.
    ''' </summary>
    <CommandMethod("SteelLineToolCoomC")>
    Public Shared Sub 修改接头()
        Dim JointHandler = Function(Lx As Line, XV() As TypedValue, Sx As Double) As Boolean
                               Dim S As Double = 0
                               ' S becomes each joint's position from the start, and the capture
                               ' window is half the joint length, at least 100. E.g. joints
                               ' (3000,0,800) twice sit at 3000 and 6000, and a pick at 6300 falls
                               ' inside 5600 to 6400 and edits the second.
                               For i As Integer = 9 To XV.Length - 1
                                   If XV(i).TypeCode = 1010 Then
                                       Dim P As Point3d = CType(XV(i).Value, Point3d)
                                       S = S + P.X
                                       Dim L As Double = Math.Max(100, P.Z / 2)
                                       If Sx > S - L And Sx < S + L Then
                                           Dim m As Integer = 0
                                           ' Types 1 to 3 store length 0. Other types evaluate
                                           ' ChangeJointFormula with d = D = diameter, e.g. "35d" on a
                                           ' 25 bar gives 875. A zero result leaves the bar
                                           ' unchanged.
                                           If ChangeJointType < 1 Or ChangeJointType > 3 Then
                                               Dim G As Double = GetZJ(XV(2).Value)
                                               m = Math.Abs(Val(NumEval.Eval(ChangeJointFormula, {"d", G, "D", G})))

                                               If m = 0 Then
                                                   Return False
                                               End If
                                           End If
                                           Lx.UpgradeOpen()
                                           ' Only Y and Z are replaced; X keeps the offset, so the
                                           ' joint stays where it was unless CheckJetou drops it.
                                           Lx.XData = (CheckJetou(SetXDataAt(XV, i, New TypedValue(1010, New Point3d(P.X, ChangeJointType, m))), GetDbLineLength(Lx)))
                                           Return True
                                       End If
                                   End If
                               Next
                               Return False
                           End Function

        Dim PickJointPosition = Function() As Boolean
                                    Dim utr As PromptEntityResult = GetEntity(vbLf & "指定接头位置", GetType(Line))
                                    If utr Is Nothing Then Return False
                                    Using trans As Transaction = 数据库.TransactionManager.StartTransaction()
                                        Dim Eobj As Entity = trans.GetObject(utr.ObjectId, OpenMode.ForRead)
                                        Dim NV As ResultBuffer = Eobj.GetXDataForApplication("fenvilix")
                                        If NV Is Nothing Then Return True
                                        If TypeOf Eobj Is Line Then
                                            If NV(1).Value <> 11 Then Return True
                                            Dim XV() As TypedValue = NV.AsArray
                                            ' At least ten entries means the bar has at least one
                                            ' joint to edit.
                                            If XV.Length < 10 Then Return True
                                            Dim Lx As Line = Eobj
                                            Dim Data As New Data(Lx)
                                            Dim P As Point3d = utr.PickedPoint
                                            ' Projects the pick onto the bar: (pick - start)
                                            ' dotted with the direction in Data.CosAngle and
                                            ' Data.SinAngle, e.g. start (0,0), angle 0, pick
                                            ' (1500,30) gives 1500.
                                            Dim L As Double = P.X - Lx.StartPoint.X
                                            Dim M As Double = P.Y - Lx.StartPoint.Y
                                            L = L * Data.CosAngle + M * Data.SinAngle
                                            If JointHandler(Lx, NV.AsArray, L) Then
                                                trans.Commit()
                                            End If
                                        End If
                                    End Using
                                    Return True
                                End Function

        Do While PickJointPosition()
        Loop
    End Sub
    ''' <summary>
    ''' Inserts a joint at the projected pick on an id 11 line, until GetEntity returns Nothing.
    ''' JointAddHandler keeps joint offsets relative, so the joint after the pick is replaced by two
    ''' points whose offsets add up to its old one. The result is written without passing through
    ''' CheckJetou.
    ''' </summary>
    <CommandMethod("SteelLineToolCoomD")>
    Public Shared Sub 添加接头()
        Dim JointAddHandler = Sub(Lx As Line, XV() As TypedValue, Sx As Double)
                                  Dim m As Integer = 0

                                  If AddJointType < 1 Or AddJointType > 3 Then
                                      Dim G As Double = GetZJ(XV(2).Value)
                                      m = Math.Abs(Val(NumEval.Eval(AddJointFormula, {"d", G, "D", G})))
                                      If m = 0 Then Exit Sub
                                  End If

                                  ' The whole new joint must lie on the bar: its half length m/2
                                  ' may not run past either end.
                                  If GetDbLineLength(Lx) < (Sx + m / 2) Then Exit Sub
                                  If Sx < (m / 2) Then Exit Sub

                                  Dim Rb As New ResultBuffer
                                  For i As Integer = 0 To 8
                                      Rb.Add(XV(i))
                                  Next
                                  Dim SL As Double = 0 '前面累加长度
                                  Dim EL As Double = 0 '中间累加长度
                                  Dim C As Boolean = False '中间加了没有
                                  Dim P As Point3d
                                  ' EL is the position of the current joint and SL the half length
                                  ' of the last joint before the pick. Once the first joint beyond
                                  ' Sx is reached, C is set and every later joint is copied
                                  ' unchanged, whether the insertion fitted or not.
                                  For i As Integer = 9 To XV.Length - 1
                                      If XV(i).TypeCode = 1010 Then
                                          If C Then
                                              Rb.Add(XV(i))
                                              Continue For
                                          End If
                                          P = CType(XV(i).Value, Point3d)
                                          EL += P.X
                                          If Sx < EL Then
                                              ' The joint is inserted only if it clears both
                                              ' neighbours: the gap to the next joint must hold
                                              ' both half lengths, and the gap from the previous
                                              ' one must hold SL + m/2. E.g. joint (4000,0,800), m
                                              ' 800, Sx 2000 gives (2000,type,800) then
                                              ' (2000,0,800).
                                              If EL - Sx - (P.Z + m) / 2 >= 0 And (P.X - EL + Sx - SL - m / 2) >= 0 Then
                                                  ' For types 1 and 2 a pick within 100 of the start
                                                  ' is moved to Sx 0, making the new offset P.X - EL,
                                                  ' which is 0 when no joint precedes it.
                                                  If Sx < 100 AndAlso (AddJointType = 1 Or AddJointType = 2) Then Sx = 0
                                                  Rb.Add(New TypedValue(1010, New Point3d(P.X - EL + Sx, AddJointType, m)))
                                                  Rb.Add(New TypedValue(1010, New Point3d(EL - Sx, P.Y, P.Z)))
                                              Else
                                                  Rb.Add(XV(i))
                                              End If
                                              C = True
                                          Else
                                              Rb.Add(XV(i))
                                              SL = P.Z / 2
                                          End If
                                      End If
                                  Next
                                  ' Past the last joint the new one is appended if it clears that
                                  ' joint's half length. E.g. a 9000 bar with joint (4000,0,800),
                                  ' m 800 at 7000 appends (3000,type,800). For types 1 and 2, a
                                  ' joint within 150 of the end is moved onto the end.
                                  If Not C Then
                                      If Sx - EL - SL - (m / 2) >= 0 Then
                                          Dim L1 = Sx - EL
                                          If GetDbLineLength(Lx) - EL - L1 < 150 AndAlso (AddJointType = 1 Or AddJointType = 2) Then L1 = GetDbLineLength(Lx) - EL
                                          Rb.Add(New TypedValue(1010, New Point3d(L1, AddJointType, m)))
                                      End If
                                  End If
                                  Lx.UpgradeOpen()
                                  Lx.XData = (Rb)
                              End Sub

        ' The transaction commits even when the handler exits early; the bar is then unchanged
        ' because XData is assigned only at the handler's end.
        Dim PickJointAndInsert = Function() As Boolean
                                     Dim utr As PromptEntityResult = GetEntity(vbLf & "指定接头位置", GetType(Line))
                                     If utr Is Nothing Then Return False
                                     Using trans As Transaction = 数据库.TransactionManager.StartTransaction()
                                         Dim Eobj As Entity = trans.GetObject(utr.ObjectId, OpenMode.ForRead)
                                         Dim NV As ResultBuffer = Eobj.GetXDataForApplication("fenvilix")
                                         If NV Is Nothing Then Return True
                                         If TypeOf Eobj Is Line Then
                                             If NV(1).Value <> 11 Then Return True
                                             Dim XV() As TypedValue = NV.AsArray
                                             Dim Lx As Line = Eobj
                                             Dim Data As New Data(Lx)
                                             Dim P As Point3d = utr.PickedPoint
                                             Dim L As Double = P.X - Lx.StartPoint.X
                                             Dim M As Double = P.Y - Lx.StartPoint.Y
                                             L = L * Data.CosAngle + M * Data.SinAngle
                                             JointAddHandler(Lx, NV.AsArray, L)
                                             trans.Commit()
                                         End If
                                     End Using
                                     Return True
                                 End Function

        Do While PickJointAndInsert()
        Loop
    End Sub
    ''' <summary>
    ''' Applies TextHeights to each selected entity. On block references it sets or hides attributes
    ''' by tag, then repositions the 编号 attribute. On id 11 lines and polylines it rewrites the
    ''' text-height point: entry 7 on lines, and index 6 through CalSpecialLine.ModifyXdata on
    ''' polylines.
    ''' </summary>
    <CommandMethod("SteelLineToolCoomE")>
    Public Shared Sub 设置字高()
        ' Indexes 0 to 2 are read below, so fewer than three values ends the command.
        If TextHeights.Length <= 2 Then Exit Sub

        Using trans As Transaction = 数据库.TransactionManager.StartTransaction()
            Dim acTypValAr(5) As TypedValue
            acTypValAr.SetValue(New TypedValue(DxfCode.Operator, "<or"), 0)
            acTypValAr.SetValue(New TypedValue(DxfCode.Start, "LINE"), 1)
            acTypValAr.SetValue(New TypedValue(DxfCode.Start, "LWPOLYLINE"), 2)
            acTypValAr.SetValue(New TypedValue(DxfCode.Start, "INSERT"), 3)
            acTypValAr.SetValue(New TypedValue(DxfCode.Operator, "or>"), 4)
            acTypValAr.SetValue(New TypedValue(1001, "fenvilix"), 5)
            Dim acSelFtr As New SelectionFilter(acTypValAr)
            Dim acSSPrompt As PromptSelectionResult = 文档.Editor.GetSelection(acSelFtr)
            If acSSPrompt.Status = PromptStatus.OK Then
                Dim acSSet As SelectionSet = acSSPrompt.Value
                For Each acSSObj As SelectedObject In acSSet
                    Dim Eobj As Entity = trans.GetObject(acSSObj.ObjectId, OpenMode.ForRead)
                    If Not IsDBNull(acSSObj) Then
                        Dim NV As ResultBuffer = Eobj.GetXDataForApplication("fenvilix")
                        If TypeOf Eobj Is BlockReference Then
                            Dim blk As BlockReference = Eobj
                            Dim mText1 As AttributeReference = Nothing
                            Dim mText2 As AttributeReference = Nothing
                            Dim objAttCol As AttributeCollection = blk.AttributeCollection
                            For Each objId As ObjectId In objAttCol
                                Dim Att As AttributeReference = trans.GetObject(objId, OpenMode.ForRead)
                                Att.UpgradeOpen()
                                ' The 间距1 attribute is kept as the anchor the 编号 attribute is
                                ' moved against.
                                If Att.Tag = "间距1" Then mText2 = Att

                                Select Case Att.Tag
                                    Case "编号"
                                        If TextHeights(0) = 0 Then
                                            Att.Invisible = True
                                        ElseIf TextHeights(0) > 0 Then
                                            Att.Height = TextHeights(0)
                                            Att.Invisible = False
                                        End If
                                        mText1 = Att


                                    Case "间距1", "间距2"
                                        If TextHeights(1) = 0 Then
                                            Att.Invisible = True
                                        ElseIf TextHeights(1) > 0 Then
                                            Att.Height = TextHeights(1)
                                            Att.Invisible = False
                                        End If


                                    Case "L1", "L2"
                                        If TextHeights(2) = 0 Then
                                            Att.Invisible = True
                                        ElseIf TextHeights(2) > 0 Then
                                            Att.Height = TextHeights(2)
                                            Att.Invisible = False
                                        End If

                                End Select
                            Next
                            ' The 编号 attribute is moved so its alignment point lies XS = 间距1
                            ' height + 90 from 间距1's alignment point, along (-sin, cos) of its
                            ' rotation. That height is the one just set. E.g. rotation 0, 间距1 at
                            ' (1000,500), height 250 puts 编号 at (1000,840).
                            If Not mText1 Is Nothing And Not mText2 Is Nothing Then

                                Dim ptStart As Point3d = CType(mText1, DBText).AlignmentPoint
                                Dim ptEnd As Point3d = CType(mText2, DBText).AlignmentPoint
                                Dim XS As Double = CType(mText2, DBText).Height + 90
                                Dim D As Double = CType(mText1, DBText).Rotation
                                Dim Xx As Double = ptEnd.X - XS * Math.Sin(D) - ptStart.X
                                Dim Yy As Double = ptEnd.Y + XS * Math.Cos(D) - ptStart.Y
                                mText1.UpgradeOpen()
                                mText1.TransformBy(Matrix3d.Displacement(New Vector3d(Xx, Yy, 0)))
                            End If


                        Else
                            ' X, Y and Z take TextHeights(2), (1) and (0) unless that value is
                            ' negative; e.g. heights {300,-1,250} turn (200,200,200) into
                            ' (250,200,300).
                            If NV(1).Value = 11 Then
                                Dim Ind As Integer = If(TypeOf Eobj Is Line, 7, 6)
                                Dim P As Point3d = CType(NV(Ind).Value, Point3d)
                                Dim X1 As Double = If(TextHeights(2) < 0, P.X, TextHeights(2))
                                Dim Y1 As Double = If(TextHeights(1) < 0, P.Y, TextHeights(1))
                                Dim Z1 As Double = If(TextHeights(0) < 0, P.Z, TextHeights(0))
                                Eobj.UpgradeOpen()
                                If TypeOf Eobj Is Line Then
                                    Eobj.XData = SetXDataAt(NV.AsArray, 7, New TypedValue(1010, New Point3d(X1, Y1, Z1)))
                                Else
                                    Eobj.XData = CalSpecialLine.ModifyXdata(NV, 6, New TypedValue(1010, New Point3d(X1, Y1, Z1)))
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            trans.Commit()
        End Using
        RaiseEvent onSetText(FieldIndex, RebarText)
    End Sub
    ''' <summary>
    ''' Asks for an extension length, stores it in ExtendLength and extends picked ends until
    ''' GetEntity returns Nothing; an entry of zero ends the command without storing it.
    ''' </summary>
    <CommandMethod("SteelLineToolCoomF")>
    Public Shared Sub 延伸钢筋()
        Dim Rex As New PromptIntegerOptions(vbLf & "输入延伸长度：")
        Rex.DefaultValue = ExtendLength
        Dim utr As PromptIntegerResult = 文档.Editor.GetInteger(Rex)
        If utr.Status = PromptStatus.OK Then
            Dim V As Integer = utr.Value
            If V = 0 Then Exit Sub
            ExtendLength = V
            Do While GetYS()
            Loop
        End If
    End Sub
    ''' <summary>
    ''' Extends the end nearest the pick by ExtendLength along the bar direction. Lines move
    ''' StartPoint or EndPoint and recheck joints with CheckJetou. Polylines shift the points at
    ''' entries 9 and 10 and pass the buffer to CalSpecialLine.ToUpdate, and block references go to
    ''' 墙计算.延伸 with the pick point. The function returns False only when the pick is cancelled.
    ''' </summary>
    Private Shared Function GetYS() As Boolean
        Dim utr As PromptEntityResult = GetEntity(vbLf & "选择钢筋端部", GetType(Line), GetType(Polyline), GetType(BlockReference))
        If utr Is Nothing Then Return False
        Using trans As Transaction = 数据库.TransactionManager.StartTransaction()
            Dim Eobj As Entity = trans.GetObject(utr.ObjectId, OpenMode.ForRead)
            Dim NV As ResultBuffer = Eobj.GetXDataForApplication("fenvilix")
            If NV Is Nothing Then Return True

            Dim P As Point3d = utr.PickedPoint
            Eobj.UpgradeOpen()
            ' Math.Abs lets id -11 through as well as 11.
            If TypeOf Eobj Is Line And Math.Abs(NV(1).Value) = 11 Then
                Dim Lx As Line = Eobj
                Dim Data As New Data(Lx)
                Dim D1 As Double = Lx.StartPoint.DistanceTo(P)
                Dim D2 As Double = Lx.EndPoint.DistanceTo(P)
                ' Joint offsets are stored from the start point, so they travel with it. Both
                ' branches recheck the joints.
                If D1 < D2 Then
                    Dim SX As Double = Data.SP.X - Data.CosAngle * ExtendLength
                    Dim Sy As Double = Data.SP.Y - Data.SinAngle * ExtendLength
                    Lx.StartPoint = New Point3d(SX, Sy, 0)
                    Lx.XData = (CheckJetou(NV, GetDbLineLength(Lx)))
                Else
                    Dim SX As Double = Data.EP.X + Data.CosAngle * ExtendLength
                    Dim Sy As Double = Data.EP.Y + Data.SinAngle * ExtendLength
                    Lx.EndPoint = New Point3d(SX, Sy, 0)
                    Lx.XData = (CheckJetou(NV, GetDbLineLength(Lx)))
                End If
            ElseIf TypeOf Eobj Is Polyline And Math.Abs(NV(1).Value) = 11 Then
                Dim Line As X_LineD = CalSpecialLine.GetLine(Eobj, NV)
                Dim Data As New Data(Line)
                Dim P1 As New Point3d(Line.StartX, Line.StartY, 0)
                Dim P2 As New Point3d(Line.EndX, Line.EndY, 0)
                ' BP moves forward by ExtendLength in both branches, while AP moves back only when
                ' the start end is nearer the pick.
                Dim AP As Point3d = CType(NV(9).Value, Point3d)
                Dim BP As Point3d = CType(NV(10).Value, Point3d)
                Dim X1 As Double = BP.X + Data.CosAngle * ExtendLength
                Dim Y1 As Double = BP.Y + Data.SinAngle * ExtendLength
                BP = New Point3d(X1, Y1, BP.Z)
                If P1.DistanceTo(P) < P2.DistanceTo(P) Then
                    Dim SX As Double = AP.X - Data.CosAngle * ExtendLength
                    Dim Sy As Double = AP.Y - Data.SinAngle * ExtendLength
                    AP = New Point3d(SX, Sy, AP.Z)
                    NV = CalSpecialLine.ModifyXdata(NV, 9, New TypedValue(1010, AP))
                    NV = CalSpecialLine.ModifyXdata(NV, 10, New TypedValue(1010, BP))
                Else
                    NV = CalSpecialLine.ModifyXdata(NV, 10, New TypedValue(1010, BP))
                End If
                Eobj.XData = NV
                CalSpecialLine.ToUpdate(Eobj, NV)
            ElseIf TypeOf Eobj Is BlockReference Then
                Dim blk As BlockReference = Eobj
                墙计算.延伸(trans, blk, P, ExtendLength)
            End If

            trans.Commit()
        End Using
        Return True
    End Function
    ''' <summary>
    ''' Moves one group of a block's attributes by (fX, fY). isT picks 编号, 间距1, L1 with 钩长1 or 钩长2;
    ''' otherwise 间距2, L2 with 钩长3 or 钩长4. The 编号, 间距 and L attributes move half the offset. The
    ''' hook-length attribute LR selects moves the full offset. Tags starting with "L" also get Len
    ''' as their text.
    ''' </summary>
    Public Shared Sub MoveBlockText(ByVal Block As BlockReference, ByVal fX As Double, ByVal fY As Double, ByVal Len As Integer, ByVal isT As Boolean, ByVal LR As Boolean, ByVal trans As Transaction)
        Dim MoveAttribute = Sub(Att As AttributeReference, f As Double)
                                Att.UpgradeOpen()
                                Att.TransformBy(Matrix3d.Displacement(New Vector3d(fX / f, fY / f, 0)))
                                If Mid(Att.Tag, 1, 1) = "L" Then
                                    Att.TextString = Len
                                End If
                            End Sub
        Dim objAttCol As AttributeCollection = Block.AttributeCollection
        If isT Then
            For Each objId As ObjectId In objAttCol
                Dim Att As AttributeReference = trans.GetObject(objId, OpenMode.ForRead)
                Select Case Att.Tag
                    Case "编号"
                        MoveAttribute(Att, 2)
                    Case "间距1"
                        MoveAttribute(Att, 2)
                    Case "L1"
                        MoveAttribute(Att, 2)
                    Case "钩长1"
                        If LR Then MoveAttribute(Att, 1)
                    Case "钩长2"
                        If Not LR Then MoveAttribute(Att, 1)
                End Select
            Next
        Else
            For Each objId As ObjectId In objAttCol
                Dim Att As AttributeReference = trans.GetObject(objId, OpenMode.ForRead)
                Select Case Att.Tag
                    Case "间距2"
                        MoveAttribute(Att, 2)
                    Case "L2"
                        MoveAttribute(Att, 2)
                    Case "钩长3"
                        If LR Then MoveAttribute(Att, 1)
                    Case "钩长4"
                        If Not LR Then MoveAttribute(Att, 1)
                End Select
            Next
        End If
    End Sub
    ''' <summary>
    ''' Cuts id 11 bars at picked points; the loop ends when a pick is cancelled, finds no id 11
    ''' line, or projects outside the bar.
    ''' </summary>
    <CommandMethod("SteelLineToolCoomG")>
    Public Sub SetJtou()
        Do While GetJX()
        Loop
    End Sub
    ''' <summary>
    ''' Selects lines crossing a 60 by 60 window around the pick and cuts the first id 11 line at
    ''' the pick's projection on its axis. DaduanJieTou may return the second piece itself.
    ''' Otherwise this code shortens the line to the cut, and joints past the cut move to a new line
    ''' from the cut to Data.EP.
    ''' </summary>
    Private Function GetJX() As Boolean


        Dim Pp As Object = COM_GetPoint("指定打断点")
        If Pp Is Nothing Then Return False
        Dim P1 As New Point3d(Pp(0) - 30, Pp(1) - 30, 0)
        Dim P2 As New Point3d(Pp(0) + 30, Pp(1) + 30, 0)

        Using trans As Transaction = 数据库.TransactionManager.StartTransaction()
            Dim Slt As PromptSelectionResult = 文档.Editor.SelectCrossingWindow(P1, P2)
            Dim sset As SelectionSet = Slt.Value
            If Slt.Status = PromptStatus.OK Then
                For Each psoh As Autodesk.AutoCAD.EditorInput.SelectedObject In sset
                    If Not IsDBNull(psoh) Then
                        Dim Eobj As Entity
                        Eobj = trans.GetObject(psoh.ObjectId, OpenMode.ForRead)
                        If TypeOf Eobj Is Line Then
                            Dim NV As ResultBuffer = Eobj.GetXDataForApplication("fenvilix")
                            If NV IsNot Nothing AndAlso NV(1).Value = 11 Then
                                Dim Lx As Line = CType(Eobj, Line)
                                Dim Data As New Data(Lx)
                                Dim L As Double = Pp(0) - Data.SP.X
                                Dim M As Double = Pp(1) - Data.SP.Y
                                L = L * Data.CosAngle + M * Data.SinAngle
                                ' A projection at or past either end leaves the loop, and the
                                ' function returns False, ending the command.
                                If L <= 0 Or L >= GetDbLineLength(Lx) Then Exit For
                                Dim SX As Double = Data.SP.X + Data.CosAngle * L
                                Dim Sy As Double = Data.SP.Y + Data.SinAngle * L
                                Lx.UpgradeOpen()
                                Dim L1 As TypedValue() = NV.AsArray
                                Dim LineB As Line = DaduanJieTou(Lx, L, L1, Data)
                                If LineB IsNot Nothing Then
                                    Dim acBlkTbl As Autodesk.AutoCAD.DatabaseServices.BlockTable
                                    acBlkTbl = trans.GetObject(数据库.BlockTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                                    Dim acBlkTblRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
                                    acBlkTblRec = trans.GetObject(acBlkTbl(Autodesk.AutoCAD.DatabaseServices.BlockTableRecord.ModelSpace), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                                    acBlkTblRec.AppendEntity(LineB)
                                    trans.AddNewlyCreatedDBObject(LineB, True)
                                Else
                                    ' The first piece loses its right hook and keeps only joints
                                    ' that still fit its shorter length; entry 8 is set to half
                                    ' the new length.
                                    Lx.EndPoint = New Point3d(SX, Sy, 0)
                                    Dim NewNV As ResultBuffer = CheckJetou(SetXDataAt(L1, 6, New TypedValue(1010, New Point3d(0, 0, 0))), GetDbLineLength(Lx))
                                    Lx.XData = SetXDataAt(NewNV.AsArray, 8, New TypedValue(1040, GetDbLineLength(Lx) / 2))
                                    LineB = New Line(New Point3d(SX, Sy, 0), Data.EP)
                                    LineB.SetDatabaseDefaults()
                                    LineB.Layer = Lx.Layer
                                    LineB.Color = Lx.Color
                                    ' A second piece of 100 or less is never added to the drawing.
                                    If GetDbLineLength(LineB) > 100 Then
                                        Dim Rb As New ResultBuffer
                                        For i As Integer = 0 To 8
                                            If i = 5 Then
                                                Rb.Add(New TypedValue(1010, New Point3d(0, 0, 0)))
                                            ElseIf i = 8 Then
                                                Rb.Add(New TypedValue(1040, GetDbLineLength(LineB) / 2))
                                            Else
                                                Rb.Add(NV(i))
                                            End If
                                        Next
                                        If L1.Length > 9 Then
                                            ' The new piece has no left hook and keeps the right
                                            ' hook. SL is the running joint position: the first
                                            ' joint past the cut gets offset SL - L, and later
                                            ' ones keep their relative offsets. E.g. joints at
                                            ' 3000 and 6000 cut at 4500 leave (1500,...) on the
                                            ' new line.
                                            Dim SL As Integer = 0
                                            Dim C As Boolean = False
                                            For i As Integer = 9 To L1.Length - 1
                                                If L1(i).TypeCode = 1010 Then
                                                    Dim P As Point3d = CType(L1(i).Value, Point3d)
                                                    SL += P.X
                                                    If SL > L Then
                                                        If Not C Then
                                                            P = New Point3d(SL - L, P.Y, P.Z)
                                                            C = True
                                                        End If
                                                        Rb.Add(New TypedValue(1010, P))
                                                    End If
                                                End If
                                            Next
                                        End If
                                        LineB.XData = CheckJetou(Rb, GetDbLineLength(LineB))
                                        Dim acBlkTbl As Autodesk.AutoCAD.DatabaseServices.BlockTable
                                        acBlkTbl = trans.GetObject(数据库.BlockTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                                        Dim acBlkTblRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
                                        acBlkTblRec = trans.GetObject(acBlkTbl(Autodesk.AutoCAD.DatabaseServices.BlockTableRecord.ModelSpace), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                                        acBlkTblRec.AppendEntity(LineB)
                                        trans.AddNewlyCreatedDBObject(LineB, True)
                                    End If
                                End If
                                trans.Commit()
                                Return True
                            End If
                        End If
                    End If
                Next
            End If
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Reverses picked id 11 lines until GetEntity returns Nothing.
    ''' </summary>
    <CommandMethod("SteelLineToolCoomH")>
    Public Shared Sub 反向钢筋()
        Do While 反向()
        Loop
    End Sub
    ''' <summary>
    ''' Swaps StartPoint with EndPoint and hook entries 5 with 6. Only the first joint offset
    ''' changes, by L1 - L2, each the HookLen of the original left or right hook. Later offsets are
    ''' copied. E.g. left hook (0,300,100) on a 25 bar gives L1 300, and with no right hook a first
    ''' offset 4000 becomes 4300.
    ''' </summary>
    Private Shared Function 反向() As Boolean
        Dim Msg As String = vbLf & "选择钢筋"
        Dim utr As PromptEntityResult = GetEntity(Msg, GetType(Line))
        If utr Is Nothing Then Return False
        Using trans As Transaction = 数据库.TransactionManager.StartTransaction()
            Dim Eobj As Entity = trans.GetObject(utr.ObjectId, OpenMode.ForRead)
            Dim NV As ResultBuffer = Eobj.GetXDataForApplication("fenvilix")
            If NV Is Nothing Then Return True
            If TypeOf Eobj Is Line Then
                If NV(1).Value <> 11 Then Return True
                Dim Lx As Line = Eobj
                Dim Swapped() As TypedValue = NV.AsArray

                ' Swapped is the array being edited; NV still holds the original hooks for the
                ' lengths below.
                Swapped(5) = NV(6)
                Swapped(6) = NV(5)
                Dim Sl As String = CType(NV(2).Value, String)
                Dim ABL As Double = GetZJ(Sl)
                Dim L1 As Integer = HookLen(CType(NV(5).Value, Point3d), ABL)
                Dim L2 As Integer = HookLen(CType(NV(6).Value, Point3d), ABL)
                Dim rb As New ResultBuffer
                For i As Integer = 0 To 8
                    rb.Add(Swapped(i))
                Next
                If Swapped.Length > 9 Then
                    For i As Integer = 9 To Swapped.Length - 1
                        If i = 9 Then
                            Dim PP As Point3d = CType(NV(9).Value, Point3d)
                            PP = New Point3d(PP.X + L1 - L2, PP.Y, PP.Z)
                            rb.Add(New TypedValue(1010, PP))
                        Else
                            rb.Add(Swapped(i))
                        End If
                    Next
                End If
                Lx.UpgradeOpen()
                Dim pp1 As Point3d = Lx.StartPoint
                Lx.StartPoint = Lx.EndPoint
                Lx.EndPoint = pp1
                Lx.XData = rb
                trans.Commit()
            End If
        End Using
        Return True
    End Function
    ''' <summary>
    ''' Adds schedule rows for one id 11 line to OutArr under its trimmed entry 4 text, with a
    ''' trailing &amp; removed; rows for the same name accumulate. Each row is an Object array: the
    ''' string "1|Kind1 Value1|hook codes|lengths|entry 3" and its count. A second row follows when
    ''' the description has a second diameter with a count.
    ''' </summary>
    Public Shared Sub GetData(ByVal Lx As Line, ByVal OutArr As Dictionary(Of String, List(Of Object)))
        Dim Name As String
        Dim List As New List(Of Object)
        Dim ll As String
        Dim JD As Double
        Dim Nv As ResultBuffer = Lx.GetXDataForApplication("fenvilix")
        Dim TV() As TypedValue = Nv.AsArray
        Dim TzPo As Boolean = False
        ' TzPo marks a line drawn right to left, or downward when vertical; hooks are then swapped
        ' and piece lists reversed so the row always reads from the left or bottom end.
        If Lx.StartPoint.X > Lx.EndPoint.X Or (Lx.StartPoint.X = Lx.EndPoint.X And Lx.StartPoint.Y > Lx.EndPoint.Y) Then
            TzPo = True
        End If
        Name = CType(TV(4).Value, String)
        If Name.EndsWith("&") Then
            Name = Name.Substring(0, Name.Length - 1)
        End If

        Dim SC As String = CType(TV(3).Value, String)
        Name = Name.Trim
        Dim BJN As New ComboBet(CType(TV(2).Value, String), False)
        ' A second diameter with no second count splits Count1 between them: assigning Count1 / 2
        ' to an Integer uses VB banker's rounding, so 5 splits into 2 and 3, and 7 into 4 and 3.
        If BJN.Value2 > 0 And BJN.Count2 = 0 And BJN.Count1 > 1 Then
            Dim F As Integer = BJN.Count1 / 2
            BJN.Count2 = BJN.Count1 - F
            BJN.Count1 = F
        End If
        Dim CP, CN As Point3d
        CP = CType(TV(5).Value, Point3d)
        CN = CType(TV(6).Value, Point3d)
        If TzPo Then
            CP = CType(TV(6).Value, Point3d)
            CN = CType(TV(5).Value, Point3d)
        End If

        ' A hook's leg length is sqrt(X²+Y²) as an Integer, or 0 when Y is 0. LeftL puts the Z leg
        ' before the leg and RightL after it, e.g. (0,300,100) gives "100;300" on the left and
        ' "300;100" on the right.
        Dim CHP As Integer = If(CP.Y = 0, 0, Math.Sqrt(Math.Pow(CP.X, 2) + Math.Pow(CP.Y, 2)))
        Dim CHN As Integer = If(CN.Y = 0, 0, Math.Sqrt(Math.Pow(CN.X, 2) + Math.Pow(CN.Y, 2)))

        ll = "{0}|{1}|{2}|{3}|{4}"
        Dim LeftL As String = If(CHP <= 0, "", If(CP.Z <> 0, Math.Abs(CP.Z) & ";" & CHP, CHP))
        Dim RightL As String = If(CHN <= 0, "", If(CN.Z <> 0, CHN & ";" & Math.Abs(CN.Z), CHN))
        '获取弯钩
        Dim Wg As String = GetWg(CP, CN)
        JD = GetDbLineLength(Lx)
        If TV.Length > 9 Then
            Dim ppp As New List(Of String)
            Dim TD As Integer = 0
            Dim Textp As New List(Of String)
            Dim SL As Double = 0
            Dim ZEZ As Double = 0
            Dim Num As Integer = 0
            Dim EL As Double
            Dim P As Point3d '前面具体搭接数据
            Dim ZJJ As Double     '搭接长度的中间值
            ' Each piece is the joint's offset plus half the previous joint length plus half its
            ' own. The tail is the bar length minus all offsets plus the last half length, so each
            ' joint's full length is counted into the pieces. A 9000 bar with (4000,0,800) gives
            ' 4400 and 5400. TD keeps the first type 0 length.
            For i As Integer = 9 To TV.Length - 1
                If TV(i).TypeCode = 1010 Then
                    P = CType(TV(i).Value, Point3d)
                    ZJJ = P.Z / 2
                    EL = P.X + SL + ZJJ
                    Textp.Add(CInt(EL))
                    ppp.Add(JtType(CType(P.Y, Integer)))
                    If TD = 0 And P.Y = 0 Then
                        TD = CType(P.Z, Integer)
                    End If
                    SL = ZJJ
                    ZEZ += P.X
                End If
                Num += 1
            Next


            '尾部加上接头
            Dim zongLen As Long = (JD - ZEZ + SL)
            ' The tail piece goes in before any reversal, so after reversal it comes first.
            Textp.Add(zongLen)
            If TzPo Then
                Textp.Reverse()
                ppp.Reverse()
            End If
            Dim ss As String = Join(Textp.ToArray, ";")
            Dim tp As String = Join(ppp.ToArray, ",")
            ' Str carries left hook, pieces, right hook, joint labels and the 搭 length separated
            ' by "+", followed by 总长 and the rounded bar length.
            Dim Str As String = LeftL & "+" & ss & "+" & RightL & "+" & tp & "+" & If(TD > 0, "搭" & TD, "") & " 总长" & CType(JD, Long)
            List.Add(New Object() {String.Format(ll, 1, BJN.Kind1 & BJN.Value1, Wg, Str, SC), BJN.Count1})

            If BJN.Value2 > 0 And BJN.Count2 > 0 Then
                List.Add(New Object() {String.Format(ll, 1, BJN.Kind2 & BJN.Value2, Wg, Str, SC), BJN.Count2})
            End If
        Else
            ' Without joints the hook codes go through 转图; a result that still contains ";" had no
            ' mapping, and the lengths are then written in the "+" form with empty joint fields.
            Wg = 转图(Wg)
            Dim abd As String = ""
            If InStr(Wg, ";") > 0 Then
                abd = LeftL & "+" & CType(JD, Long) & "+" & RightL & "++"
            Else
                abd = If(LeftL = "", "", LeftL & ";") & CType(JD, Long) & If(RightL = "", "", ";" & RightL)
            End If

            List.Add(New Object() {String.Format(ll, 1, BJN.Kind1 & BJN.Value1, Wg, abd, SC), BJN.Count1})

            If BJN.Value2 > 0 And BJN.Count2 > 0 Then
                List.Add(New Object() {String.Format(ll, 1, BJN.Kind2 & BJN.Value2, Wg, abd, SC), BJN.Count2})
            End If

        End If


        If OutArr.ContainsKey(Name) Then
            OutArr.Item(Name).AddRange(List)
        Else
            OutArr.Add(Name, List)
        End If
    End Sub
    ''' <summary>
    ''' Builds the same description as GetData for one line, without counts, for both directions:
    ''' txt1 reads from the left or bottom end, and txt2 from the other end with hooks and piece
    ''' lists reversed. 编号数据 uses this pair so 修改编号 matches a bar and its reversed copy. Hook codes
    ''' skip 转图 here.
    ''' </summary>
    Public Shared Sub BJdata(ByVal Lx As Line, ByRef txt1 As String, ByRef txt2 As String)
        Dim Name As String
        Dim ll As String
        Dim JD As Double

        Dim Nv As ResultBuffer = Lx.GetXDataForApplication("fenvilix")
        Dim TV() As TypedValue = Nv.AsArray
        Dim TzPo As Boolean = False
        If Lx.StartPoint.X > Lx.EndPoint.X Or (Lx.StartPoint.X = Lx.EndPoint.X And Lx.StartPoint.Y > Lx.EndPoint.Y) Then
            TzPo = True
        End If

        Name = CType(TV(4).Value, String)
        If Name.EndsWith("&") Then
            Name = Name.Substring(0, Name.Length - 1)
        End If
        Dim SC As String = CType(TV(3).Value, String)
        Name = Name.Trim
        Dim BJN As New ComboBet(CType(TV(2).Value, String), False)
        If BJN.Value2 > 0 And BJN.Count2 = 0 And BJN.Count1 > 1 Then
            Dim F As Integer = BJN.Count1 / 2
            BJN.Count2 = BJN.Count1 - F
            BJN.Count1 = F
        End If
        Dim CP, CN As Point3d
        CP = CType(TV(5).Value, Point3d)
        CN = CType(TV(6).Value, Point3d)
        If TzPo Then
            CP = CType(TV(6).Value, Point3d)
            CN = CType(TV(5).Value, Point3d)
        End If

        Dim CHP As Integer = If(CP.Y = 0, 0, Math.Sqrt(Math.Pow(CP.X, 2) + Math.Pow(CP.Y, 2)))
        Dim CHN As Integer = If(CN.Y = 0, 0, Math.Sqrt(Math.Pow(CN.X, 2) + Math.Pow(CN.Y, 2)))

        ll = "{0}|{1}|{2}|{3}|{4}"
        Dim LeftL As String = If(CHP <= 0, "", If(CP.Z <> 0, Math.Abs(CP.Z) & ";" & CHP, CHP))
        Dim RightL As String = If(CHN <= 0, "", If(CN.Z <> 0, CHN & ";" & Math.Abs(CN.Z), CHN))
        JD = GetDbLineLength(Lx)
        If TV.Length > 9 Then
            Dim ppp As New List(Of String)
            Dim TD As Integer = 0
            Dim Textp As New List(Of String)
            Dim SL As Double = 0
            Dim ZEZ As Double = 0
            Dim Num As Integer = 0
            Dim EL As Double
            Dim P As Point3d '前面具体搭接数据
            Dim ZJJ As Double     '搭接长度的中间值
            For i As Integer = 9 To TV.Length - 1
                If TV(i).TypeCode = 1010 Then
                    P = CType(TV(i).Value, Point3d)
                    ZJJ = P.Z / 2
                    EL = P.X + SL + ZJJ
                    Textp.Add(CInt(EL))
                    ppp.Add(JtType(CType(P.Y, Integer)))
                    If TD = 0 And P.Y = 0 Then
                        TD = CType(P.Z, Integer)
                    End If
                    SL = ZJJ
                    ZEZ += P.X
                End If
                Num += 1
            Next
            '尾部加上接头
            Dim zongLen As Long = (JD - ZEZ + SL)
            Textp.Add(zongLen)
            If TzPo Then
                Textp.Reverse()
                ppp.Reverse()
            End If
            Dim ss As String = Join(Textp.ToArray, ";")
            Dim tp As String = Join(ppp.ToArray, ",")
            Dim ss1 As String
            Dim tp1 As String
            ' Reversing again after the first join gives the opposite order for ss1 and tp1, so
            ' txt2 reads from the other end.
            Textp.Reverse()
            ppp.Reverse()
            ss1 = Join(Textp.ToArray, ";")
            tp1 = Join(ppp.ToArray, ",")

            Dim Str As String = LeftL & "+" & ss & "+" & RightL & "+" & tp & "+" & If(TD > 0, "搭" & TD, "") & " 总长" & CType(JD, Long)
            Dim Str1 As String = RightL & "+" & ss1 & "+" & LeftL & "+" & tp1 & "+" & If(TD > 0, "搭" & TD, "") & " 总长" & CType(JD, Long)


            txt1 = String.Format(ll, 1, BJN.Kind1 & BJN.Value1 & "/" & BJN.Value2, GetWg(CP, CN), Str, SC)
            txt2 = String.Format(ll, 1, BJN.Kind1 & BJN.Value1 & "/" & BJN.Value2, GetWg(CN, CP), Str1, SC)

        Else
            Dim Wg As String = GetWg(CP, CN)
            Dim abd As String = ""
            If InStr(Wg, ";") > 0 Then
                abd = LeftL & "+" & CType(JD, Long) & "+" & RightL & "++"
            Else
                abd = If(LeftL = "", "", LeftL & ";") & CType(JD, Long) & If(RightL = "", "", ";" & RightL)
            End If

            txt1 = String.Format(ll, 1, BJN.Kind1 & BJN.Value1 & "/" & BJN.Value2, Wg, abd, SC)

            Wg = GetWg(CN, CP)
            abd = ""
            If InStr(Wg, ";") > 0 Then
                abd = RightL & "+" & CType(JD, Long) & "+" & LeftL & "++"
            Else
                abd = If(RightL = "", "", RightL & ";") & CType(JD, Long) & If(LeftL = "", "", ";" & LeftL)
            End If
            txt2 = String.Format(ll, 1, BJN.Kind1 & BJN.Value1 & "/" & BJN.Value2, Wg, abd, SC)
        End If
    End Sub
    ''' <summary>
    ''' 获取钢筋端部弯钩
    ''' </summary>
    Public Shared Function GetWg(ByVal LP As Point3d, ByVal RP As Point3d) As String
        ' Joins the two codes with ";", e.g. "7;0", the form 转图 looks up.
        Dim aa() As String = GetWg2(LP, RP)
        Return aa(0) & ";" & aa(1)
    End Function
    ''' <summary>
    ''' Returns the left and right hook codes. 0 means no hook, and 1 or 2 is a leg straight across
    ''' (X 0) with positive or negative Y. 3 or 4 is the same for an angled leg. With a Z leg, 3 and
    ''' 4 become 5 and 6 for either Z sign. 1 and 2 become 7 and 8 for positive Z, or 11 and 12 for
    ''' negative. E.g. (0,300,100) gives 7.
    ''' </summary>
    Public Shared Function GetWg2(ByVal LP As Point3d, ByVal RP As Point3d) As String()

        Dim L As Integer = 0
        Dim R As Integer = 0
        If LP.Y <> 0 Then
            L = If(LP.X = 0, If(LP.Y > 0, 1, 2), If(LP.Y > 0, 3, 4))
            If LP.Z <> 0 Then
                If L = 3 Then L = 5
                If L = 4 Then L = 6
                If LP.Z > 0 Then
                    If L = 1 Then L = 7
                    If L = 2 Then L = 8
                Else
                    If L = 1 Then L = 11
                    If L = 2 Then L = 12
                End If
            End If
        End If
        If RP.Y <> 0 Then
            R = If(RP.X = 0, If(RP.Y > 0, 1, 2), If(RP.Y > 0, 3, 4))
            If RP.Z <> 0 Then
                If R = 3 Then R = 5
                If R = 4 Then R = 6
                If RP.Z > 0 Then
                    If R = 1 Then R = 7
                    If R = 2 Then R = 8
                Else
                    If R = 1 Then R = 11
                    If R = 2 Then R = 12
                End If
            End If
        End If

        Return New String() {CType(L, String), CType(R, String)}
    End Function
    ''' <summary>
    ''' Lays new joints on picked id 11 lines from stock lengths typed by the user, discarding any
    ''' joints the bar had, until GetEntity returns Nothing. StockLengthAt returns the i-th stock
    ''' length and repeats the last one for every later index, e.g. [9000, 6000] gives 9000, 6000,
    ''' 6000, and so on.
    ''' </summary>
    <CommandMethod("SteelLineToolCoomI")>
    Public Shared Sub 重算钢筋()
        Dim StockLengths As New List(Of Long)
        Dim StockLengthAt = Function(i As Integer) As Long
                                Dim n As Integer = StockLengths.Count - 1
                                If i < n Then Return StockLengths(i)
                                Return StockLengths(n)
                            End Function
        Dim RecutRebarJoints = Function() As Boolean
                                   Dim msg As String = vbLf & "选择钢筋"
                                   Dim utr As PromptEntityResult = GetEntity(msg, GetType(Line))
                                   If utr Is Nothing Then Return False
                                   Using trans As Transaction = 数据库.TransactionManager.StartTransaction()
                                       Dim Eobj As Entity = trans.GetObject(utr.ObjectId, OpenMode.ForRead)
                                       Dim NV As ResultBuffer = Eobj.GetXDataForApplication("fenvilix")
                                       If NV Is Nothing Then
                                           Return True
                                       End If
                                       If TypeOf Eobj Is Line Then
                                           If NV(1).Value <> 11 Then
                                               Return True
                                           End If
                                           Dim Lx As Line = Eobj
                                           Dim sl As String = CType(NV(2).Value, String)
                                           Dim ABL As Double = GetZJ(sl)

                                           ' The first piece includes the left hook, so its length
                                           ' is taken from the stock before the first joint is
                                           ' placed.
                                           Dim L1 As Double = HookLen(CType(NV(5).Value, Point3d), ABL)
                                           Dim L3 As Integer = 0
                                           If RecalcJointType < 1 Or RecalcJointType > 3 Then
                                               Dim G As Double = ABL
                                               L3 = Val(NumEval.Eval(RecalcJointFormula, {"d", G, "D", G}))
                                               If L3 = 0 Then
                                                   Return True
                                               End If
                                           End If

                                           ' The bar is skipped when the first stock length leaves
                                           ' less than 50 after the hook and one full joint
                                           ' length.
                                           If StockLengths(0) - L1 - L3 < 50 Then
                                               Return True
                                           End If
                                           Dim rb As New ResultBuffer
                                           For i As Integer = 0 To 8
                                               rb.Add(NV(i))
                                           Next

                                           Dim LN As Double = GetDbLineLength(Lx)
                                           Dim L4 As Double = 0
                                           Dim I4 As Integer = 0
                                           Dim S1 As Double
                                           ' Each piece, counted with hook and half joint lengths,
                                           ' equals one stock length. The first offset is stock0 -
                                           ' L1 - L3/2 and later ones stock - L3. E.g. a 20000
                                           ' bar, stock 9000, hook 300 and length 800 give offsets
                                           ' 8300 and 8200, so joints at 8300 and 16500.
                                           Do While L4 < LN
                                               S1 = StockLengthAt(I4)
                                               If I4 = 0 Then
                                                   S1 = S1 - L1 - L3 / 2
                                               Else
                                                   S1 -= L3
                                               End If
                                               ' Stops when an offset makes no progress or would be
                                               ' shorter than one lap, or when the offset plus a lap
                                               ' reaches the bar length.
                                               If S1 <= 0 OrElse S1 < L3 OrElse S1 + L3 >= LN Then
                                                   Exit Do
                                               End If
                                               L4 += S1
                                               ' A joint whose half length would reach the bar end
                                               ' is not written.
                                               If L4 + L3 / 2 < LN Then
                                                   rb.Add(New TypedValue(1010, New Point3d(S1, RecalcJointType, L3)))
                                               End If
                                               I4 += 1
                                           Loop
                                           Lx.UpgradeOpen()
                                           Lx.XData = rb
                                           trans.Commit()
                                       End If
                                   End Using
                                   Return True
                               End Function
        Dim Puts As New PromptStringOptions(vbLf & "输入连接长度: ")
        Puts.DefaultValue = ConnectLengthText
        Dim Res As PromptResult = 文档.Editor.GetString(Puts)
        If Res.Status = PromptStatus.OK Then
            Dim Str As String = Res.StringResult
            Dim S As String = Str
            ' Each pass takes the first digit run and removes it, so "9000/6000" yields 9000 then
            ' 6000; text with no digits ends the command and keeps the previous ConnectLengthText.
            Do While Regex.IsMatch(S, "\d+")
                Dim Match As Match = Regex.Match(S, "\d+")
                StockLengths.Add(CLng(Val(Match.Value)))
                S = New Regex("\d+").Replace(S, "", 1)
            Loop
            If StockLengths.Count = 0 Then Exit Sub
            ConnectLengthText = Str
            Do While RecutRebarJoints()
            Loop
        End If
    End Sub
    ''' <summary>
    ''' Checks a joint length formula by evaluating it with d and D set to 25. For types outside 1
    ''' to 3, a result of 0 or over 1500 shows a message and returns False. E.g. "50d" gives 1250
    ''' and passes, and "70d" gives 1750 and fails.
    ''' </summary>
    Public Shared Function 接头长度检查(ByVal Lx As String, ByVal i As Integer) As Boolean
        Dim L As Integer = Val(NumEval.Eval(Lx, {"d", 25, "D", 25}))
        If i < 1 Or i > 3 Then
            If L = 0 Then
                MsgBox("接头长度不能为0", vbOKOnly, "操作提示")
                Return False
            ElseIf L > 1500 Then
                MsgBox("接头长度超出常规", vbOKOnly, "操作提示")
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Parses hook text into the stored point form. The first number, with an optional minus and up
    ''' to four digits, is an angle in degrees. The next is a leg of two to four digits, and the
    ''' third a Z leg. ±90 gives (0, ±leg, Z) and keeps Z's sign, while other angles give
    ''' (|leg·cos|, leg·sin, |Z|).
    ''' </summary>
    Public Shared Function GetDanPot(ByVal inTxt As String) As Point3d
        If inTxt = "" Then Return New Point3d(0, 0, 0)
        Dim i1, i2, i3 As Integer
        i1 = 0
        i2 = 0
        i3 = 0

        Dim p1 As String = inTxt
        If Regex.IsMatch(p1, "[-]?\d{1,4}") Then
            Dim Match As Match = Regex.Match(p1, "[-]?\d{1,4}")
            i1 = Val(Match.Value)
            Dim regArray As Regex = New Regex("[-]?\d{1,4}")
            p1 = regArray.Replace(p1, "", 1)
        Else
            Return New Point3d(0, 0, 0)
        End If

        If Regex.IsMatch(p1, "\d{2,4}") Then
            Dim Match As Match = Regex.Match(p1, "\d{2,4}")
            i2 = Val(Match.Value)
            Dim regArray As Regex = New Regex("\d{2,4}")
            p1 = regArray.Replace(p1, "", 1)
        End If

        If Regex.IsMatch(p1, "[-]?\d{2,4}") Then
            Dim Match As Match = Regex.Match(p1, "[-]?\d{2,4}")
            i3 = Val(Match.Value)
            Dim regArray As Regex = New Regex("[-]?\d{2,4}")
            p1 = regArray.Replace(p1, "", 1)
        End If

        ' A lone number of at least 50 becomes a ±90 leg of that length, and one below 50 gives
        ' the zero point. E.g. "-300" gives (0,-300,0), "45" gives (0,0,0), and "135 200 100"
        ' gives about (141.4, 141.4, 100).
        If i1 <> 0 And i2 = 0 Then
            If Math.Abs(i1) < 50 Then Return New Point3d(0, 0, 0)
            i2 = Math.Abs(i1)
            i1 = If(i1 < 0, -90, 90)
        End If
        If Not i1 = 90 And Not i1 = -90 Then

            i3 = Math.Abs(i3)

        End If
        Dim EIs As New Point3d(0, 0, 0)

        If i1 <> 0 Then
            If i1 = 90 Or i1 = -90 Then
                EIs = New Point3d(0, If(i1 < 0, -i2, i2), i3)
            Else
                Dim R As Double = i1 * Math.PI / 180
                Dim x1 As Double = Math.Abs(i2 * Math.Cos(R))
                Dim Y1 As Double = i2 * Math.Sin(R)
                EIs = New Point3d(x1, Y1, i3)
            End If
        End If
        Return EIs
    End Function

    ''' <summary>
    ''' Maps joint codes 0 to 5 to the one-character labels used in schedule text; any other code
    ''' makes Switch return Nothing.
    ''' </summary>
    Public Shared Function JtType(ByVal code As Integer) As String
        Return Switch(code = 0, "搭", code = 1, "套", code = 2, "反", code = 3, "对", code = 4, "单", code = 5, "双")
    End Function
    '转图
    Public Shared Function 转图(ByVal Name As String) As String
        ' Maps the seven listed "left;right" code pairs to fixed five-digit codes; any other
        ' non-empty text is returned unchanged, and an empty string makes Switch return Nothing.
        Return Switch(Name = "1;1", "30101", Name = "2;2", "30202", Name = "1;0", "20100", Name = "2;0", "20200",
                      Name = "0;1", "20001", Name = "0;2", "20002", Name = "0;0", "10000", Name <> "", Name)
    End Function
    ''' <summary>
    ''' Opens Dialog1 on the shared GUU, then draws lines between picked point pairs, each carrying
    ''' GUU.Buff as XData, until COM_GetPoint returns Nothing; a cancelled dialog or GUU.isNull ends
    ''' the command first.
    ''' </summary>
    <CommandMethod("SteelLineToolCoomJ")>
    Public Shared Sub 绘制箍筋()

        If GUU Is Nothing Then GUU = New RebarMark
        Dim DLG As New Dialog1(GUU)
        If DLG.ShowDialog = System.Windows.Forms.DialogResult.Cancel Then Exit Sub
        If GUU.isNull Then Exit Sub


        Do While G_Jin()
        Loop
    End Sub
    Private Shared Function G_Jin() As Boolean
        Dim utr As Object = COM_GetPoint("选择起点:")
        If utr Is Nothing Then Return False
        Dim Utr1 As Object = COM_GetPoint(utr, "选择终点:")
        If Utr1 Is Nothing Then Return False
        Dim P1 As New Point3d(utr(0), utr(1), 0), P2 As New Point3d(Utr1(0), Utr1(1), 0)
        Dim acLine As New Line(P1, P2)

        acLine.XData = GUU.Buff
        AddEntity(acLine)
        Return True
    End Function
    ''' <summary>
    ''' Splits picked id 11 bars into two lines that share the count, until GetEntity returns
    ''' Nothing.
    ''' </summary>
    <CommandMethod("ZhangKaiGangJinComd")>
    Public Shared Sub 炸开钢筋()
        Do While simpeJin()
        Loop
    End Sub
    ''' <summary>
    ''' If the description has a second count, the original keeps Count1 Kind1 Value1 and the copy
    ''' gets Count2 Kind2 Value2. Otherwise Count1 must be at least 2 and is split with banker's
    ''' rounding, e.g. 5 into 2 and 3. The copy is placed through the LineRecJig2 drag, and both
    ''' lines keep every other entry.
    ''' </summary>
    Private Shared Function simpeJin() As Boolean
        Dim utr As PromptEntityResult = GetEntity(vbLf & "选择钢筋", GetType(Line))
        If utr Is Nothing Then Return False
        Dim PP As Point3d = utr.PickedPoint
        Using trans As Transaction = 数据库.TransactionManager.StartTransaction()
            Dim Lx As Line = trans.GetObject(utr.ObjectId, OpenMode.ForRead)
            Dim NV As ResultBuffer = Lx.GetXDataForApplication("fenvilix")
            If NV Is Nothing Then Return True
            If NV(1).Value <> 11 Then Return True

            Dim CP As String = CType(NV(2).Value, String)
            Dim BJN As New ComboBet(CP, False)
            If BJN.Value1 = 0 Then Return True
            Dim L1 As Integer
            Dim L2 As Integer
            Dim Str1 As String = ""
            Dim Str2 As String = ""
            If BJN.Count2 > 0 Then
                Str1 = BJN.Count1 & BJN.Kind1 & BJN.Value1
                Str2 = BJN.Count2 & BJN.Kind2 & BJN.Value2
            Else
                If BJN.Count1 < 2 Then Return True
                L1 = BJN.Count1 / 2
                L2 = BJN.Count1 - L1
                Str1 = L1 & BJN.Kind1 & BJN.Value1
                Str2 = L2 & BJN.Kind1 & BJN.Value1
            End If
            Dim LNe As New LineRecJig2(Lx, PP.X, PP.Y)
            Dim Rs As PromptResult = 文档.Editor.Drag(LNe)

            If Rs.Status = PromptStatus.OK Then
                Dim P1 As Point3d = LNe.outPt
                Dim acBlkTbl As BlockTable
                acBlkTbl = trans.GetObject(数据库.BlockTableId, OpenMode.ForRead)
                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = trans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Dim X1 As New Point3d(P1.X - LNe.X1, P1.Y - LNe.Y1, 0)
                Dim X2 As New Point3d(P1.X - LNe.X2, P1.Y - LNe.Y2, 0)
                Dim NmLine As New Line(X1, X2)
                NmLine.SetDatabaseDefaults()

                NmLine.Layer = Lx.Layer
                NmLine.Color = Lx.Color

                Lx.UpgradeOpen()
                Lx.XData = SetXDataAt(NV.AsArray, 2, New TypedValue(1000, Str1))
                NmLine.XData = SetXDataAt(NV.AsArray, 2, New TypedValue(1000, Str2))

                acBlkTblRec.AppendEntity(NmLine)
                trans.AddNewlyCreatedDBObject(NmLine, True)
                trans.Commit()
            End If
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Key 修改编号 groups by. Id 11 lines get both direction texts from BJdata and their length. Id 11
    ''' polylines use their handle for both texts, so each forms its own group, with length 0. Any
    ''' other id leaves every field at its default.
    ''' </summary>
    Private Structure 编号数据
        Public Entity As Entity
        Public TextOne As String
        Public TextTwo As String
        Public ID As Integer
        Public Length As Integer
        Public Sub New(ByVal en As Entity)
            Dim NV As ResultBuffer = en.GetXDataForApplication("fenvilix")
            ID = NV(1).Value
            If ID = 11 Then
                If TypeOf en Is Line Then
                    Entity = en
                    CalSteelLine.BJdata(en, TextOne, TextTwo)
                    Dim Lx As Line = en
                    Length = GetDbLineLength(Lx)
                Else
                    Entity = en
                    TextOne = en.Handle.ToString
                    TextTwo = TextOne
                    Length = 0
                End If
            End If
        End Sub
    End Structure

End Class
