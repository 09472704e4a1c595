' Draws and counts stirrups for a line whose XData follows the layout built by RebarMark.Buff,
' read by index: 2 is the spec text, 3 the description, 4 the mark, 5 the spacing, second spacing
' and a multiplier, 6 the width and height, and 7 two label values. WorldDraw paints cross ticks
' and labels. GetData applies the same tick-count rules and turns the description's size patterns
' into quantity rows keyed by the mark text. Both choose between uniform spacing and dense end
' zones around a wider-spaced middle, so a rule change must go into both.
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Math
Imports System.Text.RegularExpressions
Public Class GUClass



    Public Shared Sub WorldDraw(ByVal line As Line, ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw)
        Dim rb As ResultBuffer = line.GetXDataForApplication("fenvilix")
        Dim vs As TypedValue() = rb.AsArray()
        Dim Dat = New CalSteelLine.Data(line)
        Dim SZ As Geometry.Point3d = vs(5).Value
        Dim Bi As Geometry.Point3d = vs(6).Value
        Dim BF As Geometry.Point3d = vs(7).Value

        ' Spacings under 20 draw nothing, and that includes the labels.
        If SZ.X < 20 Then Exit Sub


        Dim total As Double, Len, Displace, LW As Double
        Len = GetDbLineLength(line)

        Dim nums As Integer

        Dim halfWidth As Double = Bi.X / 2

        Dim halfVec() As Double
        Dim frac As Double
        ReDim halfVec(1)
        ' halfVec is the line direction scaled by half the width; swapping its components with a
        ' sign change gives the two perpendicular tick ends.
        halfVec(0) = Dat.CosAngle * halfWidth
        halfVec(1) = Dat.SinAngle * halfWidth
        Displace = 50
        Dim m, m1 As Double
        m = Dat.CosAngle * SZ.X
        m1 = Dat.SinAngle * SZ.X

        Dim line1, line2, line3, firstMid As Double()
        Dim p() As Double
        ReDim p(1)
        ' The first tick is centred 50 units from the start point and spans the full width.
        p(0) = Dat.SP.X + Dat.CosAngle * 50
        p(1) = Dat.SP.Y + Dat.SinAngle * 50
        firstMid = p
        ReDim p(1)
        p(0) = firstMid(0) - halfVec(1)
        p(1) = firstMid(1) + halfVec(0)
        line1 = p

        ReDim p(1)
        p(0) = firstMid(0) + halfVec(1)
        p(1) = firstMid(1) - halfVec(0)
        line2 = p

        ReDim p(1)
        ' line3 holds SP+EP, not the midpoint, so subtracting a point from it mirrors that point
        ' through the midpoint. It is halved at Z_Ed.
        p(0) = Dat.SP.X + Dat.EP.X
        p(1) = Dat.SP.Y + Dat.EP.Y

        line3 = p

        ' Uniform spacing is used when there is no second spacing, or when two dense zones (each
        ' at least 500) plus one spacing exceed the length.
        If SZ.Y < 1 OrElse Math.Max(SZ.Z * Bi.Y, 500) * 2 + SZ.X > Len Then
            While Displace <= Len - 50

                wd.Geometry.WorldLine(New Geometry.Point3d(line1(0), line1(1), 0), New Geometry.Point3d(line2(0), line2(1), 0))

                ReDim p(1)
                p(0) = line1(0) + m
                p(1) = line1(1) + m1
                line1 = p

                ReDim p(1)
                p(0) = line2(0) + m
                p(1) = line2(1) + m1
                line2 = p
                Displace += SZ.X
            End While

            ' Displace ends one spacing past the last tick, so total is the gap left before
            ' Len-50; a gap over a quarter spacing adds a tick at exactly Len-50. For example, Len
            ' 1000 with spacing 200 gives ticks at 50 to 850, a gap of 100 and an extra tick at
            ' 950.
            total = Len - Displace + SZ.X - 50
            If total > 0.25 * SZ.X Then
                total = Displace - Len + 50
                m = Dat.CosAngle * total
                m1 = Dat.SinAngle * total
                wd.Geometry.WorldLine(New Geometry.Point3d(line1(0) - m, line1(1) - m1, 0), New Geometry.Point3d(line2(0) - m, line2(1) - m1, 0))

            End If
            GoTo Z_Ed
        Else
            total = Math.Max(Bi.Y * SZ.Z - 50, 450)
            ' Assigning the quotient to an Integer rounds it (banker's rounding), which snaps the
            ' dense zone to whole spacings plus 50.
            nums = total / SZ.X
            total = nums * SZ.X + 50

            While Displace <= total

                wd.Geometry.WorldLine(New Geometry.Point3d(line1(0), line1(1), 0), New Geometry.Point3d(line2(0), line2(1), 0))


                wd.Geometry.WorldLine(New Geometry.Point3d(line3(0) - line1(0), line3(1) - line1(1), 0), New Geometry.Point3d(line3(0) - line2(0), line3(1) - line2(1), 0))


                ReDim p(1)
                p(0) = line1(0) + m
                p(1) = line1(1) + m1
                line1 = p

                ReDim p(1)
                p(0) = line2(0) + m
                p(1) = line2(1) + m1
                line2 = p
                Displace += SZ.X
            End While

            ' Steps back one spacing onto the last dense tick, where the middle zone begins.
            ReDim p(1)
            p(0) = line1(0) - m
            p(1) = line1(1) - m1
            line1 = p

            ReDim p(1)
            p(0) = line2(0) - m
            p(1) = line2(1) - m1
            line2 = p

            LW = Len - total * 2
            Dim ct As Double
            ' The middle is split into whole gaps, rounding up only when the remainder exceeds
            ' 0.2, and the gaps are then spread evenly; nums becomes the interior tick count. For
            ' example, Len 3000 with dense ends at 500 and second spacing 200 gives LW 2000, 10
            ' gaps and 9 ticks 200 apart.
            ct = LW / SZ.Y
            nums = Math.Truncate(ct)
            frac = ct - nums
            If frac > 0.2 Then nums += 1
            LW = LW / nums
            nums -= 1
        End If
        
        m = Dat.CosAngle * LW
        m1 = Dat.SinAngle * LW

        If nums > 0 Then
            For i = 1 To nums
                ReDim p(1)
                p(0) = line1(0) + m
                p(1) = line1(1) + m1
                line1 = p

                ReDim p(1)
                p(0) = line2(0) + m
                p(1) = line2(1) + m1
                line2 = p

                wd.Geometry.WorldLine(New Geometry.Point3d(line1(0), line1(1), 0), New Geometry.Point3d(line2(0), line2(1), 0))

            Next
        End If
Z_Ed:
        ReDim p(1)
        p(0) = line3(0) / 2
        p(1) = line3(1) / 2
        line3 = p

        ' Measured from the midpoint, the mark-spec label sits on the line1 side at (half width +
        ' 50) times Dat.Scale; the size label sits on the opposite side, further out by BF.Y.
        If BF.X > 1 Then
            Dim Bc As String = vs(4).Value
            If Bc <> "" Then Bc &= "-"
            Bc &= vs(2).Value
            Dim d_start As Double = line3(0) - ((Dat.SinAngle * (halfWidth + 50)) * Dat.Scale)
            Dim d_y As Double = line3(1) + ((Dat.CosAngle * (halfWidth + 50)) * Dat.Scale)
            CalSteelLine.DrawText(Dat, Bc, BF.X, d_start, d_y, True, wd, 1)

        End If
        If BF.Y > 1 Then
            Dim bz As String = CInt(Bi.X) & "x" & CInt(Bi.Y)
            Dim d_start As Double = line3(0) + ((Dat.SinAngle * (halfWidth + 50 + BF.Y)) * Dat.Scale)
            Dim d_y As Double = line3(1) - ((Dat.CosAngle * (halfWidth + 50 + BF.Y)) * Dat.Scale)
            CalSteelLine.DrawText(Dat, bz, BF.Y, d_start, d_y, True, wd, 1)
        End If
    End Sub

    Public Shared Sub GetData(ByVal Lx As Line, ByVal OutArr As Dictionary(Of String, List(Of Object)))
        Dim Tp, updX, c As String
        Dim jn As GJing
        Dim Len, total As Double
        Dim delta As Double
        Dim nums As Integer

        Dim dLx As New List(Of Object)

        Dim szf, strx As String
        Dim CGs As Integer

        Dim vs As TypedValue() = Lx.GetXDataForApplication("fenvilix").AsArray
        Dim SZ As Geometry.Point3d = vs(5).Value
        Dim Bi As Geometry.Point3d = vs(6).Value
        Dim BF As Geometry.Point3d = vs(7).Value
        Tp = vs(4).Value

        c = vs(2).Value

        jn = New GJing(c)
        Len = GetDbLineLength(Lx)

        CGs = 0

        ' Uses the same branch test as WorldDraw. In the dense case each end has nums+1 ticks,
        ' hence nums*2+2, and the middle's interior ticks are added to that.
        If SZ.Y < 1 OrElse Math.Max(SZ.Z * Bi.Y, 500) * 2 + SZ.X > Len Then
            CGs = GetQuantity(Len, SZ.X, 50)
        Else
            total = Math.Max(Bi.Y * SZ.Z - 50, 450)
            nums = total / SZ.X
            total = nums * SZ.X + 50
            CGs = nums * 2 + 2
            delta = Len - total * 2

            Dim ct As Double
            ct = delta / SZ.Y
            nums = Math.Truncate(ct)
            total = ct - nums
            If total > 0.2 Then nums += 1
            nums -= 1
            CGs += nums
        End If

        updX = vs(3).Value
        szf = "{0}|{1}|{2}|{3}|{4}"
        Dim xz As String = "[Ll]\s*(?<A>\d{2,4})([x\-X*](?<B>\d{1,2}))?"
        Dim perStirrup As Integer
        ' Each pass takes the first match and adds a row whose quantity is the count times the
        ' optional multiplier (1 if absent). It then removes only that match, so the loop ends.
        While Regex.IsMatch(updX, xz)
            Dim m As Match = Regex.Match(updX, xz)
            strx = m.Groups("A").Value
            perStirrup = CInt(Val(m.Groups("B").Value))
            If perStirrup = 0 Then perStirrup = 1
            dLx.Add(New Object() {String.Format(szf, New Object() {3, jn.Grade & jn.Diameter, "74220", strx, ""}), CGs * perStirrup})
            updX = New Text.RegularExpressions.Regex(xz).Replace(updX, "", 1)
        End While

        ' The L matches are already removed by this point. For example, 100x550x2 gives 100;550 at
        ' twice the count.
        xz = "(?<A>\d{2,4})[xX*](?<B>\d{2,4})([x\-X*](?<C>\d{1,2}))?"
        Dim gs As String
        While Regex.IsMatch(updX, xz)
            Dim m As Match = Regex.Match(updX, xz)
            strx = m.Groups("A").Value
            gs = m.Groups("B").Value
            perStirrup = CInt(Val(m.Groups("C").Value))
            If perStirrup = 0 Then perStirrup = 1
            dLx.Add(New Object() {String.Format(szf, New Object() {2, jn.Grade & jn.Diameter, "74202", strx & ";" & gs, ""}), CGs * perStirrup})
            updX = New Text.RegularExpressions.Regex(xz).Replace(updX, "", 1)
        End While
        ' Rows from lines that share a mark text go into one list.
        If OutArr.ContainsKey(Tp) Then
            OutArr(Tp).AddRange(dLx)
        Else
            OutArr.Add(Tp, dLx)
        End If
    End Sub
End Class
