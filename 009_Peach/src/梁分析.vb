Imports System.IO
Imports System.Math
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Partial Public Class 梁分析
    ''' <summary>
    ''' Running totals keyed by the bar kind followed by its size, for example a kind letter plus
    ''' 20. Add always adds here, so this list holds every bar, stirrup and tie. Values are stored
    ''' in length units divided by 10000.
    ''' </summary>
    Public Shared ZligList As New SortedList(Of String, Double)
    ''' <summary>
    ''' Holds only the stirrup and tie amounts that were added with isG set. Those amounts are
    ''' already counted in ZligList, so the report shows them as a part of the total, not in
    ''' addition to it.
    ''' </summary>
    Public Shared GjinList As New SortedList(Of String, Double)
    Private Shared L_TJ As String = ""
    Private Shared L_BJ As String = ""
    ''' <summary>
    ''' Beam type code. "WKL" and "KZL" change how top bars anchor at end supports, and "L" changes
    ''' the bottom-bar anchor factor in GetData_B.
    ''' </summary>
    Private Shared L_Ty As String = "KL"
    ''' <summary>
    ''' A support between two spans. LeftSpan and RightSpan are Nothing at the ends of the beam, so
    ''' a support with only one span attached is an end support.
    ''' </summary>
    Private Class SpanSupport
        Public LeftSpan, RightSpan As BeamSpan
        Public Length As Long
        Sub New(ByVal L As Long)
            Me.Length = L
        End Sub
        ''' <summary>
        ''' Gives how far a bar extends past this support into a span. Row 0 uses a third of the
        ''' span length and deeper rows a quarter. If a neighbouring span is an outer span, the
        ''' other span's length is used; otherwise the longer span governs. For spans of 6000 and
        ''' 4500 with supports at both outer ends, row 0 gives 6000/3 = 2000 and row 1 gives 1500.
        ''' </summary>
        Public Function CalcSupportLength(ByVal i As Integer) As Long
            Dim m As Integer = If(i = 0, 3, 4)
            If LeftSpan IsNot Nothing And RightSpan IsNot Nothing Then
                If LeftSpan.LeftSupport Is Nothing Then
                    Return RightSpan.Length / m
                ElseIf RightSpan.RightSupport Is Nothing Then
                    Return LeftSpan.Length / m
                Else
                    Return Max(LeftSpan.Length, RightSpan.Length) / m
                End If
            End If
            If LeftSpan IsNot Nothing Then
                Return LeftSpan.Length / m
            ElseIf RightSpan IsNot Nothing Then
                Return RightSpan.Length / m
            Else
                Return 0
            End If
        End Function
        ''' <summary>
        ''' Anchor length for a bar ending in this support from the span on its left. K is the size
        ''' times the given factor, or times ScaleFactor when the factor is 0. At an end support,
        ''' top bars of WKL/KZL beams get the support width plus 1.7K. Otherwise a K longer than the
        ''' support is bent: support width plus 15 times the size. With size 20, factor 40 and width
        ''' 600, K = 800 &gt; 600, so the result is 600 + 300 = 900.
        ''' </summary>
        Public Function LeftAnchorLength(ByVal Z As Single, ByVal isT As Boolean, Optional ByVal m As Integer = 0) As Long
            Dim K As Long = If(m = 0, ScaleFactor, m) * Z
            If RightSpan Is Nothing Then
                If isT Then
                    If L_Ty = "WKL" OrElse L_Ty = "KZL" Then Return Me.Length + 1.7 * K
                End If
                If K > Me.Length Then Return Me.Length + 15 * Z Else Return K
            Else
                Return K
            End If
        End Function
        ''' <summary>
        ''' Mirror of LeftAnchorLength for a bar entering from the span on its right. The
        ''' end-support case applies when there is no LeftSpan.
        ''' </summary>
        Public Function RightAnchorLength(ByVal Z As Single, ByVal isT As Boolean, Optional ByVal m As Integer = 0) As Long
            Dim K As Long = If(m = 0, ScaleFactor, m) * Z
            If LeftSpan Is Nothing Then
                If isT Then
                    If L_Ty = "WKL" OrElse L_Ty = "KZL" Then Return Me.Length + 1.7 * K
                End If
                If K > Me.Length Then Return Me.Length + 15 * Z Else Return K
            Else
                Return K
            End If
        End Function
    End Class
    ''' <summary>
    ''' One span of the beam, with its bar groups, stirrup, waist bar and section. GetData turns
    ''' these into lengths through the shared Add.
    ''' </summary>
    Private Class BeamSpan
        Public LeftSupport, RightSupport As SpanSupport
        Public TopLeftText, TopCenterText, TopRightText, BottomCenterText As String
        Public _Diao() As String
        Public Length As Long
        Public TopLeftBars, TopRightBars, TopCenterBars, BottomCenterBars As GjingP
        Public Stirrup As Gujing
        Public WaistBar As LGjing
        Public Section As Jiemian
        Sub New(ByVal L As Long)
            TopLeftText = ""
            TopCenterText = ""
            TopRightText = ""
            BottomCenterText = ""
            Me.Length = L
        End Sub
        ''' <summary>
        ''' Each part adds to the shared totals independently. Hanger bars from _Diao are counted
        ''' inside GetData_G, because their extra stirrup count is needed there.
        ''' </summary>
        Public Sub GetData()
            GetData_T()
            GetData_B()
            GetData_Y()
            GetData_G()
        End Sub
        ''' <summary>
        ''' Top bars are handled per row: i indexes TopLeftBars.List and similar lists, and row 0 is
        ''' the outermost row. Each length is multiplied by the bar count before it is added.
        ''' </summary>
        Private Sub GetData_T()
            Dim GS As GjingS
            Dim i As Integer
            Dim G As LGjing
            Dim D As Double
            If LeftSupport IsNot Nothing Then
                For i = 0 To TopLeftBars.List.Count - 1
                    GS = TopLeftBars.List(i)
                    For Each G In GS.List
                        D = LeftSupport.RightAnchorLength(G.Value, True)
                        ' With no right support, row-0 bars run the full span plus 15 times the
                        ' size, and other rows run 0.75 of the span. Otherwise the extension comes
                        ' from RightSupport.CalcSupportLength(i).
                        If RightSupport Is Nothing Then
                            If i = 0 Then
                                D += Length + 15 * G.Value
                            Else
                                D += Length * 0.75
                            End If
                        Else
                            D += RightSupport.CalcSupportLength(i)
                        End If
                        Add(G.Kind & G.Value, D * G.Count)
                    Next
                Next
            End If
            If LeftSupport IsNot Nothing And RightSupport IsNot Nothing Then
                For i = 0 To TopCenterBars.List.Count - 1
                    GS = TopCenterBars.List(i)
                    For Each G In GS.List
                        ' The clear middle length deducts the row-0 extensions at both ends. For
                        ' example, 6000 − 2000 − 1500 = 2500, and a type "J" bar adds 300 to give
                        ' 2800. A zero or negative result adds nothing.
                        D = Length - LeftSupport.CalcSupportLength(0) - RightSupport.CalcSupportLength(0)
                        If D > 0 Then
                            D += If(G.Type = "J", 300, 0)
                            Add(G.Kind & G.Value, D * G.Count)
                        End If
                    Next
                Next
            End If
            If RightSupport IsNot Nothing Then
                ' A span with no left support treats its right top bars like a cantilever, using
                ' the same full-length or 0.75 rule as the left bars.
                If LeftSupport Is Nothing Then
                    For i = 0 To TopRightBars.List.Count - 1
                        GS = TopRightBars.List(i)
                        For Each G In GS.List
                            D = 0
                            If i = 0 Then
                                D += Length + 15 * G.Value
                            Else
                                D += Length * 0.75
                            End If
                            Add(G.Kind & G.Value, D * G.Count)
                        Next
                    Next
                End If
                ' At the last support the bars anchor into it. A leading span also adds the
                ' CalcSupportLength(i) extension.
                If RightSupport.RightSpan Is Nothing Then
                    For i = 0 To TopRightBars.List.Count - 1
                        GS = TopRightBars.List(i)
                        For Each G In GS.List
                            D = RightSupport.LeftAnchorLength(G.Value, True)
                            If LeftSupport IsNot Nothing Then D += RightSupport.CalcSupportLength(i)
                            Add(G.Kind & G.Value, D * G.Count)
                        Next
                    Next
                Else
                    Dim OT As Object
                    For i = 0 To TopRightBars.List.Count - 1
                        ' GetGjing(i) is called repeatedly until it returns Nothing, so it must
                        ' eventually run out. ClearGjin decides whether the next span's top-left
                        ' row i has a matching bar. If so, one continuous bar crosses the support:
                        ' the extensions on both sides plus the support width. When the next span
                        ' is the outer one, it instead runs across that span (plus 15 times the
                        ' size for row 0, or 0.7 of the span). Otherwise the bar only anchors.
                        Do
                            OT = TopRightBars.GetGjing(i)
                            If OT Is Nothing Then Exit Do
                            G = OT
                            If RightSupport.RightSpan.TopLeftBars.ClearGjin(G, i) Then
                                If RightSupport.RightSpan.RightSupport Is Nothing Then
                                    If i = 0 Then
                                        Add(G.Kind & G.Value, RightSupport.CalcSupportLength(i) + RightSupport.Length + RightSupport.RightSpan.Length + 15 * OT.Value)
                                    Else
                                        Add(G.Kind & G.Value, RightSupport.CalcSupportLength(i) + RightSupport.Length + RightSupport.RightSpan.Length * 0.7)
                                    End If
                                Else
                                    Add(G.Kind & G.Value, RightSupport.CalcSupportLength(i) * 2 + RightSupport.Length)
                                End If
                            Else
                                Add(G.Kind & G.Value, RightSupport.LeftAnchorLength(G.Value, True))
                            End If
                        Loop
                    Next
                End If
            End If
        End Sub
        ''' <summary>
        ''' Bottom bars run the span length plus, at an outer span, 15 times the size. Between two
        ''' supports they add an anchor at each end. Type "L" uses factor 12, and any other type
        ''' passes 0, so ScaleFactor is used.
        ''' </summary>
        Private Sub GetData_B()
            Dim GS As GjingS
            Dim i, Z As Integer, G As LGjing, ND As Double
            For i = 0 To BottomCenterBars.List.Count - 1
                GS = BottomCenterBars.List(i)
                For Each G In GS.List
                    Z = If(L_Ty = "L", 12, 0)
                    ND = Length
                    If LeftSupport Is Nothing Or RightSupport Is Nothing Then
                        ND += 15 * G.Value
                    Else
                        ND += LeftSupport.RightAnchorLength(G.Value, False, Z) + RightSupport.LeftAnchorLength(G.Value, False, Z)
                    End If
                    Add(G.Kind & G.Value, ND * G.Count)
                Next
            Next
        End Sub
        ''' <summary>
        ''' Waist bars follow the bottom-bar pattern. Type "G" uses factor 15. Any other type passes
        ''' 0: that adds nothing at outer spans and falls back to ScaleFactor between supports.
        ''' </summary>
        Private Sub GetData_Y()
            If WaistBar.Count > 0 Then
                Dim Z As Integer, ND As Double
                Z = If(WaistBar.Type = "G", 15, 0)
                ND = Length
                If LeftSupport Is Nothing Or RightSupport Is Nothing Then
                    ND += Z * WaistBar.Value
                Else
                    ND += LeftSupport.RightAnchorLength(WaistBar.Value, False, Z) + RightSupport.LeftAnchorLength(WaistBar.Value, False, Z)
                End If
                Add(WaistBar.Kind & WaistBar.Value, ND * WaistBar.Count)
            End If
        End Sub
        ''' <summary>
        ''' Each _Diao entry holds CRLF-separated lines of comma fields. Every line with at least
        ''' two fields adds 3 to the returned stirrup count. A third field is parsed through Symbol
        ''' into a bar of length size×40 + 2.83×MaxHeight + the number in field 1. For size 16,
        ''' height 600 and field 1 of 200: 640 + 1698 + 200 = 2538 per bar.
        ''' </summary>
        Private Function GetData_D() As Integer
            Dim RS As Integer = 0
            If _Diao IsNot Nothing AndAlso _Diao.Length > 0 Then
                Dim S As String, S1 As String, A() As String, L() As String
                Dim G As LGjing
                Dim l1 As Long
                For Each S In _Diao
                    A = Split(S, vbCrLf)
                    If A.Length > 0 Then
                        For Each S1 In A
                            L = Split(S1, ",")
                            If L.Length > 1 Then
                                RS += 3
                                If L.Length > 2 Then
                                    G = New LGjing(Symbol(L(2)))
                                    If G.Count > 0 Then
                                        l1 = G.Value * 40 + 2.83 * Section.MaxHeight + Val(L(1))
                                        Add(G.Kind & G.Value, l1 * G.Count)
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
            End If
            Return RS
        End Function
        Private Sub GetData_G()
            ' A zero width, height or stirrup size would give meaningless lengths, so no stirrups
            ' are counted.
            If Section.Width = 0 OrElse Section.MaxHeight = 0 OrElse Stirrup.Size = 0 Then Exit Sub
            ' Outer hoop length: perimeter less 80 per side pair, plus 18 sizes. For 300×600 with
            ' size 8: (820)×2 + 144 = 1784.
            Dim L As Long = (Section.Width + Section.MaxHeight - 80) * 2 + 18 * Stirrup.Size
            Dim i, z As Integer
            ' Odd leg counts above 2 add one single tie of height + 100. Even counts above 3 add
            ' (count−2)/2 inner hoops of width W/(count−1). For 4 legs at width 300, that is one
            ' hoop of (100 + 560)×2 + 144 = 1464.
            If Stirrup.Count > 2 Then
                If Stirrup.Count Mod 2 > 0 Then
                    L += Section.MaxHeight + 100
                ElseIf Stirrup.Count > 3 Then
                    Dim sjj As Long = Section.Width / (Stirrup.Count - 1)
                    z = Stirrup.Count - 2
                    If z Mod 2 > 0 Then z -= 1
                    z /= 2
                    L += ((sjj + Section.MaxHeight - 40) * 2 + 18 * Stirrup.Size) * z
                End If
            End If
            i = GetData_D()
            ' Uniform spacing is used when there is no second spacing or the span is shorter than
            ' 3H + 350. Otherwise both ends get a 1.5H dense zone. Example: H 600, span 6000,
            ' spacings 100/200 gives (850/100 + 1)×2 = 19, plus 4200/200 = 21, for 40 stirrups.
            ' The count is added to the hanger count.
            If Stirrup.Spacing2 = 0 OrElse 3 * Section.MaxHeight + 350 > Length Then
                i += (Length - 100) / Stirrup.Spacing + 1
            Else
                Dim a As Long = 1.5 * Section.MaxHeight, b As Long = Length - a * 2
                i += ((a - 50) / Stirrup.Spacing + 1) * 2
                i += b / Stirrup.Spacing2
            End If
            L *= i
            Add(Stirrup.Grade & Stirrup.Size, L, True)
            ' Waist-bar ties: half the waist-bar count (as an Integer) times Length over twice the
            ' governing spacing, plus one. Each tie is width + 150 long, size 8 above width 350
            ' and 6 otherwise. For 4 bars, spacing 200, span 6000 and width 300: x = 16 × 2 = 32,
            ' so 14400 goes under "C6".
            If WaistBar.Count > 0 Then
                Dim y As Integer = WaistBar.Count / 2, k, x, j As Long
                k = (If(Stirrup.Spacing2 > 0, Stirrup.Spacing2, Stirrup.Spacing)) * 2
                x = Length / k + 1
                x *= y
                j = (Section.Width + 150) * x
                y = If(Section.Width > 350, 8, 6)
                Add("C" & y, j, True)
            End If
        End Sub
    End Class
    Public Shared 设置 As New 梁设置
    ''' <summary>
    ''' Anchor factor used when callers pass 0, read from the shared settings.
    ''' </summary>
    Public Shared ReadOnly Property ScaleFactor As Integer
        Get
            Return 设置.ScaleFactor
        End Get
    End Property
    Private Shared L_Jm As Jiemian
    Private Shared L_YJ As LGjing
    Private Shared L_GJ As Gujing
    Private Shared YaoJinAss As System.Reflection.Assembly = Nothing
    Private LanSL As Integer = 0
    Private CLanSL As Integer = 0
    Private ErText As String = ""
    <CommandMethod("LangFengXIToolSelOut")> _
    Public Sub 选择要导出的钢筋()
        ZligList = New SortedList(Of String, Double)
        GjinList = New SortedList(Of String, Double)
        LanSL = 0
        CLanSL = 0
        ErText = ""
        Using trans As Transaction = 数据库.TransactionManager.StartTransaction()
            Dim values(1) As TypedValue
            values(0) = New TypedValue(DxfCode.Start, "LWPOLYLINE")
            values(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "fenvilix")
            Dim filter As New SelectionFilter(values)
            Dim dr As PromptSelectionResult = 文档.Editor.GetSelection(filter)
            If dr.Status = PromptStatus.OK Then
                Dim SS As SelectionSet = dr.Value
                Dim l As SelectedObject
                For Each l In SS
                    If Not IsDBNull(l) Then
                        Dim pl As Polyline = CType(trans.GetObject(l.ObjectId, OpenMode.ForRead), Polyline)
                        If Not IsDBNull(pl) Then
                            Dim rb As ResultBuffer
                            rb = pl.GetXDataForApplication("fenvilix")
                            If rb(1).Value = 14 Then
                                Dim sXP As New LangPolyline.LData(rb)
                                GetData(pl, sXP)
                            End If
                        End If
                    End If
                Next
            Else
                Exit Sub
            End If
        End Using
        Beep()
        Dim Str As String
        Dim Wz As Double = 0
        Dim i As Integer
        Str = "=======本次计算" & LanSL & "条梁的结果=======" & vbCrLf
        If CLanSL > 0 Then
            Str &= "其中有" & CLanSL & "条梁在计算的过程中发生错误！" & vbCrLf
        End If
        ' Stored values are length/10000. Multiplying by 10 and then by size squared times 0.0062
        ' gives each rounded weight. For a stored 1 and size 20: 10 × 400 × 0.0062 = 24.8,
        ' reported as 25.
        For i = 0 To ZligList.Count - 1
            Dim Ts As String = ZligList.Keys(i)
            Dim Ws As Double = ZligList.Values(i) * 10
            Dim D As New KindValue(Ts)
            With D
                Ws *= CDbl(.Value) * CDbl(.Value) * 0.0062
            End With
            Ws = Round(Ws)
            Wz = Wz + Ws
            Str &= Ts & ":" & Ws & " Kg" & vbCrLf
        Next
        Str &= "--------------------------------" & vbCrLf
        Str &= "总计重量为：" & Wz & " Kg" & vbCrLf
        Str &= "--------------------------------" & vbCrLf
        Str &= "====其中箍筋和拉钩所占的重量为====" & vbCrLf
        ' The stirrup part uses the factor 0.00617 and is not added to Wz.
        For i = 0 To GjinList.Count - 1
            Dim Ts As String = GjinList.Keys(i)
            Dim Ws As Double = GjinList.Values(i) * 10
            Dim D As New KindValue(Ts)
            With D
                Ws *= CDbl(.Value) * CDbl(.Value) * 0.00617
            End With
            Ws = Round(Ws)
            Str &= Ts & ":" & Ws & " Kg" & vbCrLf
        Next
        Str &= "============================================" & vbCrLf
        Str &= "欢迎使用E筋翻样软件 " & My.Computer.Clock.LocalTime & vbCrLf & vbCrLf
        Str &= ErText
        Dim frm As New 计算报告(Str)
        frm.ShowDialog()
    End Sub
    ''' <summary>
    ''' Shared by all spans. The length is scaled down by 10000 before it is summed, and isG also
    ''' records it in GjinList.
    ''' </summary>
    Public Shared Sub Add(ByVal T As String, ByVal L As Double, Optional ByVal isG As Boolean = False)
        L /= 10000
        If ZligList.ContainsKey(T) Then
            ZligList(T) = ZligList(T) + L
        Else
            ZligList.Add(T, L)
        End If
        If isG Then
            If GjinList.ContainsKey(T) Then
                GjinList(T) = GjinList(T) + L
            Else
                GjinList.Add(T, L)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads a fixed text file and wraps its contents as the body of a generated GetYao(W, H)
    ''' function whose fallback returns an empty string. It also adds a 根数 helper. The source is
    ''' shown in a message box and then compiled into YaoJinAss. A missing or empty file leaves
    ''' YaoJinAss unchanged.
    ''' </summary>
    Private Shared Sub OpenYao()
        Dim FilStr As String = "C:\腰筋表.txt"
        If Not System.IO.File.Exists(FilStr) Then Exit Sub
        Dim Str As String = ""
        Using sr As StreamReader = New StreamReader(FilStr)
            Str = sr.ReadToEnd
        End Using
        If Str = "" Then Exit Sub
        Str = "Imports System.Math" & vbCrLf & _
        "Public Class YaoJing" & vbCrLf & "Public Shared Function GetYao(ByVal W As Integer, ByVal H As Integer) As String" & vbCrLf & Str & vbCrLf & _
        "Return """"" & vbCrLf & "End Function" & vbCrLf & _
    "Public Shared Function 根数(ByVal H As Integer) As String" & vbCrLf & _
    "H -= 40" & vbCrLf & _
    "If H <= 200 Then Return """"" & vbCrLf & _
    "Dim S As Single = H / 200" & vbCrLf & _
    "Dim u As Single = Truncate(S)" & vbCrLf & _
    "S -= u" & vbCrLf & _
    "If u > 0 Then Return CInt(S)" & vbCrLf & _
    "Return CInt(S - 1)" & vbCrLf & _
    "End Function" & vbCrLf & _
    "End Class"
        MsgBox(Str)
        YaoJinAss = GetYaoDLL(Str)
    End Sub
    ''' <summary>
    ''' Without a compiled assembly it returns 1, converted to the string "1". Otherwise it makes a
    ''' YaoJing instance and calls GetYao late-bound.
    ''' </summary>
    Public Shared Function GetYaoJingType(ByVal W As Integer, ByVal H As Integer) As String
        If YaoJinAss Is Nothing Then Return 1
        Dim OJC As Object = YaoJinAss.CreateInstance("YaoJing")
        Return OJC.GetYao(W, H)
    End Function
End Class
