' Registers AutoCAD commands that show the rebar tool palette, draw rebar lines from user picks,
' and export tagged rebar entities as a quantity list. Each drawing command parses the spacing
' spec from the shared settings into CurrentJJBiao, reads the hook points and the cover offsets,
' and then repeats a pick routine until it returns False. Each routine adds Line entities to model
' space inside a transaction and attaches XData built by SetNewXData and 接头计算. The shared fields
' carry state from a command to its routines: CurrentJJBiao, the two hook points and 接头长 must be
' set before any SetData variant runs, and Grid must already hold a property grid. The export
' command selects entities carrying fenvilix XData, branches on the first XData value, groups rows
' by component number, sorts them and writes them out.
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows

Public Class 钢筋工具
    ''' <summary>
    ''' Every SetData variant points this grid at 设置. It must be assigned before any drawing command
    ''' runs, or those assignments fail on Nothing.
    ''' </summary>
    Public Shared Grid As PropertyGrid
    ''' <summary>
    ''' Shared settings read by every command here: spacing spec, hooks, cover, number, text height,
    ''' row count and joint settings.
    ''' </summary>
    Public Shared 设置 As New 工具设置

    ''' <summary>
    ''' Built once by 显示面板 and reused on later calls, so the tabs are created only one time.
    ''' </summary>
    Public Shared 面板 As PaletteSet = Nothing
    ''' <summary>
    ''' Parsed by GetDanPot at the start of each drawing command. They are stored in the XData and
    ''' passed to HookLen.
    ''' </summary>
    Public Shared 左钩长, 右钩长 As Point3d
    ''' <summary>
    ''' The parsed spec for the running command. SetData and SetData_Q write bar counts into it, so
    ''' its counts persist between picks.
    ''' </summary>
    Public Shared CurrentJJBiao As OddsBet
    ''' <summary>
    ''' Only 画水平筋 recomputes this value. 自由布置 leaves it as the last command set it, or 0.
    ''' </summary>
    Public Shared 接头长 As Integer = 0 '用于筛筋钢筋布置时用于统一样式
    Public Shared 端锚 As String = ""

    <CommandMethod("AddGangJingTooLForm")> Public Sub 显示面板()
        ' Defaults used when no stored size exists or the stored size is out of range.
        Dim W As Integer = 225, H As Integer = 500
        Dim S As String = NewModule.Settings_Default("窗口", "FormW1")
        If S <> "" Then
            Dim W1 As Integer = Val(S)
            ' The bounds are exclusive. A stored "300" gives a width of 300, while "400", "450" or
            ' a non-numeric value (Val gives 0) keeps 225.
            If W1 > 200 And W1 < 400 Then W = W1
        End If
        S = NewModule.Settings_Default("窗口", "FormH1")
        If S <> "" Then
            Dim H1 As Integer = Val(S)
            If H1 > 400 And H1 < 900 Then H = H1
        End If
        ' The first call builds the palette set and its tabs. Later calls only show it again and
        ' resize it.
        If 面板 Is Nothing Then
            面板 = New PaletteSet("钢筋计算工具 *E筋钢筋翻样软件* 版本17.3")

            面板.Visible = True

            面板.Style = PaletteSetStyles.ShowCloseButton
            面板.Dock = DockSides.None
            面板.MinimumSize = New System.Drawing.Size(225, 500)
            面板.Size = New System.Drawing.Size(W, H)
            面板.Add("钢筋工具", New GangJingTooLForm)
            面板.Add("墙计算", New 墙计算面板)
            Dim p As Palette = 面板.Add("平板筋", New 平板窗口)
            面板.Add("基础计算", New 基础构件面板)
            面板.Add("计算", New CtForm)
            面板.Add("修改", New EditSteelLine)
            面板.Add("梁", New LangForm)
            面板.Location = New Point(50, 150)
            ' Applies the size again through the palette's own PaletteSet, after the tabs have
            ' been added.
            p.PaletteSet.Size = New System.Drawing.Size(W, H)
            ' Persists every resize, so the next call to this command restores the size through
            ' the range checks above.
            AddHandler 面板.SizeChanged, AddressOf 面板SizeChanged
        Else
            面板.Visible = True
            ' The location is reset only when both X and Y are negative. A palette that is
            ' off-screen on one axis only stays where it is.
            If 面板.Location.X < 0 Then
                If 面板.Location.Y < 0 Then
                    面板.Location = New Point(50, 150)
                End If
            End If
            面板.Size = New System.Drawing.Size(W, H)
        End If
    End Sub

    Private Sub 面板SizeChanged(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.Windows.PaletteSetSizeEventArgs)
        ' Writes to the same keys 显示面板 reads. Sizes outside the accepted ranges are still stored,
        ' but they are rejected when read back.
        Dim myPaletteSet As PaletteSet = CType(sender, PaletteSet)
        NewModule.Settings_Default("窗口", "FormW1") = myPaletteSet.Size.Width
        NewModule.Settings_Default("窗口", "FormH1") = myPaletteSet.Size.Height

    End Sub

    <CommandMethod("GangJingToolZhiYuBuJing")> Public Shared Sub 自由布置()
        AddLayer("E计算_自由钢筋")
        Dim LR() As Integer, Bf As String
        ' Stops when the spec gives neither a bar count nor a spacing, because no quantity could
        ' be computed.
        CurrentJJBiao = New OddsBet(设置.SpacingSpec) : If CurrentJJBiao.Count1 = 0 And CurrentJJBiao.Rate = 0 Then Exit Sub
        左钩长 = GetDanPot(设置.LeftHook) : 右钩长 = GetDanPot(设置.RightHook)
        Bf = 设置.ProtectiveLayer
        ' Gets the left and right cover offsets, evaluated with the spec's diameter Value1.
        LR = GetV2(Bf, CurrentJJBiao.Value1)
        ' Runs the pick routine until it returns False, which happens on a cancel, a failed drag
        ' or an exception.
        Do
        Loop While DrawFreeRebarWithPicks(LR(0), LR(1))
    End Sub

    ''' <summary>
    ''' Takes an explicit count from the spec and hands it to DrawFreeRebarSimple. Otherwise it also
    ''' asks for a distribution span and derives the count from that span. Returns True to keep the
    ''' caller's loop going.
    ''' </summary>
    Public Shared Function DrawFreeRebarWithPicks(ByVal Lbf As Integer, ByVal Rbf As Integer) As Boolean
        ' A spec with an explicit count needs no span, so the two extra picks are skipped.
        If CurrentJJBiao.Count1 > 0 Then
            Return DrawFreeRebarSimple(Lbf, Rbf)
        End If
        Try
            '自由布筋函数，构建函数时暂定：左右偏移量Lbf，Rbf；画图单图层（"E计算_自由钢筋"）
            Dim Jig As FreeJig
            Dim cor As Object = COM_GetPoint("拾取钢筋端点")
            ' A cancelled pick returns Nothing and ends the command loop.
            If cor Is Nothing Then Return False
            Dim Pt As Point3d = New Point3d(cor(0), cor(1), 0), rel As PromptResult
            ' The jig previews the bar from the picked point using the current hook points. Its
            ' EndPoint becomes the bar's far end.
            Jig = New FreeJig(Pt, 左钩长, 右钩长)
            rel = 文档.Editor.Drag(Jig)
            ' Any other drag result ends the loop.
            If rel.Status = PromptStatus.OK Then
                Pt = Jig.EndPoint
            Else
                Return False
            End If
            Dim MP As Object = COM_GetPoint("拾取布置起点")
            If MP Is Nothing Then Return False
            Dim MP1 As Object = COM_GetPoint(MP, "拾取布置终点")
            If MP1 Is Nothing Then Return False
            ' If Commit is never reached, the transaction is disposed without saving, so nothing
            ' is added to the drawing.
            Using Trans As Transaction = 数据库.TransactionManager.StartTransaction() '启动事务
                Dim BT As BlockTable = Trans.GetObject(数据库.BlockTableId, OpenMode.ForRead)
                Dim BTR As BlockTableRecord = Trans.GetObject(BT(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                Dim L As New X_LineD(cor(0), cor(1), Pt.Coordinate(0), Pt.Coordinate(1))
                Dim L1 As New X_LineD(MP(0), MP(1), MP1(0), MP1(1))
                ' When the bar and the distribution span are parallel, nothing is drawn, but the
                ' function still returns True and the loop asks for the next bar.
                If Not L.isParallel(L1) Then
                    Dim ML() As Double = L.Middle, Ang As Double = L.Angle
                    ' Builds a short line through the bar's midpoint in direction (-sin, cos),
                    ' which is perpendicular to the bar.
                    Dim Lc As New X_LineD(ML(0), ML(1), ML(0) - 10 * Math.Sin(Ang), ML(1) + 10 * Math.Cos(Ang))
                    ' The distribution length is taken between the two points Lc.RecentlyPt gives
                    ' for the span's ends, so the span is measured across the bar.
                    Dim L11 As Double() = Lc.RecentlyPt(MP), L21 As Double() = Lc.RecentlyPt(MP1)
                    Dim La As New X_LineD(L11, L21), MM As Double() = La.Middle
                    Dim L3 As New Line(New Point3d(L.StartX, L.StartY, 0), New Point3d(L.EndX, L.EndY, 0)), CA As Double = L3.Angle
                    ' Both offset vectors run along the bar's direction CA, scaled by the cover
                    ' values.
                    Dim Left As Vector3d = New Vector3d(Lbf * Math.Cos(CA), Lbf * Math.Sin(CA), 0), Right As Vector3d = New Vector3d(Rbf * Math.Cos(CA), Rbf * Math.Sin(CA), 0)
                    ' Moves the start forward by Lbf and the end back by Rbf. A 1000-long
                    ' horizontal bar with 25/25 cover is drawn 950 long.
                    L3.StartPoint += Left
                    L3.EndPoint -= Right
                    L3.SetDatabaseDefaults()
                    L3.Layer = "E计算_自由钢筋"
                    BTR.AppendEntity(L3)
                    ' The XData is attached after AppendEntity, using the shortened length and the
                    ' measured span.
                    SetData(L3, GetDbLineLength(L3), La.Length)
                    Trans.AddNewlyCreatedDBObject(L3, True)
                    Trans.Commit()   ' 提交事务
                End If
            End Using '关闭事务
        Catch
            ' Any exception ends the command loop instead of reaching the user as an error.
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Computes the bar count from the span pL, the spacing Rate and the start step. It builds
    ''' type-11 XData with half the drawn length, adds joint data through 接头计算 and stores it on the
    ''' line.
    ''' </summary>
    Public Shared Sub SetData(ByVal L As Line, ByVal LL As Double, ByVal pL As Double)
        Dim Ho As String = Expression.RaiseNO(设置.Number)
        Grid.SelectedObject = 设置
        CurrentJJBiao.Count1 = GetQuantity(pL, CurrentJJBiao.Rate, 设置.StartStepDistance)
        Dim H As Point3d = New Point3d(设置.TextHeight, 设置.TextHeight, 设置.TextHeight)
        Dim RB As ResultBuffer = SetNewXData(11, CurrentJJBiao.Text4, Ho, CurrentJJBiao.Text3, 左钩长, 右钩长, LL / 2, H)
        Dim HL As Integer = HookLen(左钩长, CurrentJJBiao.Value1), HR As Integer = HookLen(右钩长, CurrentJJBiao.Value1)
        接头计算(RB, CurrentJJBiao.Value1, 设置.原材长度, HL, HR, LL, 设置.接头类型, 接头长)
        L.XData = RB
        ' Resets the count so that the Count1 > 0 test in DrawFreeRebarWithPicks keeps taking the
        ' span path for the next bar. Without this reset, the next bar would skip the span picks.
        CurrentJJBiao.Count1 = 0
    End Sub

    ''' <summary>
    ''' Writes the caller's spec text JJ with an empty Text3, but still reads the diameter from
    ''' CurrentJJBiao, which therefore has to be set first.
    ''' </summary>
    Public Shared Sub SetData3(ByVal L As Line, ByVal LL As Double, ByVal JJ As String)
        Dim Ho As String = Expression.RaiseNO(设置.Number)
        Grid.SelectedObject = 设置
        Dim H As Point3d = New Point3d(设置.TextHeight, 设置.TextHeight, 设置.TextHeight)
        Dim RB As ResultBuffer = SetNewXData(11, JJ, Ho, "", 左钩长, 右钩长, LL / 2, H)
        Dim HL As Integer = HookLen(左钩长, CurrentJJBiao.Value1), HR As Integer = HookLen(右钩长, CurrentJJBiao.Value1)
        接头计算(RB, CurrentJJBiao.Value1, 设置.原材长度, HL, HR, LL, 设置.接头类型, 接头长)
        L.XData = RB
    End Sub

    ''' <summary>
    ''' Splits S into up to two whitespace-separated tokens. "25 30" gives left 25 and right 30. A
    ''' single token is used for both sides, and an empty or blank string gives {0, 0}.
    ''' </summary>
    Public Shared Function GetV2(ByVal S As String, ByVal d As Integer) As Integer()
        Dim Lbf As String = "", Rbf As String = ""
        If Regex.IsMatch(S, "\S+") Then
            Lbf = Regex.Match(S, "\S+").Value
            Dim B As New Regex("\S+")
            ' Removes only the first token, so the next match finds the second one.
            S = B.Replace(S, "", 1)
            If Regex.IsMatch(S, "\S+") Then
                Rbf = Regex.Match(S, "\S+").Value
            Else
                Rbf = Lbf
            End If
        End If
        If Lbf = "" And Rbf = "" Then Return {0, 0}
        Deformation(Lbf)
        Deformation(Rbf)
        ' Evaluates the tokens with the diameter d passed for both "d" and "D".
        If Lbf <> "" Then Lbf = Eval(Lbf, "d", d, "D", d)
        If Lbf <> "" Then Rbf = Eval(Rbf, "d", d, "D", d)
        ' Val reads the leading numeric part, so an unevaluable remainder yields 0.
        Return {Val(Lbf), Val(Rbf)}
    End Function

    ''' <summary>
    ''' Used when the spec already has a count: it needs only the bar's two ends. The cover, layer
    ''' and return value follow the same rules as DrawFreeRebarWithPicks.
    ''' </summary>
    Public Shared Function DrawFreeRebarSimple(ByVal Lbf As Integer, ByVal Rbf As Integer) As Boolean
        Try
            '自由布筋函数，构建函数时暂定：左右偏移量Lbf，Rbf；画图单图层（"E计算_自由钢筋"）
            Dim Jig As FreeJig
            Dim cor As Object = COM_GetPoint("拾取钢筋端点")
            If cor Is Nothing Then Return False
            Dim MP As Point3d = New Point3d(cor(0), cor(1), 0), Pt As Point3d, rel As PromptResult
            Jig = New FreeJig(MP, 左钩长, 右钩长)
            rel = 文档.Editor.Drag(Jig)
            If rel.Status = PromptStatus.OK Then
                Pt = Jig.EndPoint
            Else
                Return False
            End If

            Using Trans As Transaction = 数据库.TransactionManager.StartTransaction() '启动事务
                Dim BT As BlockTable = Trans.GetObject(数据库.BlockTableId, OpenMode.ForRead)
                Dim BTR As BlockTableRecord = Trans.GetObject(BT(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                Dim L3 As New Line(New Point3d(cor(0), cor(1), 0), New Point3d(Pt.Coordinate(0), Pt.Coordinate(1), 0))
                Dim CA As Double = L3.Angle
                Dim Left As Vector3d = New Vector3d(Lbf * Math.Cos(CA), Lbf * Math.Sin(CA), 0), Right As Vector3d = New Vector3d(Rbf * Math.Cos(CA), Rbf * Math.Sin(CA), 0)
                L3.StartPoint += Left
                L3.EndPoint -= Right
                L3.SetDatabaseDefaults()
                L3.Layer = "E计算_自由钢筋"
                BTR.AppendEntity(L3)
                ' SetData2 keeps the spec's explicit count instead of computing one from a span.
                SetData2(L3, GetDbLineLength(L3))
                Trans.AddNewlyCreatedDBObject(L3, True)
                Trans.Commit()   ' 提交事务
            End Using '关闭事务
        Catch
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Works like SetData without recomputing or resetting Count1, so the count from the spec is
    ''' written unchanged.
    ''' </summary>
    Public Shared Sub SetData2(ByVal L As Line, ByVal LL As Double)
        Dim Ho As String = Expression.RaiseNO(设置.Number)
        Grid.SelectedObject = 设置
        Dim H As Point3d = New Point3d(设置.TextHeight, 设置.TextHeight, 设置.TextHeight)
        Dim RB As ResultBuffer = SetNewXData(11, CurrentJJBiao.Text4, Ho, CurrentJJBiao.Text3, 左钩长, 右钩长, LL / 2, H)
        Dim HL As Integer = HookLen(左钩长, CurrentJJBiao.Value1), HR As Integer = HookLen(右钩长, CurrentJJBiao.Value1)
        接头计算(RB, CurrentJJBiao.Value1, 设置.原材长度, HL, HR, LL, 设置.接头类型, 接头长)
        L.XData = RB
    End Sub

    ''' <summary>
    ''' Collects rows from the selected rebar entities. Rows from Line, Text and Polyline entities
    ''' are grouped by component number in ListVData, and MText rows go to ArrVData. Both sets are
    ''' sorted, merged into Cm and written out, followed by a beep.
    ''' </summary>
    <CommandMethod("GangJingTooLFormToolB")> Public Sub 选择要导出的钢筋()
        Dim ListVData As New Dictionary(Of String, List(Of Object))
        Dim ArrVData As New List(Of Object())
        Dim S As String = "{0}|{1}|{2}|{3}|{4}"
        Using Trans As Transaction = 数据库.TransactionManager.StartTransaction
            ' The filter accepts LINE, TEXT, LWPOLYLINE or MTEXT, and only when the entity carries
            ' fenvilix XData.
            Dim TVs(6) As TypedValue
            TVs.SetValue(New TypedValue(DxfCode.Operator, "<or"), 0)
            TVs.SetValue(New TypedValue(DxfCode.Start, "LINE"), 1)
            TVs.SetValue(New TypedValue(DxfCode.Start, "TEXT"), 2)
            TVs.SetValue(New TypedValue(DxfCode.Start, "LWPOLYLINE"), 3)
            TVs.SetValue(New TypedValue(DxfCode.Start, "MTEXT"), 4)
            TVs.SetValue(New TypedValue(DxfCode.Operator, "or>"), 5)
            TVs.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "fenvilix"), 6)
            Dim SelF As New SelectionFilter(TVs)
            Dim Res As PromptSelectionResult = 文档.Editor.GetSelection(SelF)
            If Res.Status = PromptStatus.OK Then
                Dim SS As SelectionSet = Res.Value
                For Each SO As SelectedObject In SS
                    If IsDBNull(SO) Then Continue For
                    Dim Ent As Entity = Trans.GetObject(SO.ObjectId, OpenMode.ForRead)
                    If IsDBNull(Ent) Then Continue For
                    ' Element 0 of this buffer is the application name, so XD(1) is the first data
                    ' value and selects the branch below.
                    Dim XD As ResultBuffer = Ent.GetXDataForApplication("fenvilix")
                    If TypeOf Ent Is Line And XD(1).Value = 3 Then
                        Dim Line1 As Line = Ent : Dim L1List As New List(Of Object)
                        Dim Len As Integer = XD(2).Value, JJ As String = XD(3).Value, Fha As String = GetValue(JJ, "号")
                        ' SL1 (|X| of the stored point) and the stored Len feed the quantity. |Y|
                        ' and |Z| give the two end lengths.
                        Dim JJB As New OddsBet(JJ), root As Point3d = XD(4).Value, SL1 As Integer = Math.Abs(root.X), QSL As Integer = GetQuantity(SL1, JJB.Rate, Len), SL2 As Integer = Math.Abs(root.Y), SL3 As Integer = Math.Abs(root.Z)
                        ' A non-Nothing result means the bar is split by joints, and each listed
                        ' segment is written out on its own.
                        Dim JC As List(Of Integer) = GetJtouS(XD(3).Value)
                        If JC IsNot Nothing Then
                            Dim JTL As Integer = Val(GetValue(XD(3).Value, "JC")), LL As Long = GetDbLineLength(Line1), SLL As Long = LL, T1 As String = "", T2 As String = "", T3 As String = If(JTL > 0, "搭", "套")
                            For I As Integer = 0 To JC.Count - 1
                                T1 &= JC(I) & ";" : T2 &= T3 & If(I < JC.Count - 1, ",", "")
                                ' Each joint segment, minus the lap, is taken from the remainder.
                                ' A 20000 line with segments 9000 and 9000 and a lap of 500 leaves
                                ' 3000, giving T1 "9000;9000;3000" and T2 "搭,搭".
                                LL -= JC(I) - JTL
                            Next
                            T1 &= LL
                            JJ = SL2 & "+" & T1 & "+" & SL3 & "+" & T2 & "+" & If(JTL > 0, "搭" & JTL, "") & " 总长:" & SLL
                            Dim POS As String = "00"
                            ' Two flags record which end lengths are nonzero: "11" for both, "10"
                            ' or "01" for one, and "00" for neither.
                            If SL2 <> 0 And SL3 <> 0 Then
                                POS = "11"
                            ElseIf SL2 <> 0 And SL3 = 0 Then
                                POS = "10"
                            ElseIf SL2 = 0 And SL3 <> 0 Then
                                POS = "01"
                            End If
                            L1List.Add({String.Format(S, 0, JJB.Kind1 & JJB.Value1, POS, JJ, JJB.Text3), QSL})
                        Else
                            ' Joins the nonzero end lengths and the line length with ";". For
                            ' example, 0 and 150 give "3000;150".
                            Dim Nl As String = If(SL2 > 0, SL2 & ";", "") & CInt(GetDbLineLength(Line1)) & If(SL3 > 0, ";" & SL3, "")
                            Dim fs As String = "10000"
                            ' The shape code depends on which end lengths are nonzero and, when
                            ' both are, on whether Y and Z share a sign.
                            If SL2 > 0 And SL3 > 0 Then
                                If root.Y < 0 And root.Z < 0 Or root.Y > 0 And root.Z > 0 Then
                                    fs = "30101"
                                Else
                                    fs = "30102"
                                End If
                            ElseIf SL2 > 0 And SL3 = 0 Then
                                fs = "20100"
                            ElseIf SL2 = 0 And SL3 > 0 Then
                                fs = "20001"
                            End If
                            L1List.Add({String.Format(S, 0, JJB.Kind1 & JJB.Value1, fs, Nl, JJB.Text3), QSL})
                        End If

                        ' Rows with the same 号 value from different entities are merged under one
                        ' key.
                        If ListVData.ContainsKey(Fha) Then
                            ListVData(Fha).AddRange(L1List)
                        Else
                            ListVData.Add(Fha, L1List)
                        End If
                    ElseIf TypeOf Ent Is Line And XD(1).Value = 5 Then
                        Dim Line1 As Line = Ent : Dim L1List As New List(Of Object)
                        Dim JJ As String = XD(3).Value, Fha As String = GetValue(JJ, "号")
                        Dim JJB As New OddsBet(JJ), root As Point3d = XD(4).Value, SL2 As Integer = Math.Abs(root.Y), SL3 As Integer = Math.Abs(root.Z)
                        Dim JC As List(Of Integer) = GetJtouS(XD(3).Value)
                        If JC IsNot Nothing Then
                            Dim JTL As Integer = Val(GetValue(XD(3).Value, "JC"))
                            Dim LL As Long = GetDbLineLength(Line1), SLL As Long = LL, T1 As String = "", T2 As String = "", T3 As String = If(JTL > 0, "搭", "套")
                            For I As Integer = 0 To JC.Count - 1
                                T1 &= JC(I) & ";" : T2 &= T3 & If(I < JC.Count - 1, ",", "")
                                LL -= JC(I) - JTL
                            Next
                            T1 &= LL
                            JJ = SL2 & "+" & T1 & "+" & SL3 & "+" & T2 & "+" & If(JTL > 0, "搭" & JTL, "") & " 总长" & SLL
                            Dim POS As String = "00"
                            If SL2 <> 0 And SL3 <> 0 Then
                                POS = "11"
                            ElseIf SL2 <> 0 And SL3 = 0 Then
                                POS = "10"
                            ElseIf SL2 = 0 And SL3 <> 0 Then
                                POS = "01"
                            End If
                            L1List.Add({String.Format(S, 0, JJB.Kind1 & JJB.Value1, POS, JJ, ""), JJB.Count1})
                            If JJB.Value2 > 0 Then
                                L1List.Add({String.Format(S, 0, JJB.Kind2 & JJB.Value2, POS, JJ, ""), JJB.Count2})
                            End If
                        Else
                            Dim Nl As String = If(SL2 > 0, SL2 & ";", "") & CInt(GetDbLineLength(Line1)) & If(SL3 > 0, ";" & SL3, "")
                            Dim fs As String = "10000"
                            If SL2 > 0 And SL3 > 0 Then
                                If root.Y < 0 And root.Z < 0 Or root.Y > 0 And root.Z > 0 Then
                                    fs = "30101"
                                Else
                                    fs = "30102"
                                End If
                            ElseIf SL2 > 0 And SL3 = 0 Then
                                fs = "20100"
                            ElseIf SL2 = 0 And SL3 > 0 Then
                                fs = "20001"
                            End If
                            L1List.Add({String.Format(S, 0, JJB.Kind1 & JJB.Value1, fs, Nl, ""), JJB.Count1})
                            If JJB.Value2 > 0 Then
                                L1List.Add({String.Format(S, 0, JJB.Kind2 & JJB.Value2, fs, Nl, ""), JJB.Count2})
                            End If
                        End If
                        If ListVData.ContainsKey(Fha) Then
                            ListVData(Fha).AddRange(L1List)
                        Else
                            ListVData.Add(Fha, L1List)
                        End If
                    ElseIf TypeOf Ent Is Line And XD(1).Value = 6 Then
                        ' These tags are handed to other classes that add their own rows to
                        ' ListVData.
                        Dim Line As Line = Ent
                        基础构件.GetData(Line, ListVData)
                    ElseIf TypeOf Ent Is Line And XD(1).Value = 11 Then
                        Dim Line As Line = Ent
                        CalSteelLine.GetData(Line, ListVData)
                    ElseIf TypeOf Ent Is Line And XD(1).Value = 12 Then
                        Dim Line As Line = Ent
                        GUClass.GetData(Line, ListVData)
                    ElseIf TypeOf Ent Is DBText And XD(1).Value = 12 Then
                        Dim Line As DBText = Ent
                        DrawaSteelText.GJFdata(Line, ListVData)
                    ElseIf TypeOf Ent Is MText And XD(1).Value = 13 Then
                        Dim Line As MText = Ent
                        ' MText rows go into the separate ArrVData list, which is sorted and
                        ' merged on its own below.
                        EMtext.GJFdata(Line, ArrVData)
                    ElseIf TypeOf Ent Is Polyline And XD(1).Value = 11 Then
                        Dim Line As Polyline = Ent
                        CalSpecialLine.GetData(Line, ListVData)
                    ElseIf TypeOf Ent Is Polyline And XD(1).Value = 4 Then
                        Dim Line As Polyline = Ent
                        Dim L3List As New List(Of Object)
                        ' Each bar takes two vertices, so QSL is half the vertex count, rounded by
                        ' CInt.
                        Dim Len As Integer = XD(2).Value, JJ As String = XD(3).Value, Fha As String = GetValue(JJ, "号"), JJB As New OddsBet(JJ), root As Point3d = XD(4).Value, SL2 As Integer = Math.Abs(root.Y), SL3 As Integer = Math.Abs(root.Z), Vn As Integer = Line.NumberOfVertices, QSL As Integer = CInt(Vn / 2)
                        Dim FullL As String = "", LS As Integer = 0
                        Dim L1 As X_LineD, LLsp As String
                        If Vn > 1 Then
                            L1 = New X_LineD(Line.GetPoint3dAt(0), Line.GetPoint3dAt(1))
                            LS = L1.Length
                            FullL = LS
                        End If
                        LLsp = ""
                        ' At least two bars are needed before the first and last lengths are
                        ' compared, which also keeps QSL - 1 above zero.
                        If Vn > 3 Then
                            Dim L2 As X_LineD = New X_LineD(Line.GetPoint3dAt(Vn - 1), Line.GetPoint3dAt(Vn - 2))
                            Dim L0 As Integer = L2.Length
                            ' Only a difference over 50 counts as a varying length. Eight vertices
                            ' with lengths 3000 and 2400 give "3000~2400" and a step of 600/3 =
                            ' 200.
                            If Math.Abs(LS - L0) > 50 Then FullL &= "~" & L0 : LLsp = " 变量" & CInt(Math.Abs(LS - L0) / (QSL - 1))
                        End If

                        JJ = If(SL2 > 0, SL2 & ";", "") & FullL & If(SL3 > 0, ";" & SL3, "")
                        Dim fs As String = "10000"
                        If SL2 > 0 And SL3 > 0 Then
                            If root.Y < 0 And root.Z < 0 Or root.Y > 0 And root.Z > 0 Then
                                fs = "30101"
                            Else
                                fs = "30102"
                            End If
                        ElseIf SL2 > 0 And SL3 = 0 Then
                            fs = "20100"
                        ElseIf SL2 = 0 And SL3 > 0 Then
                            fs = "20001"
                        End If
                        L3List.Add({String.Format(S, 0, JJB.Kind1 & JJB.Value1, fs, JJ, JJB.Text3 & LLsp), QSL})
                        If ListVData.ContainsKey(Fha) Then
                            ListVData(Fha).AddRange(L3List)
                        Else
                            ListVData.Add(Fha, L3List)
                        End If
                    End If
                Next
                ' Commit runs only when the selection succeeded. Otherwise the read-only
                ' transaction is disposed.
                Trans.Commit()
            End If
        End Using
        Dim Cm As New ArrayList
        If ListVData.Count > 0 Then
            ' Turns each dictionary entry into a {key, rows} pair, so the 构件号排序 comparer can order
            ' the groups.
            Dim n As Integer = ListVData.Count - 1, TLD As New List(Of Object)
            For I As Integer = 0 To n
                TLD.Add({ListVData.Keys(I), ListVData.Values(I)})
            Next
            Dim TA = TLD.OrderByDescending(Function(Tl As Object) Tl, New 构件号排序)
            For Each V As Object In TA
                ' Each sorted group is expanded into Cm by Tomato.GetComponent.
                Tomato.GetComponent(V, Cm, True)
            Next
        End If
        If ArrVData.Count > 0 Then
            Dim TA = ArrVData.OrderByDescending(Function(Tl As Object()) CObj(Tl), New 构件号排序)
            For I As Integer = 0 To TA.Count - 1
                ' Only element 1 of each MText entry, its rows, goes into the output.
                Cm.AddRange(TA(I)(1))
            Next
        End If
        ' Nothing is written when no rows were found, but the beep still sounds.
        If Cm.Count > 0 Then WriteArrayList(Cm)
        Beep()
    End Sub

    <CommandMethod("QiangBuZiSuiPing")> Public Shared Sub 画水平筋()
        Dim XJJData As OddsBet, Bf As String
        AddLayer("E计算_墙水平筋")
        ' Like 自由布置, exits when the spec gives neither a count nor a spacing. It also checks the
        ' joint length before anything is drawn.
        XJJData = New OddsBet(设置.SpacingSpec) : CurrentJJBiao = XJJData : If CurrentJJBiao.Count1 = 0 And CurrentJJBiao.Rate = 0 Then Exit Sub
        If Not 接头长度检查(设置.接头长度, 设置.接头类型) Then Exit Sub
        接头长 = 0
        ' A joint length is evaluated only for the lap type or for types above 3. Otherwise it
        ' stays 0.
        If 设置.接头类型 = 接头类型.搭接 Or 设置.接头类型 > 3 Then
            接头长 = Val(Eval(设置.接头长度, "d", XJJData.Value1, "D", XJJData.Value1))
        End If
        左钩长 = GetDanPot(设置.LeftHook) : 右钩长 = GetDanPot(设置.RightHook)
        Bf = 设置.ProtectiveLayer

        Dim LR() As Integer = GetV2(Bf, CurrentJJBiao.Value1)
        ' Only the first cover value is passed, and it trims both ends of each wall bar.
        Do While BuZiSuiPing(LR(0))
        Loop
    End Sub

    ''' <summary>
    ''' 布平面网格的函数
    ''' </summary>
    Private Shared Function BuZiSuiPing(ByVal Bf As Integer) As Boolean
        ' From two picks, draws two bars 500 each side of the picked line. A middle bar is added
        ' only when RowCount is 3. Returns False on a cancel or an exception, which ends the loop.
        Try
            Dim cor As Object = COM_GetPoint("拾取钢筋端点")
            If cor Is Nothing Then Return False
            Dim Mc As Object = COM_GetPoint(cor, "拾取布置起点")
            If Mc Is Nothing Then Return False
            Using Trans As Transaction = 数据库.TransactionManager.StartTransaction() '启动事务
                Dim BT As BlockTable = Trans.GetObject(数据库.BlockTableId, OpenMode.ForRead)
                Dim BTR As BlockTableRecord = Trans.GetObject(BT(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                Dim L As New X_LineD(cor(0), cor(1), Mc(0), Mc(1))

                ' X and Y are the cover projected on the picked direction. They shorten the picked
                ' line by Bf at each end.
                Dim Ang As Double = L.Angle, S As Double = Math.Sin(Ang), C As Double = Math.Cos(Ang), X As Double = Bf * C, Y As Double = Bf * S
                L.StartX += X : L.StartY += Y
                L.EndX -= X
                L.EndY -= Y

                ' Fixed perpendicular offset of 500. A horizontal pick places the two bars at y +
                ' 500 and y - 500.
                Dim MW As Double = 500, MWY As Double = MW * S, MWX As Double = MW * C

                Dim L1 As New X_LineD(L.StartX - MWY, L.StartY + MWX, L.EndX - MWY, L.EndY + MWX)
                Dim L2 As New X_LineD(L.StartX + MWY, L.StartY - MWX, L.EndX + MWY, L.EndY - MWX)

                Dim L3 As New Line(New Point3d(L1.StartX, L1.StartY, 0), New Point3d(L1.EndX, L1.EndY, 0))
                Dim L4 As New Line(New Point3d(L2.StartX, L2.StartY, 0), New Point3d(L2.EndX, L2.EndY, 0))
                Dim L5 As New Line(New Point3d(L.StartX, L.StartY, 0), New Point3d(L.EndX, L.EndY, 0))
                L3.SetDatabaseDefaults()
                L4.SetDatabaseDefaults()

                L3.Layer = "E计算_墙水平筋"
                L4.Layer = "E计算_墙水平筋"
                BTR.AppendEntity(L3)
                BTR.AppendEntity(L4)
                Dim Ho As String = Expression.RaiseNO(设置.Number)

                ' Picks made right to left, or downward on a vertical line, swap which offset bar
                ' gets the text height, so the label does not follow pick order.
                If L.StartPoint.X > L.EndPoint.X OrElse (L.StartPoint.X = L.EndPoint.X And L.StartPoint.Y > L.EndPoint.Y) Then
                    SetData_Q(L4, 设置.TextHeight, Ho)
                    SetData_Q(L3, 0, Ho, -1)
                Else
                    SetData_Q(L3, 设置.TextHeight, Ho)
                    SetData_Q(L4, 0, Ho, -1)
                End If
                Trans.AddNewlyCreatedDBObject(L3, True)
                Trans.AddNewlyCreatedDBObject(L4, True)
                ' L5 is added only for three rows. Otherwise it is disposed, since it never
                ' entered the database.
                If 设置.RowCount = 3 Then
                    L5.SetDatabaseDefaults()
                    L5.Layer = "E计算_墙水平筋"
                    SetData_Q(L5, 0, Ho, 0)
                    BTR.AppendEntity(L5)
                    Trans.AddNewlyCreatedDBObject(L5, True)
                Else
                    L5.Dispose()
                End If

                Trans.Commit()   ' 提交事务
            End Using '关闭事务
        Catch
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Builds type-11 XData for a wall bar. F sets the hook direction: 1 for the labeled bar, -1
    ''' for the opposite bar and 0 for the middle bar, which then has zero hooks.
    ''' </summary>
    Public Shared Sub SetData_Q(ByVal L As Line, ByVal H As Integer, ByVal Ho As String, Optional ByVal F As Integer = 1)
        Grid.SelectedObject = 设置
        Dim XJJc As OddsBet = CurrentJJBiao
        ' The count is computed only while Count1 is 0. After the first bar sets it, later bars
        ' and later picks in the same command reuse it.
        If CurrentJJBiao.Count1 = 0 Then
            ' The quantity comes from the wall height instead of a picked span.
            Dim QSL As Integer = GetQuantity(设置.WallHeight, CurrentJJBiao.Rate, 设置.StartStepDistance)
            If CurrentJJBiao.Value2 > 0 Then
                ' With two diameters the count is split. Integer conversion rounds half to even,
                ' so a QSL of 5 gives 2 and 3, and a QSL of 7 gives 4 and 3.
                XJJc.Count1 = QSL / 2
                XJJc.Count2 = QSL - XJJc.Count1
            Else
                XJJc.Count1 = QSL
            End If
        End If
        ' A zero H keeps the configured text height in X only, while Y and Z stay 0.
        Dim H1 As Point3d = New Point3d(If(H = 0, 设置.TextHeight, H), H, H)
        ' Both hooks are 15 times the diameter. A diameter of 12 gives 180, stored as Y with the
        ' sign of F.
        Dim HK1 As New Point3d(0, CInt(15 * CurrentJJBiao.Value1) * F, 0), HK2 As New Point3d(0, CInt(15 * CurrentJJBiao.Value1) * F, 0)
        Dim RB As ResultBuffer = SetNewXData(11, XJJc.Text4, Ho, CurrentJJBiao.Text3, HK1, HK2, GetDbLineLength(L) / 2, H1)
        Dim HL As Integer = HookLen(HK1, CurrentJJBiao.Value1), HR As Integer = HookLen(HK2, CurrentJJBiao.Value1)
        接头计算(RB, CurrentJJBiao.Value1, 设置.原材长度, HL, HR, GetDbLineLength(L), 设置.接头类型, 接头长)
        L.XData = RB
    End Sub

End Class
