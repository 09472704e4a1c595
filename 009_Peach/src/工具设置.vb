' Holds tool settings for a property grid and previews a drawn bar while the user drags. Each
' property of 工具设置 reads and writes one entry of Settings_Default under the "工具" section, so
' editing the grid changes that store directly. Some setters trim, reformat or reject values
' first. Hook and cover values that pass through the setters are gathered into WanList and
' BaoList, which the constructor creates empty. FreeJig keeps a fixed start point and two hook
' points, Sampler records the cursor as EndPoint, and WorldDraw rebuilds the polyline from the
' start to EndPoint on each redraw.
Imports System.ComponentModel                  '表示编译时属性说明的命名空间
Imports Autodesk.AutoCAD.DatabaseServices      '数据库命名空间
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

<Serializable()> Public Class 工具设置
    <DisplayName("编号"), Category("基本")>
    Property Number() As String
        Get
            Return Settings_Default("工具", "编号")
        End Get
        Set(ByVal value As String)
            Settings_Default("工具", "编号") = value.Trim
        End Set
    End Property
    <Category("基本"), DisplayName("规格间距"), Editor(GetType(PropertyEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Property SpacingSpec() As String
        Get
            Return Settings_Default("工具", "规格")
        End Get
        Set(ByVal value As String)
            ' The text is passed through OddsBet and its Text2 form is stored, so the getter
            ' returns that form rather than the raw input.
            Settings_Default("工具", "规格") = New OddsBet(value, True).Text2
        End Set
    End Property

    <DisplayName("左弯钩"), Category("基本"), Editor(GetType(WanGouEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Property LeftHook() As String
        Get
            Return Settings_Default("工具", "左钩")
        End Get
        Set(ByVal value As String)
            ' The outgoing value is added to WanList before it is replaced, and the new one after,
            ' so the list keeps both.
            AddWan(Settings_Default("工具", "左钩"))
            Settings_Default("工具", "左钩") = value
            AddWan(value)
        End Set
    End Property

    <DisplayName("右弯钩"), Category("基本"), Editor(GetType(WanGouEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Property RightHook() As String
        Get
            Return Settings_Default("工具", "右钩")
        End Get
        Set(ByVal value As String)
            AddWan(Settings_Default("工具", "右钩"))
            Settings_Default("工具", "右钩") = value.Trim
            AddWan(value)
        End Set
    End Property

    <DisplayName("保护层"), Category("其它"), Editor(GetType(WanGouEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Property ProtectiveLayer() As String
        Get
            Return Settings_Default("工具", "保护层")
        End Get
        Set(ByVal value As String)
            Settings_Default("工具", "保护层") = value
            ' Only the trimmed text is compared and added, so " 12" and "12" give one entry, while
            ' the stored setting keeps the untrimmed value.
            If Not BaoList.Contains(value.Trim) Then
                BaoList.Add(value.Trim)
            End If
        End Set
    End Property

    <DisplayName("字高"), Category("其它")>
    Property TextHeight() As Integer
        Get
            ' Val reads the leading number and gives 0 for empty or non-numeric text; the Double
            ' is then converted to Integer.
            Return Val(Settings_Default("工具", "字高"))
        End Get
        Set(ByVal value As Integer)
            Settings_Default("工具", "字高") = value
        End Set
    End Property

    <DisplayName("起步距"), Category("其它")>
    Property StartStepDistance() As Integer
        Get
            Return Val(Settings_Default("工具", "起步距"))
        End Get
        Set(ByVal value As Integer)
            Settings_Default("工具", "起步距") = value
        End Set
    End Property

    <Category("墙"), DisplayName("墙高")>
    Property WallHeight() As Integer
        Get
            Return Val(Settings_Default("工具", "墙高"))
        End Get
        Set(ByVal value As Integer)
            Settings_Default("工具", "墙高") = value
        End Set
    End Property
    <Category("墙"), DisplayName("排数")>
    Property RowCount() As Integer
        Get
            Return Val(Settings_Default("工具", "排数"))
        End Get
        Set(ByVal value As Integer)
            ' Only 2 or 3 are stored; any other value is dropped silently and the previous setting
            ' stays.
            If value > 1 And value < 4 Then
                Settings_Default("工具", "排数") = value
            End If

        End Set
    End Property
    <DisplayName("原材长度"), Category("接头"), Editor(GetType(WanGouEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Property 原材长度() As Integer
        Get
            Return Val(Settings_Default("工具", "原材长度"))
        End Get
        Set(ByVal value As Integer)
            ' Lengths of 1000 or less are ignored, e.g. 900 leaves the old length in place.
            If value > 1000 Then
                Settings_Default("工具", "原材长度") = value
            End If
        End Set
    End Property
    <DisplayName("接头类型"), Category("接头")>
    Property 接头类型() As 接头类型
        Get
            ' The stored text goes through Val and the number is converted to the 接头类型 enum, so
            ' unreadable text yields the member with value 0.
            Return Val(Settings_Default("工具", "接头类型"))
        End Get
        Set(ByVal value As 接头类型)
            Settings_Default("工具", "接头类型") = value
        End Set
    End Property
    <DisplayName("接头长度"), Category("接头")>
    Property 接头长度() As String
        Get
            Return Settings_Default("工具", "接头长度")
        End Get
        Set(ByVal value As String)
            Deformation(value)
            Settings_Default("工具", "接头长度") = value
        End Set
    End Property

    <DisplayName("伸入支座"), Category("异形板")>
    Property 伸入支座() As String
        Get
            Return Settings_Default("工具", "伸入支座")
        End Get
        Set(ByVal value As String)
            Deformation(value)
            Settings_Default("工具", "伸入支座") = value
        End Set
    End Property

    Sub New()
        WanList = New List(Of String)
        BaoList = New List(Of String)

    End Sub

    Public WanList As List(Of String)
    Public BaoList As List(Of String)
    Sub AddWan(ByVal S As String)
        S = S.Trim
        ' Text that is empty or whose leading number is 0 is skipped, e.g. "0" or "abc"; "135" is
        ' added once and later duplicates are ignored.
        If S = "" Then Exit Sub
        If Val(S) = 0 Then Exit Sub
        If Not WanList.Contains(S) Then
            WanList.Add(S)
        End If

    End Sub

End Class


''' <summary>
''' A drag jig that shows the bar from a fixed start point to the cursor, with its hooks, while the
''' user picks the next end point.
''' </summary>
Public Class FreeJig
    Inherits DrawJig
    Dim m_Pt As Point3d
    Dim S_Pt As Point3d
    Dim 左钩 As Point3d
    Dim 右钩 As Point3d
    Public EndPoint As Point3d

    Sub New(ByVal Pt As Point3d, ByVal lg As Point3d, ByVal rg As Point3d)
        S_Pt = Pt
        左钩 = lg
        右钩 = rg
    End Sub

    Protected Overrides Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus

        Dim Ed As Editor = 文档.Editor
        Dim TM As Matrix3d = Ed.CurrentUserCoordinateSystem
        Dim Opt As New JigPromptPointOptions("" & vbLf & "指定下一端点")
        Opt.UserInputControls = UserInputControls.AcceptOtherInputString
        Opt.Cursor = CursorType.Crosshair
        Opt.UseBasePoint = True
        Opt.BasePoint = S_Pt
        Dim Res As PromptPointResult = prompts.AcquirePoint(Opt)
        Dim TmpPt As Point3d = Res.Value
        If Res.Status = PromptStatus.Cancel Then
            Return SamplerStatus.Cancel
        ElseIf m_Pt <> TmpPt Then
            m_Pt = TmpPt
            ' EndPoint is the sampled point mapped by the inverse of the current UCS matrix, and
            ' WorldDraw draws to it.
            EndPoint = m_Pt.TransformBy(TM.Inverse)
            Return SamplerStatus.OK
        Else
            Return SamplerStatus.NoChange
        End If
    End Function

    Protected Overrides Function WorldDraw(ByVal draw As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean
        ' Before the first accepted sample, EndPoint is still the default origin.
        Dim Line As New X_LineD(S_Pt, EndPoint)
        Dim D As New CalSteelLine.Data(Line)
        ' The polyline exists only for display and is disposed when the Using block ends; every
        ' vertex from 0 to the last is drawn.
        Using L1 As Polyline = CalSteelLine.GetPolyline(D, 左钩, 右钩, {True, True})
            draw.Geometry.Polyline(L1, 0, L1.NumberOfVertices - 1)
        End Using

        ' True tells AutoCAD that drawing for this pass is complete.
        Return True
    End Function
End Class
