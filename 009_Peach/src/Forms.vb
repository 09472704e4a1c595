Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices

' The palette pages and edit dialogs the plug-in opens, laid out in code.

''' <summary>A palette page: a property grid over the tool's settings and a button per command.</summary>
Public Class ToolPage
    Inherits UserControl
    Public ReadOnly Grid As New PropertyGrid With {.Dock = DockStyle.Fill, .ToolbarVisible = False}
    Protected ReadOnly Buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}

    Public Sub New()
        ' Grid is added before Buttons, so Buttons sits further back in the z-order and is docked
        ' first. It takes the bottom strip, and the Fill grid gets the rest. Pages that hide Grid
        ' use BringToFront on their own Fill panel for the same reason.
        Controls.Add(Grid)
        Controls.Add(Buttons)
    End Sub

    ''' <summary>A button that runs before() (when given) and then sends the command.</summary>
    Protected Function AddCommand(ByVal text As String, ByVal name As String, Optional ByVal before As Func(Of Boolean) = Nothing) As Button
        ' Tag keeps the command name on the button, and the click handler captures the same name.
        Dim b As New Button With {.Text = text, .Tag = name, .AutoSize = True}
        AddHandler b.Click, Sub()
                                ' A before check that returns False cancels the click and sends
                                ' nothing. Without a check, every click goes straight to
                                ' Command(name).
                                If before IsNot Nothing AndAlso Not before() Then Exit Sub
                                Command(name)
                            End Sub
        Buttons.Controls.Add(b)
        Return b
    End Function
End Class

''' <summary>Free bars, wall horizontal bars, special-shape bars and the schedule export.</summary>
Public Class GangJingTooLForm
    Inherits ToolPage
    Public Sub New()
        ' The grid edits the tool's shared settings object. The grid itself is also handed to the
        ' tool.
        Grid.SelectedObject = 钢筋工具.设置
        钢筋工具.Grid = Grid
        ' Each AddCommand call gives the button caption first and then the command name the button
        ' passes to Command.
        AddCommand("自由布筋", "GangJingToolZhiYuBuJing")
        AddCommand("墙水平筋", "QiangBuZiSuiPing")
        AddCommand("异形板筋", "GangJingToolYixing")
        AddCommand("钢筋导出", "GangJingTooLFormToolB")
    End Sub
End Class

''' <summary>Walls: layout, vertical bars, hook flips and the wall export.</summary>
Public Class 墙计算面板
    Inherits ToolPage
    Public Sub New()
        Grid.SelectedObject = 墙计算.设置
        墙计算.Grid = Grid
        AddCommand("布置墙", "Thearrangementofthewall")
        AddCommand("布置立筋", "AddNewWall")
        AddCommand("弯钩反向", "QiangLineToolCoomA")
        AddCommand("弯钩长度", "SteelQiangWangou")
        AddCommand("墙导出", "SelectObjectsOnscreenx")
    End Sub
End Class

''' <summary>Beams: the anchorage setting and the steel report of the selected beams.</summary>
Public Class LangForm
    Inherits ToolPage
    Public Sub New()
        Grid.SelectedObject = 梁分析.设置
        AddCommand("梁钢筋计算", "LangFengXIToolSelOut")
    End Sub
End Class

''' <summary>
''' Bar edits: the texts the edit commands read (hook, field and value, joint types and lengths,
''' text heights, stock lengths) and a button per edit.
''' </summary>
Public Class EditSteelLine
    Inherits ToolPage
    ''' <summary>
    ''' These defaults are what the edit commands get if the user changes nothing before clicking a
    ''' button that runs Apply.
    ''' </summary>
    Public ReadOnly EndPot As New TextBox With {.Text = "150"}
    Public ReadOnly Field As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Public ReadOnly Value As New TextBox
    Public ReadOnly LeftType As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Public ReadOnly LeftLength As New TextBox With {.Text = "35*d"}
    Public ReadOnly RightType As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Public ReadOnly RightLength As New TextBox With {.Text = "35*d"}
    Public ReadOnly Heights As New TextBox With {.Text = "250,250,250"}
    Public ReadOnly Stock As New TextBox With {.Text = "9000"}

    Public Sub New()
        Grid.Visible = False
        Dim t As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True}
        ' The three choices are indexes 0 to 2. Apply sends them as 2 to 4, and ShowText maps them
        ' back. For example, 说明 is index 1, goes out as FieldIndex 3, and an incoming i = 3
        ' selects 说明 again.
        Field.Items.AddRange({"规格", "说明", "编号"})
        Field.SelectedIndex = 0
        ' Both joint lists show the names of 接头类型 in declaration order, so SelectedIndex is the
        ' enum's position.
        For Each c In {LeftType, RightType}
            c.Items.AddRange([Enum].GetNames(GetType(接头类型)))
            c.SelectedIndex = 0
        Next
        ' names and boxes are paired by index and must stay the same length and order. With two
        ' columns, each pass fills one row with a label on the left and its box on the right.
        Dim names = {"端部", "修改", "内容", "接头", "接头长", "加接头", "加接头长", "字高", "原材长"}
        Dim boxes As Control() = {EndPot, Field, Value, LeftType, LeftLength, RightType, RightLength, Heights, Stock}
        For i = 0 To names.Length - 1
            t.Controls.Add(New Label With {.Text = names(i), .AutoSize = True})
            t.Controls.Add(boxes(i))
        Next
        Controls.Add(t)
        t.BringToFront()
        ' Buttons given Apply copy the page's texts into CalSteelLine before the command is sent.
        ' 延伸, 打断, 反向, 箍筋 and 炸开 send their command without copying. Apply always returns True, so
        ' it never cancels a click.
        AddCommand("端部", "SteelLineToolCoomA", AddressOf Apply)
        AddCommand("参数", "SteelLineToolCoomB", AddressOf Apply)
        AddCommand("编号", "SteelLineToolCoomBA", AddressOf Apply)
        AddCommand("改接头", "SteelLineToolCoomC", AddressOf Apply)
        AddCommand("加接头", "SteelLineToolCoomD", AddressOf Apply)
        AddCommand("字高", "SteelLineToolCoomE", AddressOf Apply)
        AddCommand("延伸", "SteelLineToolCoomF")
        AddCommand("打断", "SteelLineToolCoomG")
        AddCommand("反向", "SteelLineToolCoomH")
        AddCommand("重算", "SteelLineToolCoomI", AddressOf Apply)
        AddCommand("箍筋", "SteelLineToolCoomJ")
        AddCommand("炸开", "ZhangKaiGangJinComd")
        ' ShowText receives index and text pairs raised by CalSteelLine.onSetText.
        AddHandler CalSteelLine.onSetText, AddressOf ShowText
    End Sub

    ''' <summary>Hands the page's texts to the edit commands.</summary>
    Public Function Apply() As Boolean
        CalSteelLine.EndPotText = EndPot.Text
        CalSteelLine.FieldIndex = Field.SelectedIndex + 2
        CalSteelLine.RebarText = Value.Text
        ' The left joint pair feeds both the change-joint and the recalculate settings. The right
        ' pair feeds only the add-joint settings.
        CalSteelLine.ChangeJointType = LeftType.SelectedIndex
        CalSteelLine.ChangeJointFormula = LeftLength.Text
        CalSteelLine.AddJointType = RightType.SelectedIndex
        CalSteelLine.AddJointFormula = RightLength.Text
        CalSteelLine.RecalcJointType = LeftType.SelectedIndex
        CalSteelLine.RecalcJointFormula = LeftLength.Text
        ' Each comma part goes through Val, so a non-number becomes 0. The list is then padded
        ' with -1 and cut to three. For example, "300,200" gives {300, 200, -1}, and "1,2,3,4"
        ' gives {1, 2, 3}.
        CalSteelLine.TextHeights = Heights.Text.Split(","c).Select(Function(s) CInt(Val(s))).Concat({-1, -1, -1}).Take(3).ToArray
        CalSteelLine.ConnectLengthText = Stock.Text
        Return True
    End Function

    Private Sub ShowText(ByVal i As Short, ByVal v As String)
        ' Only field indexes 2 to 4 have an entry in Field. Both statements after Then run only
        ' inside that range.
        If i >= 2 AndAlso i <= 4 Then Field.SelectedIndex = i - 2 : Value.Text = v
    End Sub
End Class

''' <summary>
''' Formwork: a name and a height per kind (0 walls and columns, 1 slabs, 2 beams), the layer, how
''' a read label fills them, and the formwork commands.
''' </summary>
Public Class MBForm
    Inherits ToolPage
    ''' <summary>
    ''' A kind's number is its index here: 0 walls and columns, 1 slabs, 2 beams.
    ''' </summary>
    Private Shared ReadOnly Kinds As String() = {"墙柱", "板", "梁"}
    Public ReadOnly Mode As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}

    Public Sub New()
        Grid.Visible = False
        Dim t As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 3, .AutoScroll = True}
        For i = 0 To 2
            ' Each lambda needs its own copy of the loop index. Capturing i itself would give
            ' every handler the value i has after the loop.
            Dim k = i
            Dim h As New TextBox With {.Text = "3000"}
            MBDATACLASS.NameS(k) = New TextBox With {.Text = Kinds(k) & "1"}
            ' HeightS(k) starts at 3000 to match the box's text. After that it follows every edit
            ' through Val, where a non-number gives 0.
            MBDATACLASS.HeightS(k) = 3000
            AddHandler h.TextChanged, Sub() MBDATACLASS.HeightS(k) = Val(h.Text)
            t.Controls.Add(New Label With {.Text = Kinds(k), .AutoSize = True})
            t.Controls.Add(MBDATACLASS.NameS(k))
            t.Controls.Add(h)
            If k = 0 Then MBDATACLASS.NameS(4) = h
        Next
        MBDATACLASS.NameS(3) = MBDATACLASS.NameS(0)
        Mode.Items.AddRange({"读全部", "读尺寸", "读名称尺寸"})
        ' The handler is attached before SelectedIndex is set, so that first selection already
        ' stores 0 into HeightS(3). Slot 3 holds the read mode, not a height.
        AddHandler Mode.SelectedIndexChanged, Sub() MBDATACLASS.HeightS(3) = Mode.SelectedIndex
        Mode.SelectedIndex = 0
        t.Controls.Add(New Label With {.Text = "读取", .AutoSize = True})
        t.Controls.Add(Mode)
        Controls.Add(t)
        t.BringToFront()
        For i = 0 To 2
            Dim k = i
            ' Each kind's check sets the formwork layer to "E模板_" plus the kind name, then returns
            ' True so its command is always sent.
            Dim kind = Function()
                           MBDATACLASS.Layer = "E模板_" & Kinds(k)
                           Return True
                       End Function
            ' The last letter of the command name is A plus the kind number. For example, slab (k
            ' = 1) sends MBTOOLWRALLAB for a pick and MBTOOLWRALLBB for a rectangle.
            AddCommand(Kinds(k) & "点选", "MBTOOLWRALLA" & ChrW(AscW("A"c) + k), kind)
            AddCommand(Kinds(k) & "矩形", "MBTOOLWRALLB" & ChrW(AscW("A"c) + k), kind)
        Next
        AddCommand("读取标注", "MBTOOLWRALLFF")
        AddCommand("输出", "MBTOOLWRALLD")
        AddCommand("体积", "MBTOOLWRALLGG")
        AddCommand("实体", "EMBLineToSolid")
        AddCommand("还原", "MBTOOLWRALLHH")
    End Sub
End Class

''' <summary>OK/Cancel dialog laid out as label/value rows.</summary>
Public Class RowsDialog
    Inherits Form
    Protected ReadOnly Rows As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True}
    ''' <summary>
    ''' The DialogResult on each button closes a modal dialog with that result when the button is
    ''' clicked.
    ''' </summary>
    Public ReadOnly OK_Button As New Button With {.Text = "确定", .DialogResult = DialogResult.OK}
    Public ReadOnly Cancel_Button As New Button With {.Text = "取消", .DialogResult = DialogResult.Cancel}

    Public Sub New(ByVal title As String)
        Text = title
        StartPosition = FormStartPosition.CenterParent
        Size = New System.Drawing.Size(360, 320)
        ' The bar flows right to left, so Cancel, added first, sits rightmost with OK to its left.
        Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        bar.Controls.Add(Cancel_Button)
        bar.Controls.Add(OK_Button)
        Controls.Add(Rows)
        Controls.Add(bar)
        ' Enter acts as OK and Esc acts as Cancel.
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
        ' The OK button has already set the form's DialogResult to OK before its Click handlers
        ' run. Save can therefore still replace that result.
        AddHandler OK_Button.Click, Sub() Save()
    End Sub

    ''' <summary>
    ''' Each call adds a label and a box, which fill the two columns of one new row. The box is
    ''' returned so the subclass can read it later.
    ''' </summary>
    Protected Function AddRow(ByVal label As String, ByVal value As String) As TextBox
        Dim t As New TextBox With {.Text = value, .Width = 220}
        Rows.Controls.Add(New Label With {.Text = label, .AutoSize = True})
        Rows.Controls.Add(t)
        Return t
    End Function

    ''' <summary>Writes the edits back; runs on OK.</summary>
    Protected Overridable Sub Save()
    End Sub
End Class

''' <summary>Edits the text items of an entity's xdata; on OK the changed ones are written back.</summary>
Public Class XDataDialog
    Inherits RowsDialog
    Protected ReadOnly Ent As Entity
    Protected Items As TypedValue()
    Private ReadOnly Boxes As New Dictionary(Of Integer, TextBox)

    Public Sub New(ByVal title As String, ByVal ent As Entity, ByVal rb As ResultBuffer, ByVal ParamArray fields() As Object)
        MyBase.New(title)
        Me.Ent = ent
        Items = rb.AsArray
        ' fields come in pairs of a label and an item index, for example Dialog2's ("钢筋", 2),
        ' ("间距", 3), ("编号", 4). An index past the end of the xdata gets no row, and an odd
        ' trailing entry is ignored.
        For i = 0 To fields.Length - 2 Step 2
            Dim k As Integer = fields(i + 1)
            If k < Items.Length Then Boxes(k) = AddRow(fields(i), Convert.ToString(Items(k).Value, Globalization.CultureInfo.InvariantCulture))
        Next
    End Sub

    Protected Overrides Sub Save()
        Dim changed = False
        For Each kv In Boxes
            ' A box counts as changed only when its text differs from the item's original
            ' invariant-culture text. Only changed items are rebuilt.
            Dim old = Convert.ToString(Items(kv.Key).Value, Globalization.CultureInfo.InvariantCulture)
            If kv.Value.Text <> old Then
                Dim v As Object = kv.Value.Text
                ' Group codes 1070 and 1071 are xdata integers, so their text goes through Val and
                ' CInt. Items with any other code get the text itself.
                If Items(kv.Key).TypeCode = 1070 OrElse Items(kv.Key).TypeCode = 1071 Then v = CInt(Val(kv.Value.Text))
                Items(kv.Key) = New TypedValue(Items(kv.Key).TypeCode, v)
                changed = True
            End If
        Next
        ' If no box changed, the result is turned to Cancel and the entity is left untouched.
        If Not changed Then DialogResult = DialogResult.Cancel : Exit Sub
        ' The entity is switched to write mode before its whole xdata is replaced by the edited
        ' array.
        Ent.UpgradeOpen()
        Ent.XData = New ResultBuffer(Items)
    End Sub
End Class

''' <summary>PROPERTIES of a bar line: bars, spacing and number.</summary>
Public Class Dialog2
    Inherits XDataDialog
    Public Sub New(ByVal L As Line, ByVal rb As ResultBuffer)
        MyBase.New("钢筋", L, rb, "钢筋", 2, "间距", 3, "编号", 4)
    End Sub
End Class

''' <summary>PEDIT of a special-shape bar polyline: spacing and number.</summary>
Public Class Dialog3
    Inherits XDataDialog
    Public Sub New(ByVal pl As Polyline, ByVal rb As ResultBuffer)
        MyBase.New("异形钢筋", pl, rb, "规格间距", 2, "编号", 3)
    End Sub
End Class

''' <summary>PROPERTIES of a wall's vertical bar line: rows and the bars, ties, top lap and bottom dowel.</summary>
Public Class 墙立筋编辑
    Inherits XDataDialog
    Private ReadOnly Tags As New Dictionary(Of String, TextBox)

    Public Sub New(ByVal L As Line, ByVal rb As ResultBuffer)
        MyBase.New("墙立筋", L, rb, "排数", 2)
        ' Item 3 is a string of tagged parts such as <立>…</立>. When it is absent, s is empty and
        ' every row starts empty.
        Dim s As String = If(Items.Length > 3, Items(3).Value, "")
        For Each t In {"立", "拉", "上", "下"}
            ' The lazy match stops at the first closing tag. A tag not found in s gives an empty
            ' group value.
            Dim m = System.Text.RegularExpressions.Regex.Match(s, "<" & t & ">(?<A>.*?)</" & t & ">")
            Tags(t) = AddRow(t, m.Groups("A").Value)
        Next
    End Sub

    Protected Overrides Sub Save()
        ' Item 3 is rebuilt as a 1000 string from all four rows, whether or not they changed.
        If Items.Length > 3 Then Items(3) = New TypedValue(1000, String.Concat(Tags.Select(Function(kv) "<" & kv.Key & ">" & kv.Value.Text & "</" & kv.Key & ">")))
        Ent.UpgradeOpen()
        Ent.XData = New ResultBuffer(Items)
        MyBase.Save()
        DialogResult = DialogResult.OK
    End Sub
End Class

''' <summary>A stirrup mark: number, spec, section, covers, elevation and text heights.</summary>
Public Class Dialog1
    Inherits RowsDialog
    Private ReadOnly M As RebarMark
    Private ReadOnly B() As TextBox

    Public Sub New(ByVal mark As RebarMark)
        MyBase.New("箍筋")
        M = mark
        ' B's order is fixed: 0 number, 1 spec, 2 section, 3 and 4 covers, 5 elevation, 6 and 7
        ' text heights. Save reads the boxes by these indexes.
        B = {AddRow("编号", M.Mark), AddRow("规格", M.SpecText), AddRow("截面", M.Size), AddRow("保护层1", M.Offset1), AddRow("保护层2", M.Offset2),
             AddRow("标高", M.Elevation), AddRow("字高1", M.Height1), AddRow("字高2", M.Height2)}
    End Sub

    Protected Overrides Sub Save()
        M.Mark = B(0).Text
        ' The spec is parsed anew from its text, and the numeric fields go through Val.
        ' UpdateDescription runs only after every field is set.
        M.Spec = New GJing(B(1).Text)
        M.Offset1 = Val(B(3).Text) : M.Offset2 = Val(B(4).Text)
        M.Elevation = Val(B(5).Text) : M.Height1 = Val(B(6).Text) : M.Height2 = Val(B(7).Text)
        M.Size = B(2).Text
        M.UpdateDescription()
    End Sub
End Class

''' <summary>EATTEDIT of a wall block: its attribute values.</summary>
Public Class Form1
    Inherits RowsDialog
    Private ReadOnly Atts As New Dictionary(Of ObjectId, TextBox)
    Private ReadOnly Tr As Transaction

    Public Sub New(ByVal block As BlockReference, ByVal tr As Transaction)
        MyBase.New("墙")
        Me.Tr = tr
        ' One row is added per attribute, labelled with its tag. The row is keyed by the
        ' attribute's ObjectId, so tr must still be usable when Save runs.
        For Each id As ObjectId In block.AttributeCollection
            Dim a As AttributeReference = tr.GetObject(id, OpenMode.ForRead)
            Atts(id) = AddRow(a.Tag, a.TextString)
        Next
    End Sub

    Protected Overrides Sub Save()
        For Each kv In Atts
            Dim a As AttributeReference = Tr.GetObject(kv.Key, OpenMode.ForWrite)
            ' Attributes are opened for write, but only an attribute whose text changed gets a new
            ' TextString.
            If a.TextString <> kv.Value.Text Then a.TextString = kv.Value.Text
        Next
    End Sub
End Class

''' <summary>Options of the wall export.</summary>
Public Class 墙输出
    Inherits RowsDialog
    Private ReadOnly B() As TextBox
    Private ReadOnly Top As New CheckBox With {.Text = "上接", .Checked = True}

    Public Sub New()
        MyBase.New("墙输出")
        ' B's order is fixed: hook cover, lap formula, stock length, horizontal bar count. The
        ' properties below read the boxes by these indexes.
        B = {AddRow("弯钩保护层", "25"), AddRow("搭接长度", "1.2*35*d"), AddRow("原材长度", "9000"), AddRow("水平筋根数", "0")}
        Rows.Controls.Add(New Label With {.Text = "插筋", .AutoSize = True})
        Rows.Controls.Add(Top)
    End Sub

    Public ReadOnly Property HookCoverLength As Integer
        Get
            ' Each numeric property runs Val on the box's text when it is read. Val takes the
            ' leading number, so "9000mm" gives 9000 and a non-number gives 0.
            Return Val(B(0).Text)
        End Get
    End Property
    Public ReadOnly Property IsTopRebarOutput As Boolean
        Get
            Return Top.Checked
        End Get
    End Property
    Public ReadOnly Property LapLength As String
        Get
            ' The lap length stays as formula text, such as "1.2*35*d", and is not evaluated here.
            Return B(1).Text
        End Get
    End Property
    Public ReadOnly Property MaterialLength As Integer
        Get
            Return Val(B(2).Text)
        End Get
    End Property
    Public ReadOnly Property HorizontalBarCount As Integer
        Get
            Return Val(B(3).Text)
        End Get
    End Property
End Class
