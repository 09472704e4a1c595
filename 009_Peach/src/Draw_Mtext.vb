''' <summary>
''' Holds one annotation label: a shape code, a main text, a list of number strings and an optional
''' remark. It lays that label out in three ways. Draw renders it on screen through a WorldDraw,
''' Explode builds matching database entities into a caller's collection, and GJFdata turns it into
''' a row of table strings. Draw and Explode repeat the same coordinate table, so a change to one
''' layout must be made in both. Every offset is measured from (X, Y) toward the right and downward,
''' then multiplied by the scale Z.
''' </summary>
Public Structure Draw_Mtext
    Public Code As String '编号 TZ LW
    Public MainText As String '图号A
    ''' <summary>
    ''' Labels are read by position. Index 0 goes on the left or alone, index 1 goes in the middle,
    ''' and index 2 goes on the right. The Z, BZ, G and L layouts and LADD's fallback index NUM(0)
    ''' directly, so NUM needs at least one item for them.
    ''' </summary>
    Public NUM As List(Of String) '图号B
    Public Remark As String '备注
    Sub New(ByVal nID As String, ByVal nTp As String, ByVal nNum As List(Of String), ByVal nBz As String)
        Code = nID
        MainText = nTp
        NUM = nNum
        Remark = nBz
    End Sub
    '批量绘制文字--屏幕显示
    Public Shared Sub DrawText(ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw, ByVal txt As String, ByVal H As Double, ByVal X As Double, ByVal Y As Double, Optional ByVal An As Integer = 0)
        ' A fresh TextStyle is built on each call, so size and fonts come only from the arguments.
        ' An = 0 leaves X as the left end of the text. An = 1 centres the text on X, and any
        ' larger An makes X the right end.
        Dim tstyle As New Autodesk.AutoCAD.GraphicsInterface.TextStyle
        tstyle.TextSize = H
        tstyle.FileName = "tssdeng.shx"
        tstyle.BigFontFileName = "GBCBIG.shx"
        ' The shift uses the measured width of the rendered string. For example, with a width of
        ' 600 and X = 1000, An = 1 starts the text at 700 and An = 2 starts it at 400.
        If An > 0 Then
            Dim er As Autodesk.AutoCAD.DatabaseServices.Extents2d = tstyle.ExtentsBox(txt, False, False, wd)
            Dim NR As Autodesk.AutoCAD.Geometry.Vector2d = er.MaxPoint - er.MinPoint
            If An = 1 Then
                X -= NR.X / 2
            Else
                X -= NR.X
            End If
        End If
        ' The normal is +Z and the direction is +X, so the text lies flat in the XY plane and
        ' reads left to right at elevation 0.
        wd.Geometry.Text(New Autodesk.AutoCAD.Geometry.Point3d(X, Y, 0), New Autodesk.AutoCAD.Geometry.Vector3d(0, 0, 1), New Autodesk.AutoCAD.Geometry.Vector3d(1, 0, 0), txt, False, tstyle)
        ' The style is only needed while the text is drawn, so it is released straight after the
        ' Text call.
        tstyle.Dispose()
    End Sub

    '绘制文字
    Public Sub Draw(ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw, ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        ' With no remark, the single main text sits at Y-425·Z. With a remark, the main text moves
        ' up to Y-300·Z and the remark goes below it at Y-550·Z in smaller text. Both texts are
        ' right-aligned at X+900·Z, so they end left of the shape that starts at X+1700·Z.
        If Remark = "" Then
            DrawText(wd, MainText, 250 * Z, X + 900 * Z, Y - 425 * Z, 2)
        Else
            DrawText(wd, MainText, 250 * Z, X + 900 * Z, Y - 300 * Z, 2)
            DrawText(wd, Remark, 200 * Z, X + 900 * Z, Y - 550 * Z, 2)
        End If
        ' The polyline is only a vertex holder passed to WorldDraw. It is never added to a
        ' database, so Draw disposes it itself at the end.
        Dim pls As New Autodesk.AutoCAD.DatabaseServices.Polyline
        Dim YH, HW, W1, W2, L As Double
        HW = 20 * Z
        YH = 200 * Z '数字高度
        ' W1 and W2 are the left and right ends of every bar. L is their midpoint, (1700+3420)/2 =
        ' 2560, so centred labels sit over the middle of the bar. For example, with X = 0 and Z =
        ' 1 the bar runs from 1700 to 3420 and L = 2560.
        W1 = X + 1700 * Z
        W2 = X + 3420 * Z
        L = X + 2560 * Z
        ' A Code that matches no Case draws only the main text and remark. The codes are compared
        ' exactly, so letter case matters.
        Select Case Code
            ' The last argument of Polyline is the number of segments to draw, always one less
            ' than the vertex count. Here the two vertices give 1 segment.
            Case "TZ", "Z"
                pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 200 * Z), 0, HW, HW)
                pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 200 * Z), 0, HW, HW)
                wd.Geometry.Polyline(pls, 0, 1)
                DrawText(wd, NUM(0), YH, L, Y - 450 * Z, 1)
            ' An empty Code is handled like BZ. The bar drops to Y-400·Z and the number moves
            ' above it at Y-350·Z, which is the mirror of the TZ layout.
            Case "BZ", ""
                pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 400 * Z), 0, HW, HW)
                pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 400 * Z), 0, HW, HW)
                wd.Geometry.Polyline(pls, 0, 1)
                DrawText(wd, NUM(0), YH, L, Y - 350 * Z, 1)
            ' Vertices go from the bottom of the left leg, up to the top bar, across, and down the
            ' right leg. That gives an inverted U whose bar is at Y-150·Z.
            Case "TW", "W"
                ' With fewer than two numbers this layout draws neither the outline nor any
                ' number, only the texts placed earlier.
                If NUM.Count > 1 Then
                    pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 450 * Z), 0, HW, HW)
                    pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 150 * Z), 0, HW, HW)
                    pls.AddVertexAt(2, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 150 * Z), 0, HW, HW)
                    pls.AddVertexAt(3, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 450 * Z), 0, HW, HW)
                    wd.Geometry.Polyline(pls, 0, 3)
                    ' The leg labels sit 73·Z outside the bar ends. The left one is right-aligned
                    ' at X+1627·Z and the right one is left-aligned at X+3493·Z, so neither runs
                    ' into the legs.
                    DrawText(wd, NUM(0), YH, X + 1627 * Z, Y - 400 * Z, 2)
                    DrawText(wd, NUM(1), YH, L, Y - 400 * Z, 1)
                    ' When only two numbers are given, the right leg repeats NUM(0), so both legs
                    ' show the same value.
                    If NUM.Count > 2 Then
                        DrawText(wd, NUM(2), YH, X + 3493 * Z, Y - 400 * Z, 0)
                    Else
                        DrawText(wd, NUM(0), YH, X + 3493 * Z, Y - 400 * Z, 0)
                    End If
                End If
            ' This is the same outline as TW with the vertex heights swapped. The bar is at
            ' Y-450·Z and the legs rise to Y-150·Z, which gives an upright U.
            Case "BW"
                If NUM.Count > 1 Then
                    pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 150 * Z), 0, HW, HW)
                    pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 450 * Z), 0, HW, HW)
                    pls.AddVertexAt(2, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 450 * Z), 0, HW, HW)
                    pls.AddVertexAt(3, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 150 * Z), 0, HW, HW)
                    wd.Geometry.Polyline(pls, 0, 3)
                    DrawText(wd, NUM(0), YH, X + 1627 * Z, Y - 400 * Z, 2)
                    DrawText(wd, NUM(1), YH, L, Y - 400 * Z, 1)
                    If NUM.Count > 2 Then
                        DrawText(wd, NUM(2), YH, X + 3493 * Z, Y - 400 * Z, 0)
                    Else
                        DrawText(wd, NUM(0), YH, X + 3493 * Z, Y - 400 * Z, 0)
                    End If
                End If
            ' Only the left leg and top bar are drawn, with 3 vertices and 2 segments. NUM(0)
            ' labels the leg and NUM(1) labels the bar, and there is no third label.
            Case "TLW", "LW"
                If NUM.Count > 1 Then
                    pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 450 * Z), 0, HW, HW)
                    pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 150 * Z), 0, HW, HW)
                    pls.AddVertexAt(2, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 150 * Z), 0, HW, HW)
                    wd.Geometry.Polyline(pls, 0, 2)
                    DrawText(wd, NUM(0), YH, X + 1627 * Z, Y - 400 * Z, 2)
                    DrawText(wd, NUM(1), YH, L, Y - 400 * Z, 1)
                End If
            ' This is the LW outline flipped: the left leg goes down to a bottom bar at Y-450·Z.
            Case "BLW"
                If NUM.Count > 1 Then
                    pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 150 * Z), 0, HW, HW)
                    pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 450 * Z), 0, HW, HW)
                    pls.AddVertexAt(2, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 450 * Z), 0, HW, HW)
                    wd.Geometry.Polyline(pls, 0, 2)
                    DrawText(wd, NUM(0), YH, X + 1627 * Z, Y - 400 * Z, 2)
                    DrawText(wd, NUM(1), YH, L, Y - 400 * Z, 1)
                End If
            ' This is the mirror of LW: a top bar runs into a right leg. The bar label NUM(0) is
            ' centred, and the leg label NUM(1) sits right of W2.
            Case "TRW", "RW"
                If NUM.Count > 1 Then
                    pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 150 * Z), 0, HW, HW)
                    pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 150 * Z), 0, HW, HW)
                    pls.AddVertexAt(2, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 450 * Z), 0, HW, HW)
                    wd.Geometry.Polyline(pls, 0, 2)
                    DrawText(wd, NUM(0), YH, L, Y - 400 * Z, 1)
                    DrawText(wd, NUM(1), YH, X + 3493 * Z, Y - 400 * Z, 0)
                End If
            ' The bottom bar runs into a right leg that rises to Y-150·Z. The labels are placed as
            ' for TRW.
            Case "BRW"
                If NUM.Count > 1 Then
                    pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 450 * Z), 0, HW, HW)
                    pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 450 * Z), 0, HW, HW)
                    pls.AddVertexAt(2, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 150 * Z), 0, HW, HW)
                    wd.Geometry.Polyline(pls, 0, 2)
                    DrawText(wd, NUM(0), YH, L, Y - 400 * Z, 1)
                    DrawText(wd, NUM(1), YH, X + 3493 * Z, Y - 400 * Z, 0)
                End If
            ' No outline is drawn, only a single centred text. With NUM = {"12", "300"} it reads
            ' "12x300", and with one value, for example {"12"}, the value is repeated as "12x12".
            Case "G"
                Dim ts As String = NUM(0) & "x"
                If NUM.Count > 1 Then ts += NUM(1) Else ts += NUM(0)
                DrawText(wd, ts, YH, L, Y - 400 * Z, 1)
            ' This outline does not use W1 and W2. It runs from X+2060·Z to about X+3082·Z and is
            ' labelled with NUM(0) alone.
            Case "L"
                pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(X + 2060 * Z, Y - 450 * Z), 0, HW, HW)
                pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(X + 2060 * Z, Y - 150 * Z), 0, HW, HW)
                ' The nonzero bulge on vertex 2 makes the segment from vertex 2 to vertex 3 an arc
                ' instead of a straight line. A negative bulge turns it clockwise, so the top bar
                ' curls down at its right end.
                pls.AddVertexAt(2, New Autodesk.AutoCAD.Geometry.Point2d(X + 3028 * Z, Y - 150 * Z), -0.6745, HW, HW)
                pls.AddVertexAt(3, New Autodesk.AutoCAD.Geometry.Point2d(X + 3082 * Z, Y - 278 * Z), 0, HW, HW)
                pls.AddVertexAt(4, New Autodesk.AutoCAD.Geometry.Point2d(X + 2910 * Z, Y - 450 * Z), 0, HW, HW)
                wd.Geometry.Polyline(pls, 0, 4)
                DrawText(wd, NUM(0), YH, L, Y - 400 * Z, 1)
            ' The outline is a step. It goes down the left side from Y-100·Z to Y-300·Z, across at
            ' Y-300·Z, then down the right side to Y-500·Z. That is 4 vertices and 3 segments.
            Case "FW", "F"
                If NUM.Count > 1 Then
                    pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 100 * Z), 0, HW, HW)
                    pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 300 * Z), 0, HW, HW)
                    pls.AddVertexAt(2, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 300 * Z), 0, HW, HW)
                    pls.AddVertexAt(3, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 500 * Z), 0, HW, HW)
                    wd.Geometry.Polyline(pls, 0, 3)
                    ' The labels follow the step. The left one is level with the upper run, the
                    ' middle one sits below the bar at Y-550·Z, and the right one is level with
                    ' the lower end at Y-500·Z. As in TW, the right label falls back to NUM(0).
                    DrawText(wd, NUM(0), YH, X + 1627 * Z, Y - 300 * Z, 2)
                    DrawText(wd, NUM(1), YH, L, Y - 550 * Z, 1)
                    If NUM.Count > 2 Then
                        DrawText(wd, NUM(2), YH, X + 3493 * Z, Y - 500 * Z, 0)
                    Else
                        DrawText(wd, NUM(0), YH, X + 3493 * Z, Y - 500 * Z, 0)
                    End If
                End If
        End Select
        ' This runs for every Code, including the ones that added no vertices.
        pls.Dispose()
    End Sub
    '相加
    Private Function LADD(ByVal f As Integer) As String
        ' Builds f+1 values joined by ";". Positions past the end of NUM are filled in: position 2
        ' gets NUM(0) and every other position gets "0". For example, NUM = {"300", "1200"} with f
        ' = 2 gives "300;1200;300", and NUM = {"500"} with f = 1 gives "500;0".
        Dim v As String = ""
        For i As Integer = 0 To f
            If i < NUM.Count Then
                v &= If(v = "", "", ";") & NUM(i)
            Else
                ' The NUM(0) fill at position 2 matches Draw and Explode, which show NUM(0) on the
                ' right leg when no third value is given.
                v &= If(v = "", "", ";") & If(i = 2, NUM(0), "0")
            End If
        Next
        Return v
    End Function
    '材料表格数据
    Public Function GJFdata() As String()
        ' The number of values passed to LADD matches how many labels the shape draws.
        Dim f As String = "{0}|{1}|{2}|{3}|{4}" '序号|名称|数量|单重|备注
        ' Both strings start empty and stay empty if Code matches no Case below.
        Dim lens As String = "" '长度
        Dim shape As String = "" '形状
        ' ComboBet parses MainText before the Select, so it runs whatever the Code is, and its
        ' result feeds the third and fourth entries of the returned row.
        Dim z As New ComboBet(MainText, False)
        ' Codes that share a layout in Draw share a shape string here, such as TZ/Z and BZ/empty.
        ' Some different layouts also share one: TZ and BZ both give "10000".
        Select Case Code
            Case "TZ", "Z"
                shape = "10000" : lens = LADD(0)
            Case "BZ", ""
                shape = "10000" : lens = LADD(0)
            Case "TW", "W"
                shape = "30101" : lens = LADD(2)
            Case "BW"
                shape = "30202" : lens = LADD(2)
            Case "TLW", "LW"
                shape = "20100" : lens = LADD(1)
            Case "BLW"
                shape = "20200" : lens = LADD(1)
            Case "TRW", "RW"
                shape = "20001" : lens = LADD(1)
            Case "BRW"
                shape = "20002" : lens = LADD(1)
            Case "G"
                shape = "74201" : lens = LADD(1)
            Case "L"
                shape = "74220" : lens = LADD(0)
            Case "FW", "F"
                shape = "30201" : lens = LADD(2)
        End Select
        ' The row has seven entries with blanks at both ends. The third and fourth entries come
        ' from parsing MainText with ComboBet. An unmatched Code leaves shape and lens empty.
        Return {"", shape, lens, z.Kind1 & z.Value1, z.Count1, Remark, ""}
    End Function
    '分解
    Public Sub Explode(ByVal entitySet As Autodesk.AutoCAD.DatabaseServices.DBObjectCollection, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, _
                       ByVal Layer As String, ByVal Color As Integer)
        ' The text positions, sizes and alignment values are the same ones Draw passes to
        ' DrawText, so the entities land where the preview showed them.
        If Remark = "" Then
            entitySet.Add(Module1.AddText(MainText, New Autodesk.AutoCAD.Geometry.Point3d(X + 900 * Z, Y - 425 * Z, 0), 250 * Z, 0, Layer, Color, 2))
        Else
            entitySet.Add(Module1.AddText(MainText, New Autodesk.AutoCAD.Geometry.Point3d(X + 900 * Z, Y - 300 * Z, 0), 250 * Z, 0, Layer, Color, 2))
            entitySet.Add(Module1.AddText(Remark, New Autodesk.AutoCAD.Geometry.Point3d(X + 900 * Z, Y - 550 * Z, 0), 200 * Z, 0, Layer, Color, 2))
        End If
        Dim pls As New Autodesk.AutoCAD.DatabaseServices.Polyline
        ' Layer and colour are set before any vertex is added. The polyline is then handed over
        ' ready, with the same settings as the text entities.
        pls.Layer = Layer
        pls.ColorIndex = Color

        Dim YH, HW, W1, W2, L As Double
        HW = 20 * Z
        YH = 200 * Z '数字高度
        W1 = X + 1700 * Z
        W2 = X + 3420 * Z
        L = X + 2560 * Z
        ' Each Case matches the Case of the same Code in Draw. A Code that matches none adds only
        ' the main text and remark to entitySet.
        Select Case Code
            Case "TZ", "Z"
                pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 200 * Z), 0, HW, HW)
                pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 200 * Z), 0, HW, HW)
                ' Once added, the polyline belongs to the caller through entitySet and must not be
                ' disposed here.
                entitySet.Add(pls)
                entitySet.Add(AddText(NUM(0), New Autodesk.AutoCAD.Geometry.Point3d(L, Y - 450 * Z, 0), YH, 0, Layer, Color, 1))
            Case "BZ", ""
                pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 400 * Z), 0, HW, HW)
                pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 400 * Z), 0, HW, HW)
                entitySet.Add(pls)
                entitySet.Add(AddText(NUM(0), New Autodesk.AutoCAD.Geometry.Point3d(L, Y - 350 * Z, 0), YH, 0, Layer, Color, 1))
            Case "TW", "W"
                If NUM.Count > 1 Then
                    pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 450 * Z), 0, HW, HW)
                    pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 150 * Z), 0, HW, HW)
                    pls.AddVertexAt(2, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 150 * Z), 0, HW, HW)
                    pls.AddVertexAt(3, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 450 * Z), 0, HW, HW)
                    entitySet.Add(pls)
                    entitySet.Add(AddText(NUM(0), New Autodesk.AutoCAD.Geometry.Point3d(X + 1627 * Z, Y - 400 * Z, 0), YH, 0, Layer, Color, 2))
                    entitySet.Add(AddText(NUM(1), New Autodesk.AutoCAD.Geometry.Point3d(L, Y - 400 * Z, 0), YH, 0, Layer, Color, 1))
                    If NUM.Count > 2 Then
                        entitySet.Add(AddText(NUM(2), New Autodesk.AutoCAD.Geometry.Point3d(X + 3493 * Z, Y - 400 * Z, 0), YH, 0, Layer, Color, 0))
                    Else
                        entitySet.Add(AddText(NUM(0), New Autodesk.AutoCAD.Geometry.Point3d(X + 3493 * Z, Y - 400 * Z, 0), YH, 0, Layer, Color, 0))
                    End If
                End If
            Case "BW"
                If NUM.Count > 1 Then
                    pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 150 * Z), 0, HW, HW)
                    pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 450 * Z), 0, HW, HW)
                    pls.AddVertexAt(2, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 450 * Z), 0, HW, HW)
                    pls.AddVertexAt(3, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 150 * Z), 0, HW, HW)
                    entitySet.Add(pls)
                    entitySet.Add(AddText(NUM(0), New Autodesk.AutoCAD.Geometry.Point3d(X + 1627 * Z, Y - 400 * Z, 0), YH, 0, Layer, Color, 2))
                    entitySet.Add(AddText(NUM(1), New Autodesk.AutoCAD.Geometry.Point3d(L, Y - 400 * Z, 0), YH, 0, Layer, Color, 1))
                    If NUM.Count > 2 Then
                        entitySet.Add(AddText(NUM(2), New Autodesk.AutoCAD.Geometry.Point3d(X + 3493 * Z, Y - 400 * Z, 0), YH, 0, Layer, Color, 0))
                    Else
                        entitySet.Add(AddText(NUM(0), New Autodesk.AutoCAD.Geometry.Point3d(X + 3493 * Z, Y - 400 * Z, 0), YH, 0, Layer, Color, 0))
                    End If
                End If
            Case "TLW", "LW"
                If NUM.Count > 1 Then
                    pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 450 * Z), 0, HW, HW)
                    pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 150 * Z), 0, HW, HW)
                    pls.AddVertexAt(2, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 150 * Z), 0, HW, HW)
                    entitySet.Add(pls)
                    entitySet.Add(AddText(NUM(0), New Autodesk.AutoCAD.Geometry.Point3d(X + 1627 * Z, Y - 400 * Z, 0), YH, 0, Layer, Color, 2))
                    entitySet.Add(AddText(NUM(1), New Autodesk.AutoCAD.Geometry.Point3d(L, Y - 400 * Z, 0), YH, 0, Layer, Color, 1))
                End If
            Case "BLW"
                If NUM.Count > 1 Then
                    pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 150 * Z), 0, HW, HW)
                    pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 450 * Z), 0, HW, HW)
                    pls.AddVertexAt(2, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 450 * Z), 0, HW, HW)
                    entitySet.Add(pls)
                    entitySet.Add(AddText(NUM(0), New Autodesk.AutoCAD.Geometry.Point3d(X + 1627 * Z, Y - 400 * Z, 0), YH, 0, Layer, Color, 2))
                    entitySet.Add(AddText(NUM(1), New Autodesk.AutoCAD.Geometry.Point3d(L, Y - 400 * Z, 0), YH, 0, Layer, Color, 1))
                End If
            Case "TRW", "RW"
                If NUM.Count > 1 Then
                    pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 150 * Z), 0, HW, HW)
                    pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 150 * Z), 0, HW, HW)
                    pls.AddVertexAt(2, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 450 * Z), 0, HW, HW)
                    entitySet.Add(pls)
                    entitySet.Add(AddText(NUM(0), New Autodesk.AutoCAD.Geometry.Point3d(L, Y - 400 * Z, 0), YH, 0, Layer, Color, 1))
                    entitySet.Add(AddText(NUM(1), New Autodesk.AutoCAD.Geometry.Point3d(X + 3493 * Z, Y - 400 * Z, 0), YH, 0, Layer, Color, 0))
                End If
            Case "BRW"
                If NUM.Count > 1 Then
                    pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 450 * Z), 0, HW, HW)
                    pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 450 * Z), 0, HW, HW)
                    pls.AddVertexAt(2, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 150 * Z), 0, HW, HW)
                    entitySet.Add(pls)
                    entitySet.Add(AddText(NUM(0), New Autodesk.AutoCAD.Geometry.Point3d(L, Y - 400 * Z, 0), YH, 0, Layer, Color, 1))
                    entitySet.Add(AddText(NUM(1), New Autodesk.AutoCAD.Geometry.Point3d(X + 3493 * Z, Y - 400 * Z, 0), YH, 0, Layer, Color, 0))
                End If
            ' Only text is produced for G. The polyline stays empty and uncollected, so it is
            ' disposed below.
            Case "G"
                Dim ts As String = NUM(0) & "x"
                If NUM.Count > 1 Then ts += NUM(1) Else ts += NUM(0)
                entitySet.Add(AddText(ts, New Autodesk.AutoCAD.Geometry.Point3d(L, Y - 400 * Z, 0), YH, 0, Layer, Color, 1))
            ' The bulge of -0.6745 on vertex 2 is stored on the entity itself, so the exploded
            ' outline keeps the same arc as the preview.
            Case "L"
                pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(X + 2060 * Z, Y - 450 * Z), 0, HW, HW)
                pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(X + 2060 * Z, Y - 150 * Z), 0, HW, HW)
                pls.AddVertexAt(2, New Autodesk.AutoCAD.Geometry.Point2d(X + 3028 * Z, Y - 150 * Z), -0.6745, HW, HW)
                pls.AddVertexAt(3, New Autodesk.AutoCAD.Geometry.Point2d(X + 3082 * Z, Y - 278 * Z), 0, HW, HW)
                pls.AddVertexAt(4, New Autodesk.AutoCAD.Geometry.Point2d(X + 2910 * Z, Y - 450 * Z), 0, HW, HW)
                entitySet.Add(pls)
                entitySet.Add(AddText(NUM(0), New Autodesk.AutoCAD.Geometry.Point3d(L, Y - 400 * Z, 0), YH, 0, Layer, Color, 1))
            Case "FW", "F"
                If NUM.Count > 1 Then
                    pls.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 100 * Z), 0, HW, HW)
                    pls.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(W1, Y - 300 * Z), 0, HW, HW)
                    pls.AddVertexAt(2, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 300 * Z), 0, HW, HW)
                    pls.AddVertexAt(3, New Autodesk.AutoCAD.Geometry.Point2d(W2, Y - 500 * Z), 0, HW, HW)
                    entitySet.Add(pls)
                    entitySet.Add(AddText(NUM(0), New Autodesk.AutoCAD.Geometry.Point3d(X + 1627 * Z, Y - 300 * Z, 0), YH, 0, Layer, Color, 2))
                    entitySet.Add(AddText(NUM(1), New Autodesk.AutoCAD.Geometry.Point3d(L, Y - 550 * Z, 0), YH, 0, Layer, Color, 1))
                    If NUM.Count > 2 Then
                        entitySet.Add(AddText(NUM(2), New Autodesk.AutoCAD.Geometry.Point3d(X + 3493 * Z, Y - 500 * Z, 0), YH, 0, Layer, Color, 0))
                    Else
                        entitySet.Add(AddText(NUM(0), New Autodesk.AutoCAD.Geometry.Point3d(X + 3493 * Z, Y - 500 * Z, 0), YH, 0, Layer, Color, 0))
                    End If
                End If
        End Select
        ' A polyline that was not collected is not handed to the caller, so it is disposed here.
        If Not entitySet.Contains(pls) Then pls.Dispose()
    End Sub
End Structure
