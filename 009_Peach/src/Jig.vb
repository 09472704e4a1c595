' Provides three interactive AutoCAD jigs that preview geometry while the user picks points: a
' growing polyline, an axis-aligned rectangle and a single line segment. PolyLineJig edits the
' vertices of the polyline it owns, and the caller steps it through AddDummyVertex,
' RemoveDummyVertex and GetPointS between drags. ElRecJig and LineRecJig own no entity. Their
' Sampler stores the picked point, converted out of the current UCS, in the public outPt, and
' WorldDraw builds a throwaway polyline from the fixed start point and outPt on every redraw.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports System.Math


''' <summary>
''' Update always moves the last vertex, so every vertex before it stays fixed and only the final
''' one follows the cursor.
''' </summary>
Public Class PolyLineJig
    Inherits EntityJig
    ''' <summary>
    ''' Holds the latest accepted cursor point, which Update copies into the last vertex.
    ''' </summary>
    Private tempPoint As Point3d
    Private plane As Plane
    ''' <summary>
    ''' Start and end width applied to every vertex this jig adds.
    ''' </summary>
    Private LW As Double
    Private Message As String
    Private Closed As Boolean

    ''' <summary>
    ''' The normal is the world Z axis transformed by the UCS matrix, so the polyline and the
    ''' projection plane lie in the current UCS's XY plane through the world origin.
    ''' </summary>
    Public Sub New(ByVal ucs As Matrix3d, ByVal w As Double, ByVal c As Int32, ByVal sed As Boolean, ByVal m As String)
        MyBase.New(New Polyline())
        Message = m
        LW = w
        '声明属性
        Dim p0 As Point3d, normal As Vector3d
        p0 = New Point3d(0, 0, 0)
        normal = New Vector3d(0, 0, 1)
        normal = normal.TransformBy(ucs)
        '平面
        plane = New Plane(p0, normal)
        '设置预实体
        Dim pl As Polyline = Entity
        pl.SetDatabaseDefaults()
        pl.Normal = normal
        ' Seeds the first tracked vertex, so Sampler starts with one vertex and shows the
        ' start-point prompt.
        AddDummyVertex()
        pl.ColorIndex = c
        pl.Closed = sed
    End Sub

    Protected Overloads Overrides Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus

        '新建一个PromptPointResult
        Dim jigOpts As JigPromptPointOptions = New JigPromptPointOptions()

        ' Typed strings come back as a non-OK status, which Sampler turns into Cancel.
        jigOpts.UserInputControls = UserInputControls.AcceptOtherInputString

        '设置jig的属性
        Dim p As Polyline = Entity
        ' The vertex count picks the prompt: one vertex asks for the start point, more ask for the
        ' next point, and zero cancels.
        If p.NumberOfVertices = 1 Then
            jigOpts.Message = vbLf & "指定" & Message & "起点: " '\n = vbLf
        ElseIf p.NumberOfVertices > 1 Then
            jigOpts.Message = vbLf & "指定" & Message & "下一点: " '\n = vbLf
        Else  'p.numVertices = 0
            Return SamplerStatus.Cancel
        End If

        '第一步获取2d点
        Dim dres As PromptPointResult = prompts.AcquirePoint(jigOpts)

        '第二步 把用户选择的2dpoint作为属性付给实体
        If dres.Status = PromptStatus.OK Then
            '如果用户选择的点和前一步选择的一样，返回nochange
            If tempPoint = dres.Value Then
                Return SamplerStatus.NoChange
            Else
                tempPoint = dres.Value
                Return SamplerStatus.OK
            End If
        Else
            Return SamplerStatus.Cancel
        End If
    End Function

    '第三步更新实体
    Protected Overrides Function Update() As Boolean
        Dim p As Polyline = Entity
        ' Projects the 3D pick onto the UCS plane to get the 2D vertex coordinate.
        p.SetPointAt(p.NumberOfVertices - 1, tempPoint.Convert2d(plane))
        Return True
    End Function

    Public Function GetEntity() As Entity
        Return Entity
    End Function

    ''' <summary>
    ''' Returns the vertices as {X, Y} pairs. With only one vertex, the list is empty.
    ''' </summary>
    Public Function GetPointS() As List(Of Double())
        Dim point As New List(Of Double())
        Dim p As Polyline = Entity
        Dim num As Integer = p.NumberOfVertices
        If num > 1 Then
            For i As Integer = 0 To num - 1
                Dim cc As Point2d = p.GetPoint2dAt(i)
                point.Add(New Double() {cc.X, cc.Y})
            Next
        End If
        Return point
    End Function

    ''' <summary>
    ''' Appends a vertex at (0,0). Because Update targets the last index, this fixes the previously
    ''' tracked vertex and starts tracking the new one.
    ''' </summary>
    Public Sub AddDummyVertex()
        Dim p As Polyline = Entity
        p.AddVertexAt(p.NumberOfVertices, New Point2d(0, 0), 0, LW, LW)
    End Sub

    ''' <summary>
    ''' Drops the trailing tracked vertex but never the only one.
    ''' </summary>
    Public Sub RemoveDummyVertex()
        Dim p As Polyline = Entity
        If p.NumberOfVertices > 1 Then
            p.RemoveVertexAt(p.NumberOfVertices - 1)
        End If
    End Sub
End Class

Public Class ElRecJig
    Inherits DrawJig
    ''' <summary>
    ''' S_Pt is the fixed corner or start point. m_Pt is the raw pick, used to detect an unchanged
    ''' cursor.
    ''' </summary>
    Private m_Pt As Point3d, S_Pt As Point3d
    Public outPt As Point3d
    Private LW As Double
    Private Message As String
    Private CI As Int32

    Public Sub New(ByVal SPt As Point3d, ByVal w As Double, ByVal c As Int32, ByVal m As String)
        S_Pt = SPt
        LW = w
        CI = c
        Message = m
    End Sub

    Protected Overloads Overrides Function WorldDraw(ByVal draw As WorldDraw) As Boolean '这个函数内容可以自己设置
        Dim x1, x2, y1, y2 As Double
        ' Min/max normalise the corners. For example, S_Pt (5,2) and outPt (1,4) give x1=1, y1=2,
        ' x2=5, y2=4, and vertices (1,2),(1,4),(5,4),(5,2).
        x1 = {S_Pt.X, outPt.X}.Min
        y1 = {S_Pt.Y, outPt.Y}.Min
        x2 = {S_Pt.X, outPt.X}.Max
        y2 = {S_Pt.Y, outPt.Y}.Max

        Dim pl As New Polyline()
        pl.SetDatabaseDefaults()
        pl.Closed = True
        pl.AddVertexAt(0, New Point2d(x1, y1), 0, LW, LW)
        pl.AddVertexAt(1, New Point2d(x1, y2), 0, LW, LW)
        pl.AddVertexAt(2, New Point2d(x2, y2), 0, LW, LW)
        pl.AddVertexAt(3, New Point2d(x2, y1), 0, LW, LW)
        draw.SubEntityTraits.Color = CShort(CI)
        draw.Geometry.Polyline(pl, 0, 4)
        ' The polyline exists only for this draw call and is disposed each redraw.
        pl.Dispose()

        Return True
    End Function

    Protected Overloads Overrides Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus
        Dim ucs As Matrix3d = 文档.Editor.CurrentUserCoordinateSystem

        '弹出拾取点用户界面，该方法设置提示和拾取点的其他选项
        Dim ppo As New JigPromptPointOptions(vbLf & Message)
        ppo.UserInputControls = UserInputControls.AcceptOtherInputString
        ppo.Cursor = CursorType.Crosshair
        '弹出提示，获取点，并返回提示结果
        Dim ppr As PromptPointResult = prompts.AcquirePoint(ppo)
        Dim Pt As Point3d = ppr.Value
        ' Only Cancel ends the drag. Other statuses go on to compare ppr.Value.
        If ppr.Status = PromptStatus.Cancel Then
            Return SamplerStatus.Cancel
        End If
        ' The comparison uses the untransformed pick, while outPt holds the pick multiplied by the
        ' inverse UCS matrix.
        If Not m_Pt = Pt Then
            m_Pt = Pt
            outPt = m_Pt.TransformBy(ucs.Inverse)
            Return SamplerStatus.OK
        Else
            Return SamplerStatus.NoChange
        End If
    End Function

End Class

Public Class LineRecJig
    Inherits DrawJig
    Private m_Pt As Point3d, S_Pt As Point3d
    Public outPt As Point3d
    Private LW As Double
    Private Message As String
    Private CI As Int32

    Public Sub New(ByVal SPt As Point3d, ByVal w As Double, ByVal c As Int32, ByVal m As String)
        S_Pt = SPt
        LW = w
        CI = c
        Message = m
    End Sub

    Protected Overloads Overrides Function WorldDraw(ByVal draw As WorldDraw) As Boolean '这个函数内容可以自己设置

        Dim pl As New Polyline()
        pl.SetDatabaseDefaults()
        pl.AddVertexAt(0, New Point2d(S_Pt.X, S_Pt.Y), 0, LW, LW)
        pl.AddVertexAt(1, New Point2d(outPt.X, outPt.Y), 0, LW, LW)
        draw.SubEntityTraits.Color = CShort(CI)
        draw.Geometry.Polyline(pl, 0, 1)
        pl.Dispose()

        Return True
    End Function

    Protected Overloads Overrides Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus
        Dim ucs As Matrix3d = 文档.Editor.CurrentUserCoordinateSystem

        Dim ppo As New JigPromptPointOptions(vbLf & Message)
        ppo.UserInputControls = UserInputControls.AcceptOtherInputString
        ppo.Cursor = CursorType.Crosshair
        ' With the base point set, the cursor shows a rubber-band line from S_Pt while picking.
        ppo.BasePoint = S_Pt
        ppo.UseBasePoint = True
        Dim ppr As PromptPointResult = prompts.AcquirePoint(ppo)
        Dim Pt As Point3d = ppr.Value
        If ppr.Status = PromptStatus.Cancel Then
            Return SamplerStatus.Cancel
        End If
        If Not m_Pt = Pt Then
            m_Pt = Pt
            outPt = m_Pt.TransformBy(ucs.Inverse)
            Return SamplerStatus.OK
        Else
            Return SamplerStatus.NoChange
        End If
    End Function

End Class
