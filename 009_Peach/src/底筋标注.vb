' Gathers the texts found for one slab's bottom reinforcement, then decides which bar label
' belongs to each direction and which length belongs to each end. Add is called once per text. Bar
' texts fill XBar, YBar and AnchorBar, or are kept in Label1/Label2 with their position and
' rotation when no X or Y letter says which axis they belong to. Pure numbers of 200 or more
' become LEN1/LEN2, and other text goes to the slab's FaiYi. The two SetValue overloads read the
' results out afterwards.
Imports Common
Imports AcadLib
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Public Class 底筋标注
    ''' <summary>
    ''' Label1 and Label2 each hold {text midpoint, rotation, OddsBet}; Label1 fills first and any
    ''' later text overwrites Label2.
    ''' </summary>
    Public Label1 '单对角标注
    Public Label2 '对角标注2
    ''' <summary>
    ''' LEN1 and LEN2 hold {text midpoint, rotation, integer} in the same layout and fill in the
    ''' same order, from both Add and AddL.
    ''' </summary>
    Public LEN1
    Public LEN2
    Public XBar As OddsBet
    Public YBar As OddsBet
    Public AnchorBar As OddsBet
    Public CANG1%
    Public CANG2%
    Public ReadOnly Property isNULL As Boolean
        Get
            ' Only CANG1 and CANG2 are checked; parsed bars and lengths do not affect it.
            Return CANG1 = 0 And CANG2 = 0
        End Get
    End Property
    Public Sub Add(ByVal t$, ByVal BS As 板属性)
        BS.FaiYi(t, XBar, YBar, CANG1, CANG2)
    End Sub
    Public Sub Add(ByVal t As DBText, ByVal BS As 板属性)
        Dim a$ = Symbol(t.TextString)
        ' A Value1 above zero from this parse marks the text as a bar label; any other text is
        ' tried as a length or handed to FaiYi.
        Dim wg As New OddsBet(a, True)
        If wg.Value1 > 0 Then
            AnchorBar = wg
            a = a.ToUpper
            Dim iX% = a.IndexOf("X")
            Dim iY% = a.IndexOf("Y")
            ' If a second parse with False also finds a value, the text holds two bar specs. The
            ' one whose letter comes first is X, so they are swapped when Y precedes X.
            Dim wg2 As New OddsBet(a, False)
            If wg2.Value1 > 0 Then
                XBar = wg
                YBar = wg2
                If iX > -1 And iY > -1 Then

                    If iY < iX Then
                        XBar = wg2
                        YBar = wg
                        Exit Sub
                    End If
                End If
            Else
                If iX > -1 And iY > -1 Then
                    XBar = wg
                    YBar = wg
                ElseIf iX > -1 Then
                    XBar = wg
                ElseIf iY > -1 Then
                    YBar = wg
                Else

                    ' With no axis letter, a bar arriving after XBar is already set becomes YBar;
                    ' otherwise the later SetValue places it by rotation and position.
                    If XBar.Value1 > 0 Then

                        YBar = wg
                    Else

                        If Label1 Is Nothing Then
                            Label1 = {To3DPt(MiddlePoint(t)), t.Rotation, wg}
                        Else
                            Label2 = {To3DPt(MiddlePoint(t)), t.Rotation, wg}
                        End If
                    End If

                End If
            End If
        Else
            ' Once both CANG values or both lengths are filled, further non-bar texts are ignored.
            If CANG1 > 0 AndAlso CANG2 > 0 Then Exit Sub
            If LEN2 IsNot Nothing AndAlso LEN1 IsNot Nothing Then Exit Sub
            a = a.Trim
            If a = "" Then Exit Sub
            ' Only characters 0–9 count, so a sign, decimal point or inner space sends the text to
            ' FaiYi. "1500" becomes a length, while "150" is below 200 and also goes to FaiYi.
            Dim allDigits As Boolean = True
            For ii = 0 To a.Length - 1
                Dim code = AscW(a.Chars(ii))
                If code < AscW("0") OrElse code > AscW("9") Then
                    allDigits = False
                    Exit For
                End If
            Next
            If allDigits Then
                Dim vl% = Val(a)
                If vl >= 200 Then
                    If LEN1 Is Nothing Then
                        LEN1 = {To3DPt(MiddlePoint(t)), t.Rotation, vl}
                    Else
                        LEN2 = {To3DPt(MiddlePoint(t)), t.Rotation, vl}
                    End If
                    Exit Sub
                End If
            End If
            BS.FaiYi(a, XBar, YBar, CANG1, CANG2)

        End If
    End Sub

    Public Sub AddL(ByVal v)
        If LEN1 Is Nothing Then
            LEN1 = v
        Else
            LEN2 = v
        End If
    End Sub

    ''' <summary>
    ''' t is overwritten only when an anchor bar was parsed, so the caller's own default survives
    ''' otherwise.
    ''' </summary>
    Public Sub GetAnchorBar(ByRef t As OddsBet)
        If AnchorBar.Value1 > 0 Then
            t = AnchorBar
        End If
    End Sub

    ''' <summary>
    ''' A bar with an explicit axis wins. A missing axis is then filled from Label1, or else Label2.
    ''' With neither bar set, the labels are placed first by rotation, then by position.
    ''' </summary>
    Public Sub SetValue(ByVal DU As Double, ByRef XLabel As OddsBet, ByRef YLabel As OddsBet)
        Dim noLabel As New OddsBet
        If XBar.Value1 > 0 And YBar.Value1 > 0 Then
            XLabel = XBar
            YLabel = YBar
        ElseIf XBar.Value1 > 0 Then
            XLabel = XBar
            If Label1 IsNot Nothing Then
                YLabel = If(Label1(2), noLabel)
            ElseIf Label2 IsNot Nothing Then
                YLabel = If(Label2(2), noLabel)
            End If
        ElseIf YBar.Value1 > 0 Then
            YLabel = YBar
            If Label1 IsNot Nothing Then
                XLabel = If(Label1(2), noLabel)
            ElseIf Label2 IsNot Nothing Then
                XLabel = If(Label2(2), noLabel)
            End If
        Else
            If Label2 Is Nothing AndAlso Label1 Is Nothing Then Exit Sub
            Dim v As Double
            ' Gives the rotation relative to DU as an absolute value, reduced modulo 2π only when
            ' it exceeds 2π.
            Dim F = Function(d As Double) As Double
                        If DU <> 0 Then
                            d -= DU
                        End If
                        d = Math.Abs(d)
                        If d > 2 * Math.PI Then
                            d = d Mod (2 * Math.PI)
                        End If
                        Return d
                    End Function
            Dim p1 As Point3d
            Dim p2 As Point3d
            If Label2 Is Nothing Then
                v = F(Label1(1))
                ' Text rotated between 45° and 135°, or between 225° and 315°, runs vertically and
                ' goes to Y. For example, rotation π/2 with DU 0 gives v≈1.571, inside the first
                ' window, so it becomes YLabel.
                If (v > 45 / 180 * Math.PI And v < 135 / 180 * Math.PI) _
                    Or (v > 225 / 180 * Math.PI And v < 315 / 180 * Math.PI) Then
                    YLabel = If(Label1(2), noLabel)
                Else
                    XLabel = If(Label1(2), noLabel)
                End If
                Exit Sub
            End If

            ' When the rotations differ, each label is classified separately and landing on
            ' different axes ends the method. Equal rotations, or both on one axis, fall through
            ' to the position test, which overwrites both outputs.
            If Label1(1) <> Label2(1) Then
                Dim v1 = F(Label1(1))
                Dim v2 = F(Label2(1))

                If (v1 > 45 / 180 * Math.PI And v1 < 135 / 180 * Math.PI) Or (v1 > 225 / 180 * Math.PI And v1 < 315 / 180 * Math.PI) Then
                    YLabel = If(Label1(2), noLabel)
                    v1 = 0
                Else
                    XLabel = If(Label1(2), noLabel)
                    v1 = 1
                End If
                If (v2 > 45 / 180 * Math.PI And v2 < 135 / 180 * Math.PI) Or (v2 > 225 / 180 * Math.PI And v2 < 315 / 180 * Math.PI) Then
                    YLabel = If(Label2(2), noLabel)
                    v2 = 0
                Else
                    XLabel = If(Label2(2), noLabel)
                    v2 = 1
                End If
                If v1 <> v2 Then
                    Exit Sub
                End If
            End If


            p1 = If(Label1(0), Nothing)
            p2 = If(Label2(0), Nothing)
            ' p2 is turned about p1 by -DU to line up with the slab axes; this is skipped when
            ' either text has zero rotation.
            If DU <> 0 AndAlso (Label1(1) <> 0 And Label2(1) <> 0) Then
                p2 = Rotation(p2, p1, -DU)
            End If
            Dim d1 As Double = Math.Abs(p1.X - p2.X)
            Dim d2 As Double = Math.Abs(p1.Y - p2.Y)
            ' The larger offset decides: side by side, the left text is X; stacked, the upper text
            ' is X. For p1 (0,0) and p2 (100,20), d1=100 > d2=20 and p1 is on the left, so Label1
            ' becomes XLabel.
            If d1 > d2 Then
                If p1.X < p2.X Then
                    XLabel = If(Label1(2), noLabel)
                    YLabel = If(Label2(2), noLabel)
                Else
                    XLabel = If(Label2(2), noLabel)
                    YLabel = If(Label1(2), noLabel)
                End If
            Else
                If p1.Y > p2.Y Then
                    XLabel = If(Label1(2), noLabel)
                    YLabel = If(Label2(2), noLabel)
                Else
                    XLabel = If(Label2(2), noLabel)
                    YLabel = If(Label1(2), noLabel)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Label takes AnchorBar, else XBar, else YBar, and is left unchanged if none is set. Vls needs
    ''' at least two elements.
    ''' </summary>
    Public Sub SetValue(ByVal DU As Double, ByVal InPt As Point3d, ByVal Fax As Boolean, ByVal mPts As List(Of Double), ByVal Vls() As Int32, ByRef Label As OddsBet)
        If AnchorBar.Value1 > 0 Then
            Label = AnchorBar
        ElseIf XBar.Value1 > 0 Then
            Label = XBar
        ElseIf YBar.Value1 > 0 Then
            Label = YBar
        End If
        If CANG1 > 0 And CANG2 > 0 Then
            Vls(0) = CANG1
            Vls(1) = CANG2
        ElseIf CANG1 > 0 Then
            Vls(0) = CANG1
        ElseIf LEN1 IsNot Nothing OrElse LEN2 IsNot Nothing Then
            Dim p1 As Point3d
            Dim p2 As Point3d
            If LEN1 IsNot Nothing Then
                p1 = If(LEN1(0), Nothing)
                ' Each length text's midpoint is turned about InPt by -DU, and its Y (when Fax) or
                ' X is compared with mPts. A value before mPts(0) fills Vls(0), a value beyond
                ' mPts.Last - 200 fills Vls(1), and anything between is ignored. With mPts {0,
                ' 3000}, 2900 > 2800 fills Vls(1). mPts must not be empty.
                p1 = Rotation(p1, InPt, -DU)
                Dim v1 = If(Fax, p1.Y, p1.X)
                If v1 < mPts(0) Then
                    Vls(0) = LEN1(2)
                ElseIf v1 > (mPts.Last - 200) Then
                    Vls(1) = LEN1(2)
                End If
            End If
            If LEN2 IsNot Nothing Then
                p2 = If(LEN2(0), Nothing)
                p2 = Rotation(p2, InPt, -DU)
                Dim v2 = If(Fax, p2.Y, p2.X)
                If v2 < mPts(0) Then
                    Vls(0) = LEN2(2)
                ElseIf v2 > (mPts.Last - 200) Then
                    Vls(1) = LEN2(2)
                End If
            End If
        End If
    End Sub
End Class
