Imports Peach
Public Class Scratch
    Private Sub Go(name As String, prep As Action, cmds As String(), ParamArray answers() As String)
        Start()
        Host.Run("AddGangJingTooLForm")
        With 钢筋工具.设置
            .SpacingSpec = "C10@200" : .LeftHook = "150" : .RightHook = "150" : .TextHeight = 250
            .接头长度 = "35*d" : .原材长度 = 9000 : .WallHeight = 3000 : .RowCount = 2 : .StartStepDistance = 50
        End With
        If prep IsNot Nothing Then prep()
        Script(answers)
        For Each c In cmds
            Host.Run(c)
        Next
        System.IO.File.WriteAllText("/tmp/scratch_" & name & ".txt", String.Join(Microsoft.VisualBasic.vbLf, Host.Messages.Where(Function(m) Not m.StartsWith("menu"))) & Microsoft.VisualBasic.vbLf & String.Join(";", Dialogs) & Microsoft.VisualBasic.vbLf & Host.Dump())
    End Sub
    Shared Sub L(x1#, y1#, x2#, y2#)
        Db.ModelSpace.AppendEntity(New Line(New Point3d(x1, y1, 0), New Point3d(x2, y2, 0)))
    End Sub
    <Fact> Public Sub Walls()
        Go("wallh", Nothing, {"QiangBuZiSuiPing"}, "point 0,0", "point 12000,0", "cancel")
    End Sub
    <Fact> Public Sub Special()
        Go("special", Sub()
                          L(0, 0, 4000, 0) : L(4000, 0, 5000, 3000) : L(5000, 3000, 0, 3000) : L(0, 3000, 0, 0)
                      End Sub, {"GangJingToolYixing"}, "pick 2000,0", "pick 2000,3000", "pick 0,1500", "pick 4500,1500", "point 1000,-100", "point 1000,3100", "cancel")
    End Sub
    <Fact> Public Sub Edits()
        Go("edits", Nothing, {"AddGangJingTooLForm", "GangJingToolZhiYuBuJing", "SteelLineToolCoomA", "SteelLineToolCoomF", "SteelLineToolCoomH", "SteelLineToolCoomG", "explode", "grip"},
           "point 0,0", "point 12000,0", "point 1000,-500", "point 1000,500", "cancel",
           "pick 100,0", "cancel",
           "int 300", "pick 100,0", "cancel",
           "pick 5000,0", "cancel",
           "point 3000,0", "cancel",
           "select 43", "pick 6000,0", "int 0", "point 100,0")
    End Sub
    <Fact> Public Sub Wall()
        Go("wall", Nothing, {"ADDWALLMANAGE", "Thearrangementofthewall", "AddNewWall", "SelectObjectsOnscreenx", "QiangLineToolCoomA", "SteelQiangWangou"},
           "point 0,0", "point 6000,0", "cancel",
           "point 1000,0", "point 1000,3000", "cancel", "cancel",
           "window -1000,-1000 8000,8000",
           "pick 25,150", "cancel",
           "string 200", "pick 25,150", "cancel")
    End Sub
    <Fact> Public Sub Slab()
        Go("slab", Sub()
                       L(0, 0, 6000, 0) : L(6000, 0, 6000, 4000) : L(6000, 4000, 0, 4000) : L(0, 4000, 0, 0)
                       平板计算.板属性.规格间距 = "C8@200 C10@150"
                   End Sub, {"AddGangJingTooLForm", "GangJingToolPinBanBuJingA", "GangJingToolPinBanBuJingB", "GangJingToolPinBanBuJingC"},
           "window -100,-100 6100,4100", "cancel",
           "window -100,-100 6100,4100", "cancel",
           "point 0,0", "point 6000,0", "cancel")
    End Sub
    Public Sub Raft()
        Go("raft", Nothing, {"JiChuGangJingToolCoomA", "JiChuGangJingToolCoomB", "JiChuGangJingToolCoomC", "JiChuGangJingToolCoomF"},
           "point 0,0", "point 20000,0", "point 20000,10000", "point 0,10000", "cancel",
           "window -100,-100 20100,10100",
           "point 5000,-100", "point 5000,10100", "cancel",
           "string 1000", "pick 0,100", "cancel")
    End Sub
    <Fact> Public Sub PileCap()
        Go("pile", Sub()
                       L(0, 0, 2000, 0) : L(2000, 0, 2000, 1500) : L(2000, 1500, 0, 1500) : L(0, 1500, 0, 0)
                       CtForm_Tool.Settings.XDirectionBar = "C16@150" : CtForm_Tool.Settings.YDirectionBar = "C16@150" : CtForm_Tool.Settings.CoverThickness = 50
                   End Sub, {"AddGangJingTooLForm", "CtFormToolA", "CtFormToolB"},
           "point 0,0", "point 2000,1500", "cancel",
           "window -100,-100 2100,1600")
    End Sub
    <Fact> Public Sub Layers()
        Go("layers", Sub()
                         AddLayer("A1") : Dim x As New Line(New Point3d(0, 0, 0), New Point3d(100, 0, 0)) : x.Layer = "A1" : Db.ModelSpace.AppendEntity(x)
                     End Sub, {"ADDLAYERMANAGE", "SelectLayersHideAll", "LayersHideAll", "SelectLayersUnlockAll", "LayersUnlockAll", "LayersExplodeArea", "LayersExplodeAreaPoint"},
           "pick 50,0", "pick 50,0", "point 0,0", "point 1000,0", "point 1000,1000", "string ", "point 500,500")
    End Sub
    <Fact> Public Sub Formwork()
        Go("formwork", Nothing, {"AddMBTOOLForm", "MBTOOLWRALLAA", "MBTOOLWRALLBA", "MBTOOLWRALLD", "MBTOOLWRALLGG", "EMBLineToSolid", "MBTOOLWRALLHH"},
           "point 0,0", "point 3000,0", "point 3000,2000", "point 0,2000", "cancel", "cancel",
           "point -1000,-1000", "point 5000,4000", "cancel",
           "window -2000,-2000 6000,6000",
           "window -2000,-2000 6000,6000",
           "window -2000,-2000 6000,6000",
           "window -2000,-2000 6000,6000")
    End Sub
End Class
