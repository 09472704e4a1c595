' Builds an "E计算" pull-down menu and toolbar via late-bound COM calls on the first menu group of
' COM_Application. Each item or button sends a command string to the command line. Toolbar bitmaps
' are saved once from resources into a Toolbmp folder beside the DLL, and the toolbar position
' comes from saved settings.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput

Public Class MenuGroup

    Public Shared Sub AddMenu()
        ' Any failure jumps to the end, leaving whatever items were already added.
        On Error GoTo line

        Dim MenuGroup1 As Object
        Dim MenuGroups1 As Object
        Dim Menus1 As Object
        Dim Menu1 As Object, Menu2 As Object, Menu3 As Object, Menu4 As Object, Menu5 As Object, Menu6 As Object

        MenuGroups1 = COM_Application.MenuGroups
        MenuGroup1 = MenuGroups1.Item(0)
        Menus1 = MenuGroup1.Menus
        Menu1 = Menus1.Add("E计算")

        ' Count + 1 appends; the trailing space in each macro acts as Enter.
        Menu2 = Menu1.AddMenuItem(Menu1.Count + 1, "钢筋工具", "_AddGangJingTooLForm ")
        Menu2.HelpString = "钢筋工具"

        Menu3 = Menu1.AddMenuItem(Menu1.Count + 1, "图层管理", "_ADDLAYERMANAGE ")
        Menu3.HelpString = "图层管理"

        Menu4 = Menu1.AddSubMenu(Menu1.Count + 1, "工具")
        Menu5 = Menu4.AddMenuItem(0, "强力分解块", "_EFENJIAIWAIBUKUAI ")
        Menu5.HelpString = "强力分解块"
        Menu6 = Menu4.AddMenuItem(1, "打开多重块", "_ETZPOJIAI ")
        Menu6.HelpString = "打开多重块"

        Menu2 = Menu1.AddMenuItem(Menu1.Count + 1, "图形传输", "_EJT ")
        Menu2.HelpString = "图形传输"
        Menu2 = Menu1.AddMenuItem(Menu1.Count + 1, "模板计算", "_AddMBTOOLForm ")
        Menu2.HelpString = "模板计算"
        Menu2 = Menu1.AddMenuItem(Menu1.Count + 1, "复制到剪贴板", "_ECP ")
        Menu2.HelpString = "复制到剪贴板"
        ' The menu becomes visible only once it is inserted into the menu bar.
        Menu1.InsertInMenuBar(COM_Application.MenuBar.Count + 1)
line:
    End Sub


    Public Shared Function AddToolbarFF()
        ' Errors while saving bitmaps are ignored; AddToolButton then adds buttons without images.
        Try
            Dim pp As String = GetDLLPath() & "\Toolbmp"
            If Not IO.Directory.Exists(pp) Then IO.Directory.CreateDirectory(pp)
            If Not IO.File.Exists(pp & "\m1.bmp") Then
                My.Resources.m1.Save(pp & "\m1.bmp")
            End If

            If Not IO.File.Exists(pp & "\m2.bmp") Then
                My.Resources.m2.Save(pp & "\m2.bmp")
            End If
        Catch
        End Try

        Dim MenuGroup1 As Object
        Dim MenuGroups1 As Object
        Dim Toolbars1 As Object
        Dim Toolbar1 As Object
        MenuGroups1 = COM_Application.MenuGroups
        MenuGroup1 = MenuGroups1.Item(0)
        Toolbars1 = MenuGroup1.Toolbars
        Toolbar1 = Toolbars1.Add("E计算")

        AddToolButton(Toolbar1, "合并", "多条钢筋合并为缩尺", "SteelLineToolCoomM", "m1.bmp")
        AddToolButton(Toolbar1, "属性字转换", "属性文字转单行文字", "ECATTDEF", "m2.bmp")
        AddToolButton(Toolbar1, "天正字转换", "天正文字转单行文字", "GOTCHTEXT", "m2.bmp")

        ' Values below 4 are passed to Dock; anything else floats at the saved Left/Top. A missing
        ' setting gives 0 and docks.
        Dim di As Integer = Val(Settings_Default("Toolbar", "Dock"))
        If di < 4 Then
            Toolbar1.Dock(di)
        Else
            Toolbar1.Left = Val(Settings_Default("Toolbar", "Left"))
            Toolbar1.Top = Val(Settings_Default("Toolbar", "Top"))
        End If
        Toolbar1.Visible = True

        Return Toolbar1
    End Function

    Private Shared Function AddToolButton(ByVal Toolbar As Object, ByVal name As String, ByVal bz As String, ByVal coom As String, ByVal im As String)
        ' The two Chr(3) characters cancel any running command, and the "_" prefix is added before
        ' the command name.
        Dim MacroStr As String = Chr(3) + Chr(3) + "_" + coom + " "

        Dim T As Object = Toolbar.AddToolbarButton("", name, bz, MacroStr)
        Dim im3 As String = GetDLLPath() & "/Toolbmp/" & im
        If System.IO.File.Exists(im3) Then
            T.SetBitmaps(im3, im3)
        End If
        Return T
    End Function

End Class
