' Builds quantity-formula text for polylines tagged with extended data, and provides a jig that
' previews a rectangle while a second corner is picked. MBDATA reads an id, name and height from a
' polyline's XData, splits its outline into MLine edges and, for ids 0 to 2, derives a plan figure
' and a volume-style product. PickLine1 is run on pairs of MBDATA: collinear overlapping edge
' pieces are trimmed from the element that is not taller, and the taller one records each overlap
' against the lower height as an MBCEN entry. Text1 then joins the remaining edge lengths, those
' deductions, ShapeArea and Fang into one string.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Public Class MBDATA

    Public Name As String
    Public ID As Integer
    Public Height As Integer
    ''' <summary>
    ''' One MLine per span from vertex 0 to the second-to-last vertex, so the closing span of a
    ''' Closed polyline is not included.
    ''' </summary>
    Public Segments As List(Of MLine)
    ''' <summary>
    ''' Filled by MergeOverlaps on the taller element of a pair and drained by Text2.
    ''' </summary>
    Public HeightPairs As List(Of MBCEN)

    ''' <summary>
    ''' Stays empty unless ID is 1 or 2; Fang stays empty unless ID is 0, 1 or 2.
    ''' </summary>
    Public ShapeArea As String = ""
    Public Fang As String = ""

    Public Sub New(mb As Polyline)

        ' Entries 3, 4 and 5 are read by position and converted implicitly to the field types.
        Dim b = mb.XData
        ID = b(3).Value
        Name = b(4).Value
        Height = b(5).Value

        Dim ls As New List(Of LineSegment2d)
        For n As Integer = 0 To mb.NumberOfVertices - 2
            ls.Add(mb.GetLineSegment2dAt(n))
        Next
        ' Each MLine starts as one untrimmed piece, (0, length).
        Segments = (From l In ls Select New MLine(l)).ToList

        HeightPairs = New List(Of MBCEN)

        If ID = 0 Then

            ' Area is divided by 1000 squared and rounded to three places, so 12,500,000 gives
            ' 12.5 and, with Height 2800, Fang is "12.5*2.8".
            Fang = Math.Round(mb.Area / 1000 ^ 2, 3) & "*" & H_String

        ElseIf ID = 1 OrElse ID = 2 Then

            If isjuxin() Then

                ' Projections(0) is still the full side because no merge has run yet; sides of
                ' 3000 and 2000 give ShapeArea "3*2".
                Dim f1 = Math.Round((Segments(0).Projections(0).Y - Segments(0).Projections(0).X) / 1000, 3)
                Dim f2 = Math.Round((Segments(1).Projections(0).Y - Segments(1).Projections(0).X) / 1000, 3)

                ShapeArea = f1 & "*" & f2

            Else

                ShapeArea = Math.Round(mb.Area / 1000 ^ 2, 3)

            End If

            Fang = ShapeArea & "*" & H_String

        End If

    End Sub

    ''' <summary>
    ''' Counts the outline as a rectangle when it has exactly four segments and the three adjacent
    ''' pairs have direction dot products within 0.0348 of zero; the fourth corner is not tested.
    ''' </summary>
    Private Function isjuxin()
        If Segments.Count <> 4 Then Return False
        Dim k As Double

        k = Segments(0).Direction.Negate.DotProduct(Segments(1).Direction)
        If k > 0.0348 OrElse k < -0.0348 Then Return False


        k = Segments(1).Direction.Negate.DotProduct(Segments(2).Direction)
        If k > 0.0348 OrElse k < -0.0348 Then Return False

        k = Segments(2).Direction.Negate.DotProduct(Segments(3).Direction)
        If k > 0.0348 OrElse k < -0.0348 Then Return False


        Return True
    End Function

    Public Sub PickLine1(mb As MBDATA)

        ' Comparing an element with itself would trim every edge against itself.
        If mb.Equals(Me) Then Exit Sub

        ' MLine is a structure, so l1 and l2 are copies, but their Projections lists are shared,
        ' so trimming through them changes both elements.
        For n = 0 To Segments.Count - 1

            Dim l1 = Segments(n)
            For n1 As Integer = 0 To mb.Segments.Count - 1
                Dim l2 = mb.Segments(n1)
                l1.MergeOverlaps(l2, Me, mb)
            Next

        Next
    End Sub

    Public ReadOnly Property H_String As String
        Get
            Dim h As Double = Height
            h = Math.Round(h / 1000, 3)
            Return h.ToString
        End Get
    End Property

    ''' <summary>
    ''' With one segment left at 3000, another at 2000 and Height 2800, s becomes "(3+2)*2.8"; then
    ''' Text2 and ShapeArea are added around it before ":" and Fang.
    ''' </summary>
    Public ReadOnly Property Text1 As String
        Get
            Dim s As String = ""
            For n = 0 To Segments.Count - 1
                Dim l = Segments(n)
                Dim s2 As String = l.Text1
                If s2 = "" Then Continue For
                s += If(s = "", "", "+") & s2
            Next
            If s <> "" Then

                If s.Contains("+") Then
                    s = String.Format("({0})*{1}", s, H_String)
                Else
                    s = String.Format("{0}*{1}", s, H_String)
                End If

            End If

            ' Text2 empties HeightPairs, so the deduction part appears only on the first read.
            s &= Text2

            If s = "" Then
                Return ShapeArea & ":" & Fang
            Else
                If ShapeArea = "" Then
                    Return s & ":" & Fang
                Else
                    Return ShapeArea & "+" & s & ":" & Fang
                End If
            End If

        End Get
    End Property

    ''' <summary>
    ''' Groups entries by ToHeight in order of first appearance: (1500,1000), (500,1000), (800,2000)
    ''' give "-(1.5+0.5)*1-0.8*2".
    ''' </summary>
    Public ReadOnly Property Text2 As String
        Get
            If HeightPairs.Count = 0 Then Return ""
            Dim s = ""



            While HeightPairs.Count > 0
                Dim b As Integer = HeightPairs(0).ToHeight
                Dim v = (From a In HeightPairs Where a.ToHeight = b).ToList
                Dim s1() As String = (From a In v Select a.A_String).ToArray

                If s <> "" Then s &= "-"

                If s1.Length = 1 Then
                    s &= String.Format("{0}*{1}", s1(0), HeightPairs(0).B_String)
                Else
                    s &= String.Format("({0})*{1}", String.Join("+", s1), HeightPairs(0).B_String)
                End If




                ' Removing the whole group makes the loop end once every height is written.
                HeightPairs.RemoveAll(Function(m) m.ToHeight = b)

            End While

            If s <> "" Then s = "-" & s

            Return s
        End Get
    End Property

End Class

''' <summary>
''' An edge kept as start point and unit direction; each Projections entry is a remaining piece, X
''' its start offset and Y its end offset along Direction.
''' </summary>
Public Structure MLine

    Public Direction As Vector2d
    Public StartPoint As Point2d
    Public Projections As List(Of Point2d)

    Sub New(L As LineSegment2d)
        StartPoint = L.StartPoint
        Dim vv = L.EndPoint - StartPoint
        Direction = vv.GetNormal
        Dim L1 = Direction.DotProduct(vv)
        Projections = New List(Of Point2d)
        Projections.Add(New Point2d(0, L1))
    End Sub

    ''' <summary>
    ''' Called only when m lies on the same line; the piece of each pair that belongs to the element
    ''' that is not taller loses the overlap, so equal heights trim both.
    ''' </summary>
    Public Sub MergeOverlaps(m As MLine, dt1 As MBDATA, dt2 As MBDATA)

        If Projections.Count = 0 Or m.Projections.Count = 0 Then
            Exit Sub
        End If

        If Not IsParallel(m) Then
            Exit Sub
        End If

        ' Bounds are fixed before the loops, so pieces appended by a split are not visited again
        ' in this call.
        Dim uMax = Projections.Count - 1
        Dim vMax = m.Projections.Count - 1

        For u = 0 To uMax
            Dim p = Projections(u)

            If Math.Abs(p.Y - p.X) <= 10 Then Continue For

            For v = 0 To vMax
                Dim p1 = m.Projections(v)

                If Math.Abs(p1.Y - p1.X) <= 10 Then Continue For

                Dim pp12 = GetJao(Me, m, p, p1)
                If pp12 Is Nothing Then
                    Continue For
                Else
                    Dim pp21 = GetJao(m, Me, p1, p)


                    If pp21 IsNot Nothing Then
                        If dt2.Height <= dt1.Height Then
                            m.Projections(v) = pp21(0)
                            If pp21.Length = 2 Then
                                m.Projections.Add(pp21(1))
                            End If
                        End If
                    End If


                End If

                If dt1.Height <= dt2.Height Then
                    Projections(u) = pp12(0)

                    If pp12.Length = 2 Then
                        Projections.Add(pp12(1))
                    End If
                End If

                ' Measured on the original p and p1, so trimming above does not shrink the
                ' recorded length.
                Dim ji = GetJaoJi(Me, m, p, p1)

                If ji > 10 Then
                    If dt1.Height < dt2.Height Then
                        ' Text2 subtracts the overlap length times the lower height from the taller
                        ' element.
                        dt2.HeightPairs.Add(New MBCEN(ji, dt1.Height))
                    ElseIf dt1.Height > dt2.Height Then
                        dt1.HeightPairs.Add(New MBCEN(ji, dt2.Height))
                    End If
                End If

                ' Reload the piece, since it may have been trimmed. Once it is 10 units or less,
                ' the merge moves on to the next piece of this edge.
                p = Projections(u)
                If Math.Abs(p.Y - p.X) <= 10 Then Exit For

            Next

        Next

    End Sub

    ''' <summary>
    ''' Projects m2's piece onto m1 as [v1, v2], then returns what is left of l1 with that span
    ''' removed, or Nothing when they do not overlap; for l1 = (0, 5000) and [2000, 3000] the last
    ''' branch gives (0, 2000) and (3000, 5000).
    ''' </summary>
    Private Function GetJao(m1 As MLine, m2 As MLine, l1 As Point2d, l2 As Point2d) As Point2d()

        Dim jp2 = m2.StartPoint + m2.Direction * l2.X
        Dim jp3 = m2.StartPoint + m2.Direction * l2.Y

        Dim v1 = m1.Direction.DotProduct(jp2 - m1.StartPoint)
        Dim v2 = m1.Direction.DotProduct(jp3 - m1.StartPoint)

        If v1 > v2 Then
            Dim v = v1
            v1 = v2
            v2 = v
        End If

        Dim vx = Math.Max(v1, l1.X)
        Dim vy = Math.Min(v2, l1.Y)

        If vx >= vy Then Return Nothing

        ' A 10-unit tolerance applies: full cover leaves the empty piece (0, 0); cover of the
        ' start or end keeps only the other side.
        If v1 <= l1.X + 10 And v2 >= l1.Y + 10 Then
            Return {New Point2d(0, 0)}
        ElseIf v1 <= l1.X + 10 And v2 >= l1.X - 10 Then
            Return {New Point2d(v2, l1.Y)}
        ElseIf v1 <= l1.Y + 10 And v2 >= l1.Y - 10 Then
            Return {New Point2d(l1.X, v1)}
        Else
            Return {New Point2d(l1.X, v1), New Point2d(v2, l1.Y)}
        End If

    End Function

    ''' <summary>
    ''' Same projection as GetJao but returns the overlap length, truncated to 0 when disjoint; the
    ''' Return converts the Double to Integer.
    ''' </summary>
    Private Function GetJaoJi(m1 As MLine, m2 As MLine, l1 As Point2d, l2 As Point2d) As Integer

        Dim jp2 = m2.StartPoint + m2.Direction * l2.X
        Dim jp3 = m2.StartPoint + m2.Direction * l2.Y

        Dim v1 = m1.Direction.DotProduct(jp2 - m1.StartPoint)
        Dim v2 = m1.Direction.DotProduct(jp3 - m1.StartPoint)

        If v1 > v2 Then
            Dim v = v1
            v1 = v2
            v2 = v
        End If

        Dim vx = Math.Max(v1, l1.X)
        Dim vy = Math.Min(v2, l1.Y)

        If vx >= vy Then Return 0

        Return vy - vx

    End Function

    ''' <summary>
    ''' Requires direction dot product of at least 0.98 in magnitude, and both ends of m's first
    ''' piece within 10 units (squared 100) of this line.
    ''' </summary>
    Public Function IsParallel(m As MLine)
        If Math.Abs(Direction.DotProduct(m.Direction)) < 0.98 Then Return False

        If Projections.Count = 0 Or m.Projections.Count = 0 Then Return False

        Dim mp = m.StartPoint + m.Direction * m.Projections(0).X
        Dim p = StartPoint + Direction * Direction.DotProduct(mp - StartPoint)
        If (p - mp).LengthSqrd > 100 Then Return False

        mp = m.StartPoint + m.Direction * m.Projections(0).Y
        p = StartPoint + Direction * Direction.DotProduct(mp - StartPoint)
        If (p - mp).LengthSqrd > 100 Then Return False

        Return True
    End Function

    Public ReadOnly Property Text1 As String
        Get
            Dim s As String = ""
            For n = 0 To Projections.Count - 1

                Dim p = Projections(n)
                ' Pieces of 10 units or less are treated as used up and left out of the text.
                Dim b As Integer = Math.Abs(p.Y - p.X)
                If b > 10 Then
                    Dim b1 As Double = b
                    b1 = Math.Round(b1 / 1000, 3)
                    s &= If(s = "", "", "+") & b1
                End If

            Next
            Return s
        End Get
    End Property

End Structure

''' <summary>
''' One deduction: an overlap length and the lower height it is multiplied by, both shown in
''' thousandths rounded to three places.
''' </summary>
Public Structure MBCEN

    Public OverlapLength As Integer
    Public ToHeight As Integer

    Public Sub New(na As Integer, nb As Integer)
        OverlapLength = na
        ToHeight = nb
    End Sub

    Public ReadOnly Property A_String As String
        Get
            Dim h As Double = OverlapLength
            h = Math.Round(h / 1000, 3)
            Return h.ToString
        End Get
    End Property

    Public ReadOnly Property B_String As String
        Get
            Dim h As Double = ToHeight
            h = Math.Round(h / 1000, 3)
            Return h.ToString
        End Get
    End Property

End Structure


''' <summary>
''' Previews an axis-aligned rectangle between the fixed corner UPT and the moving point outPt.
''' </summary>
Public Class MBLineJaoXianJig

    Inherits DrawJig

    Private m_Pt As Point3d
    Public outPt As Point3d
    Private UPT As Point3d

    Sub New(pt As Point3d)
        UPT = pt
    End Sub

    Protected Overrides Function WorldDraw(draw As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean

        Dim xmin As Double = Math.Min(outPt.X, UPT.X)
        Dim ymin As Double = Math.Min(outPt.Y, UPT.Y)
        Dim xmax As Double = Math.Max(outPt.X, UPT.X)
        Dim ymax As Double = Math.Max(outPt.Y, UPT.Y)

        Using p As New Polyline

            p.AddVertexAt(0, New Point2d(xmin, ymin), 0, 0, 0)
            p.AddVertexAt(1, New Point2d(xmin, ymax), 0, 0, 0)
            ' Inserting at 0, 1, 0, 1 leaves the order (xmax,ymax), (xmax,ymin), (xmin,ymin),
            ' (xmin,ymax), which still walks the four corners in turn.
            p.AddVertexAt(0, New Point2d(xmax, ymax), 0, 0, 0)
            p.AddVertexAt(1, New Point2d(xmax, ymin), 0, 0, 0)

            p.Closed = True
            p.ColorIndex = 7

            draw.Geometry.Draw(p)

        End Using

        Return True
    End Function

    Protected Overrides Function Sampler(prompts As Autodesk.AutoCAD.EditorInput.JigPrompts) As Autodesk.AutoCAD.EditorInput.SamplerStatus

        Dim ed = 文档.Editor
        Dim m = ed.CurrentUserCoordinateSystem
        Dim opt = New JigPromptPointOptions(vbLf & "指定下一点 ")
        opt.UserInputControls = UserInputControls.AcceptOtherInputString
        ' UPT is taken into world space for the rubber-band base point, and the acquired point is
        ' mapped back with the inverse matrix, so both corners share one frame.
        opt.BasePoint = UPT.TransformBy(m)
        opt.UseBasePoint = True
        opt.Cursor = CursorType.NoSpecialCursor
        Dim kpt = prompts.AcquirePoint(opt)
        Dim p = kpt.Value
        If kpt.Status = PromptStatus.Cancel Then
            Return SamplerStatus.Cancel
        ElseIf m_Pt = p Then
            Return SamplerStatus.NoChange
        Else
            m_Pt = p
            Me.outPt = m_Pt.TransformBy(m.Inverse)
            Return SamplerStatus.OK
        End If

    End Function

End Class
