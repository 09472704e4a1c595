' Builds closed polylines that carry extended data under one application name, and rebuilds such
' polylines from a region. The region is exploded and its line segments are stitched into chains
' of Brept nodes. A chain grows from either end wherever a segment endpoint lies within 2 units of
' it. The finished chain is then walked into a new polyline, which copies three entries from the
' source's extended data and gets a fresh text point. GetRegion turns a polyline into a region,
' and SetTextMove shifts the stored text point. All of these methods index the extended data
' layout that CreatePolyline writes.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
''' <summary>
''' Node of a doubly linked vertex chain, linked to its PreviousNode and NextNode.
''' </summary>
Public Class Brept
    Public Point As Point2d
    Public Bulge As Double
    Public PreviousNode As Brept
    Public NextNode As Brept
    ''' <summary>
    ''' Points count as similar when X and Y each differ by less than 2. For example, (0,0) matches
    ''' (1.9,1.9) but not (2,0). Any Z value is ignored.
    ''' </summary>
    Public Function Similar(ByVal bp As Brept) As Boolean
        If Math.Abs(bp.Point.X - Point.X) >= 2 OrElse Math.Abs(bp.Point.Y - Point.Y) >= 2 Then Return False
        Return True
    End Function
    Public Function Similar(ByVal bp As Point3d) As Boolean
        If Math.Abs(bp.X - Point.X) >= 2 OrElse Math.Abs(bp.Y - Point.Y) >= 2 Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Both links are set here, so the chain stays consistent in both directions; LinkNext mirrors
    ''' this.
    ''' </summary>
    Public Sub LinkPrevious(ByVal bp As Brept)
        PreviousNode = bp
        bp.NextNode = Me
    End Sub
    Public Sub LinkNext(ByVal bp As Brept)
        NextNode = bp
        bp.PreviousNode = Me
    End Sub
End Class
Public Class MBClass
    Sub New()

    End Sub
    Sub New(ByVal pl As Polyline)

    End Sub
    ''' <summary>
    ''' At least one point is required, because ps(0) is read. Each point becomes a straight vertex.
    ''' </summary>
    Shared Function CreatePolyline(ByVal n As String, ByVal h As Integer, ByVal tp As Integer, ByVal ParamArray ps() As Point2d) As Polyline
        Dim PL As New Polyline
        Dim id As Integer = 0
        For id = 0 To ps.Length - 1
            PL.AddVertexAt(id, ps(id), 0, 0, 0)
        Next
        ' The first point is appended again only when the last point lies more than 10 units away
        ' from it in X or Y. A last point of (5,3) against a first point of (0,0) adds nothing.
        Dim V2d As Vector2d = ps(0) - ps(ps.Length - 1)
        If Math.Abs(V2d.X) > 10 OrElse Math.Abs(V2d.Y) > 10 Then
            PL.AddVertexAt(id, ps(0), 0, 0, 0)
        End If
        PL.Closed = True
        ' The layout is: index 0 holds the application name, 1 and 2 hold the fixed 30 and 1, 3
        ' holds tp, 4 holds n, 5 holds h, and 6 holds the text point.
        Dim ers As New ResultBuffer
        ers.Add(New TypedValue(1001, "fenvilix"))
        ers.Add(New TypedValue(1070, 30))
        ers.Add(New TypedValue(1070, 1))
        ers.Add(New TypedValue(1070, tp))
        ers.Add(New TypedValue(1000, n))
        ers.Add(New TypedValue(1070, h))
        ' The text point is computed after every vertex exists, so the extents cover the whole
        ' outline.
        ers.Add(New TypedValue(1012, GetTextPoint(PL, tp)))
        PL.XData = ers
        PL.SetDatabaseDefaults()
        Return PL
    End Function
    ''' <summary>
    ''' Rebuilds the extended data, keeping entries 3 to 5 and replacing the text point with the old
    ''' one plus offset. The polyline must be open for write.
    ''' </summary>
    Shared Sub SetTextMove(ByVal pl As Polyline, ByVal offset As Vector3d)
        Using ts As Transaction = 数据库.TransactionManager.StartTransaction
            Dim ers = pl.XData
            ' Index 6 is the text point in the layout that CreatePolyline writes.
            Dim tp As Point3d = CType(ers(6).Value, Point3d)
            tp += offset
            Dim nrbs As New ResultBuffer
            nrbs.Add(New TypedValue(1001, "fenvilix"))
            nrbs.Add(New TypedValue(1070, 30))
            nrbs.Add(New TypedValue(1070, 1))
            nrbs.Add(ers(3))
            nrbs.Add(ers(4))
            nrbs.Add(ers(5))
            nrbs.Add(New TypedValue(1012, tp))
            pl.XData = nrbs
            ts.Commit()
        End Using
    End Sub
    ''' <summary>
    ''' Returns Nothing when the region explodes into nothing. Nested regions are converted
    ''' recursively, and their polylines are added to the result.
    ''' </summary>
    Shared Function CreatePolyline(ByVal pl As Polyline, ByVal R As Region) As List(Of Polyline)
        Dim Lines As New DBObjectCollection
        R.Explode(Lines)
        If Lines.Count = 0 Then
            Return Nothing
        End If
        Dim StartNode As Brept = Nothing
        Dim EndNode As Brept = Nothing
        ' Attaches the first Line that touches the chain, checking the end node before the start
        ' node. The segment's far endpoint becomes the new node, and the segment is removed from
        ' Lines. Returns False when no Line touches the chain, which ends that chain.
        Dim TryExtendChain = Function()
                                 For i As Integer = 0 To Lines.Count - 1
                                     If TypeOf Lines(i) Is Line Then
                                         Dim v As Line = CType(Lines(i), Line)
                                         If EndNode.Similar(v.StartPoint) Then
                                             Dim bp As New Brept(v.EndPoint)
                                             EndNode.LinkNext(bp)
                                             EndNode = bp
                                             Lines.RemoveAt(i)
                                             Return True
                                         ElseIf EndNode.Similar(v.EndPoint) Then
                                             Dim bp As New Brept(v.StartPoint)
                                             EndNode.LinkNext(bp)
                                             EndNode = bp
                                             Lines.RemoveAt(i)
                                             Return True
                                         ElseIf StartNode.Similar(v.StartPoint) Then
                                             Dim bp As New Brept(v.EndPoint)
                                             StartNode.LinkPrevious(bp)
                                             StartNode = bp
                                             Lines.RemoveAt(i)
                                             Return True
                                         ElseIf StartNode.Similar(v.EndPoint) Then
                                             Dim bp As New Brept(v.StartPoint)
                                             StartNode.LinkPrevious(bp)
                                             StartNode = bp
                                             Lines.RemoveAt(i)
                                             Return True
                                         End If
                                     End If
                                 Next
                                 Return False
                             End Function
        Dim pLS As New List(Of Polyline)
        Do While Lines.Count > 0
            StartNode = Nothing
            EndNode = Nothing
            ' Discards leading objects that are not Lines, recursing into regions, until a Line
            ' seeds a new chain with its two endpoints.
            Do While Lines.Count > 0
                Dim typv0 As Object = Lines(0)
                If TypeOf typv0 Is Region Then
                    pLS.AddRange(CreatePolyline(pl, CType(typv0, Region)))
                ElseIf TypeOf typv0 Is Line Then
                    Dim v = CType(typv0, Line)
                    StartNode = New Brept(v.StartPoint)
                    EndNode = New Brept(v.EndPoint)
                    StartNode.LinkNext(EndNode)
                    Lines.RemoveAt(0)
                    Exit Do
                End If
                Lines.RemoveAt(0)
            Loop
            ' When no Line was found, Lines is empty and the outer loop ends.
            If StartNode Is Nothing Then Continue Do
            Do While Lines.Count > 0
                If Not TryExtendChain() Then Exit Do
            Loop
            ' A chain that is still only its seed segment produces no polyline.
            If StartNode.NextNode.Equals(EndNode) Then Continue Do
            Dim plx As New Polyline
            Dim idx As Integer = 0
            ' Walks from the start node along the NextNode links, adding one vertex per node.
            Do While Not StartNode Is Nothing
                plx.AddVertexAt(idx, StartNode.Point, 0, 0, StartNode.Bulge)
                StartNode = StartNode.NextNode
                idx += 1
            Loop
            plx.Closed = True
            ' The source polyline must carry extended data in the CreatePolyline layout, since
            ' entries 3 to 5 are copied by position.
            Dim xers = pl.XData
            Dim ers As New ResultBuffer
            ers.Add(New TypedValue(1001, "fenvilix"))
            ers.Add(New TypedValue(1070, 30))
            ers.Add(New TypedValue(1070, 1))
            ers.Add(xers(3))
            ers.Add(xers(4))
            ers.Add(xers(5))
            ' The text point is recomputed from the new outline rather than copied from the
            ' source.
            ers.Add(New TypedValue(1012, GetTextPoint(plx, xers(3).Value)))
            plx.XData = ers
            plx.SetDatabaseDefaults()
            pLS.Add(plx)
        Loop
        Return pLS
    End Function
    ''' <summary>
    ''' Rejects polylines with fewer than 2 vertices or an area below 200. Otherwise returns the
    ''' first region built, or Nothing when none is built or region creation throws.
    ''' </summary>
    Shared Function GetRegion(ByVal pl As Polyline) As Region
        If pl.NumberOfVertices < 2 OrElse pl.Area < 200 Then Return Nothing
        Dim reg As Region
        Dim cs As New DBObjectCollection
        cs.Add(pl)
        Try
            Dim rns As DBObjectCollection = Region.CreateFromCurves(cs)
            If rns.Count = 0 Then
                Return Nothing
            Else
                reg = CType(rns(0), Region)
            End If
        Catch

            Return Nothing
        End Try
        Return reg
    End Function
    ''' <summary>
    ''' Takes the centre of the bounding box as an offset from the first vertex, with Z dropped. For
    ''' example, extents (0,0)-(10,4) with a first vertex at (2,0) give (3,2,0).
    ''' </summary>
    Shared Function GetTextPoint(ByVal pl As Polyline, ByVal id As Integer) As Point3d
        Dim ee = pl.GeometricExtents
        Dim v3d As Vector3d = (ee.MaxPoint - ee.MinPoint) / 2
        Dim cpt As Point3d = ee.MinPoint + v3d
        v3d = cpt - pl.GetPoint3dAt(0)
        Return New Point3d(v3d.X, v3d.Y, 0)
    End Function
End Class
