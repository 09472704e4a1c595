Imports Peach

Public Class BarTests
    <Fact>
    Public Sub SetWindowIconBuildsMenuOverrulesAndHooks()
        Start()
        Dim menu = Module1.COM_Application.MenuGroups.Item(0).Menus.Item("E计算")
        Assert.True(menu.OnMenuBar)
        Assert.Equal("_AddMBTOOLForm ", menu.Item(4).Macro)
        Assert.NotNull(OverruleLoader.theOverrule)
        Assert.True(CType(Db.RegAppTableId.GetObject(OpenMode.ForRead), RegAppTable).Has("fenvilix"))
    End Sub

    <Fact>
    Public Sub FreeBarIsDrawnWithXDataAndItsOverruleDrawsIt()
        Start()
        Host.Run("AddGangJingTooLForm")
        钢筋工具.设置.SpacingSpec = "C12@200"
        钢筋工具.设置.LeftHook = "150"
        钢筋工具.设置.RightHook = "150"
        钢筋工具.设置.TextHeight = 250
        Script("point 0,0", "point 6000,0", "point 1000,-500", "point 1000,500", "cancel")
        Host.Run("GangJingToolZhiYuBuJing")
        Dim bars = All(Of Line)().Where(Function(l) XD(l) IsNot Nothing).ToList
        Assert.Single(bars)
        Dim x = XD(bars(0))
        Assert.Equal(CShort(11), x(1).Value)
        Assert.Contains("C12", CStr(x(2).Value))
        Dim dump = Host.Dump()
        Assert.Contains("draw polyline", dump)
    End Sub
End Class
