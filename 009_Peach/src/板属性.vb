' Holds the slab reinforcement drawing settings as properties for a property grid, keeping no
' fields of its own: every getter and setter reads or writes the shared Settings_Default store
' under section "平板", one key per property. Setters normalize input before storing: they trim or
' upper-case text, rebuild the spacing text, ignore short stock lengths and cut rounding steps to
' one significant digit. Getters then return the stored text as is, or its Val number. The shared
' 取整 function reads the same three rounding keys directly, so values set through the rounding
' properties decide how lengths are rounded wherever it is called.
Imports Peach.NewModule

<Serializable> _
Public Class 板属性
    <ComponentModel.Category("平板"), ComponentModel.Description("在数字后面输入'+'表示每次加1，如：B1+")> _
    Public Property 编号() As String
        Get
            Return Settings_Default("平板", "编号")
        End Get
        Set(ByVal value As String)
            Settings_Default("平板", "编号") = value.Trim
        End Set
    End Property
    ''' <summary>
    ''' These numbers are what 边部规则 stores as text, so renumbering the members would change the
    ''' meaning of settings already saved.
    ''' </summary>
    Public Enum 边部规则类型 As Byte
        标注为钢筋长 = 0
        标注到支座中 = 1
        标注到支座边 = 2
    End Enum
    <ComponentModel.Category("平板"), ComponentModel.Editor(GetType(PropertyEditor), GetType(System.Drawing.Design.UITypeEditor)), ComponentModel.Description("格式:C8@200。两方向不同:C8@200 C10@100。间隔布置:C8/C10@200")> _
    Public Property 规格间距() As String
        Get
            Return Settings_Default("平板", "规格间距")
        End Get
        Set(ByVal value As String)
            ' The spacing text is rebuilt from two OddsBet parses of the input, one with True and
            ' one with False. The first one's Text is always kept, and the second one's Text is
            ' added after a single space only when its Rate is positive, giving one- or two-part
            ' strings like the formats in the description.
            Dim jjb1 As New OddsBet(value, True), J As String = jjb1.Text
            Dim jjb As New OddsBet(value, False)
            If jjb.Rate > 0 Then J += " " + jjb.Text
            Settings_Default("平板", "规格间距") = J
        End Set
    End Property
    Public Enum 中部规则类型 As Byte
        标注到支座中 = 0
        标注到支座边 = 1
    End Enum
    <ComponentModel.Category("平板"), ComponentModel.Description("盖筋一端在梁上另一端在板上时尺寸标注的意义。")> _
    Public Property 边部规则() As 边部规则类型
        Get
            ' The setting is stored as the enum's number in text. Val turns missing or non-numeric
            ' text into 0, so such a setting reads back as 标注为钢筋长.
            Return Val(Settings_Default("平板", "边部规则"))
        End Get
        Set(ByVal value As 边部规则类型)
            ' CStr on an enum gives its number rather than its name, which is the form the
            ' getter's Val can read back.
            Settings_Default("平板", "边部规则") = CStr(value)
        End Set
    End Property
    <ComponentModel.Category("平板"), ComponentModel.Description("盖筋两端都在板上时尺寸标注的意义。")> _
    Public Property 中部规则() As 中部规则类型
        Get
            Return Val(Settings_Default("平板", "中部规则"))
        End Get
        Set(ByVal value As 中部规则类型)
            Settings_Default("平板", "中部规则") = CStr(value)
        End Set
    End Property
    <ComponentModel.Category("平板"), ComponentModel.Description("底筋伸入支座的长度,用 W 表示支座宽度。")> _
    Public Property 底筋锚入() As String
        Get
            Return Settings_Default("平板", "底筋锚入")
        End Get
        Set(ByVal value As String)
            ' Deformation is run on the input before it is stored. The stored text is then
            ' upper-cased and trimmed, so a lowercase w typed for the support width is kept as W.
            Deformation(value)
            Settings_Default("平板", "底筋锚入") = value.ToUpper.Trim
        End Set
    End Property
    <ComponentModel.Category("平板"), ComponentModel.Description("盖筋在支座上弯钩的长度。")> _
    Public Property 支座弯钩() As String
        Get
            Return Settings_Default("平板", "支座弯钩")
        End Get
        Set(ByVal value As String)
            Deformation(value)
            ' Unlike 底筋锚入, this text is stored without trimming or upper-casing.
            Settings_Default("平板", "支座弯钩") = value
        End Set
    End Property
    <ComponentModel.Category("平板"), ComponentModel.Description("盖筋在板中弯钩的长度。")> _
    Public Property 板中弯钩() As String
        Get
            Return Settings_Default("平板", "板中弯钩")
        End Get
        Set(ByVal value As String)
            Deformation(value)
            Settings_Default("平板", "板中弯钩") = value
        End Set
    End Property
    <ComponentModel.Category("平板"), ComponentModel.Description("分布筋与盖筋的连接长度。")> _
    Public Property 分布连接() As Integer
        Get
            ' The key is 分布筋连接, not the property name; 分布取整 and 取整 likewise use the key 分布筋取整.
            Return Val(Settings_Default("平板", "分布筋连接"))
        End Get
        Set(ByVal value As Integer)
            Settings_Default("平板", "分布筋连接") = value
        End Set
    End Property
    <ComponentModel.Category("平板"), ComponentModel.Description("标注文字的高度。")> _
    Public Property 字高() As Integer
        Get
            Return Val(Settings_Default("平板", "字高"))
        End Get
        Set(ByVal value As Integer)
            Settings_Default("平板", "字高") = value
        End Set
    End Property
    <ComponentModel.Category("平板"), ComponentModel.Description("第1根钢筋到梁边的距离。")> _
    Public Property 起步距() As Integer
        Get
            Return Val(Settings_Default("平板", "起步距"))
        End Get
        Set(ByVal value As Integer)
            Settings_Default("平板", "起步距") = value
        End Set
    End Property
    <ComponentModel.Category("平板"), ComponentModel.Description("盖筋在端支座时的保护层。")> _
    Public Property 保护层() As Integer
        Get
            Return Val(Settings_Default("平板", "保护层"))
        End Get
        Set(ByVal value As Integer)
            Settings_Default("平板", "保护层") = value
        End Set
    End Property
    <ComponentModel.Category("接头"), ComponentModel.Description("")> _
    Public Property 接头类型() As 接头类型
        Get
            Return Val(Settings_Default("平板", "接头类型"))
        End Get
        Set(ByVal value As 接头类型)
            Settings_Default("平板", "接头类型") = CStr(value)
        End Set
    End Property
    <ComponentModel.Category("接头"), ComponentModel.Description("当盖筋超过原材长度时会根据它来确定钢筋的接头长度。")> _
    Public Property 接头长度() As String
        Get
            Return Settings_Default("平板", "接头长度")
        End Get
        Set(ByVal value As String)
            Deformation(value)
            Settings_Default("平板", "接头长度") = value
        End Set
    End Property
    <ComponentModel.Category("接头"), ComponentModel.Editor(GetType(WanGouEditor), GetType(System.Drawing.Design.UITypeEditor)), ComponentModel.Description("当盖筋超过原材长度时会根据它来确定钢筋的接头。")> _
    Public Property 原材长度() As Integer
        Get
            Return Val(Settings_Default("平板", "原材长度"))
        End Get
        Set(ByVal value As Integer)
            ' Values of 1000 or less are dropped without error, leaving the previous stock length
            ' in place.
            If value > 1000 Then Settings_Default("平板", "原材长度") = value
        End Set
    End Property
    <ComponentModel.Category("平板"), ComponentModel.Description("底筋取整")> _
    Public Property 底筋取整() As Integer
        Get
            Return Val(Settings_Default("平板", "底筋取整"))
        End Get
        Set(ByVal value As Integer)
            ' Zero becomes a step of 1, which 取整 treats as no rounding because it needs a step of
            ' at least 2.
            If value = 0 Then
                Settings_Default("平板", "底筋取整") = 1 : Exit Property
            End If
            ' Only the leading digit is kept and the rest are zeroed: 250 gives "2" plus "00",
            ' stored as 200; 37 gives 30; -8 gives 8. Four or more digits store 1000.
            value = Math.Abs(value)
            Dim sv As String = value
            If sv.Length >= 4 Then
                Settings_Default("平板", "底筋取整") = 1000 : Exit Property
            End If
            Dim x As String = Mid(sv, 1, 1)
            For i As Integer = 2 To sv.Length
                x += "0"
            Next
            Settings_Default("平板", "底筋取整") = Val(x)
        End Set
    End Property
    <ComponentModel.Category("平板"), ComponentModel.Description("盖筋取整")> _
    Public Property 盖筋取整() As Integer
        Get
            Return Val(Settings_Default("平板", "盖筋取整"))
        End Get
        Set(ByVal value As Integer)
            ' Same normalization as 底筋取整, applied to the key 盖筋取整.
            If value = 0 Then
                Settings_Default("平板", "盖筋取整") = 1 : Exit Property
            End If
            value = Math.Abs(value)
            Dim sv As String = value
            If sv.Length >= 4 Then
                Settings_Default("平板", "盖筋取整") = 1000 : Exit Property
            End If
            Dim x As String = Mid(sv, 1, 1)
            For i As Integer = 2 To sv.Length
                x += "0"
            Next
            Settings_Default("平板", "盖筋取整") = Val(x)
        End Set
    End Property
    <ComponentModel.Category("平板"), ComponentModel.Description("分布筋取整")> _
    Public Property 分布取整() As Integer
        Get
            Return Val(Settings_Default("平板", "分布筋取整"))
        End Get
        Set(ByVal value As Integer)
            ' Same normalization as 底筋取整, applied to the key 分布筋取整.
            If value = 0 Then
                Settings_Default("平板", "分布筋取整") = 1 : Exit Property
            End If
            value = Math.Abs(value)
            Dim sv As String = value
            If sv.Length >= 4 Then
                Settings_Default("平板", "分布筋取整") = 1000 : Exit Property
            End If
            Dim x As String = Mid(sv, 1, 1)
            For i As Integer = 2 To sv.Length
                x += "0"
            Next
            Settings_Default("平板", "分布筋取整") = Val(x)
        End Set
    End Property
    <ComponentModel.Category("平板"), ComponentModel.Description("将一些特殊标注翻译为实际内容,如有的图纸用K8表示C8@200,那么就输入 K8 C8@200。"), ComponentModel.Bindable(True)> _
    Public Property 符号翻译() As String()
        Get
            ' The lines are stored as one string joined by the literal four characters \r\n rather
            ' than real line breaks, and are turned back into CrLf before splitting. An empty
            ' setting returns Nothing rather than an empty array.
            Dim x As String = Settings_Default("平板", "符号翻译").Replace("\r\n", vbCrLf)
            If x = "" Then Return Nothing
            Return Split(x, vbCrLf)
        End Get
        Set(ByVal value As String())
            If value Is Nothing OrElse value.Length = 0 Then
                Settings_Default("平板", "符号翻译") = "" : Exit Property
            End If
            Dim x As String = ""
            For Each sv As String In value
                sv = sv.Trim
                ' Each entry is trimmed and blank ones are skipped, so a value set here never
                ' reads back with empty lines.
                If sv <> "" Then x += (If(x = "", "", "\r\n") + sv)
            Next
            Settings_Default("平板", "符号翻译") = x
        End Set
    End Property
    ''' <summary>
    ''' Rounds V in place to a multiple of the chosen step and returns the amount added, which is
    ''' negative when it rounds down. An i of 2 picks 盖筋取整, 3 picks 分布筋取整, and any other value picks
    ''' 底筋取整.
    ''' </summary>
    Public Shared Function 取整(ByVal i As Integer, ByRef V As Double) As Double
        Dim ZQ As Integer = 1
        Select Case i
            Case 2
                ZQ = Val(Settings_Default("平板", "盖筋取整"))
            Case 3
                ZQ = Val(Settings_Default("平板", "分布筋取整"))
            Case Else
                ZQ = Val(Settings_Default("平板", "底筋取整"))
        End Select
        ' Steps below 2, including the 0 that Val gives for a missing setting, leave V unchanged
        ' and return 0.
        If ZQ < 2 Then Return 0
        ' Adding 0.1 before rounding moves the cut-off down to 0.4 of a step. With a step of 100,
        ' V=1234 gives 12.44, which rounds to 12, so V becomes 1200 and -34 is returned. V=1245
        ' gives 12.55, which rounds to 13, so V becomes 1300 and 55 is returned.
        Dim vv As Double = V, VX As Double = Math.Round(V / ZQ + 0.1, MidpointRounding.AwayFromZero)
        V = VX * ZQ : Return V - vv
    End Function
End Class
