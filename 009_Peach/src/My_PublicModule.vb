''' <summary>
''' Exposes a group of settings for a PropertyGrid-style editor, each stored as a string in
''' Settings_Default under section "承台" with the key matching its DisplayName. Getters read the
''' stored string back, converting numeric entries with Val. Setters normalize or validate the value
''' before writing, so later reads get the form the getters expect. The two enums map the stored
''' flags 0 and 1 to named choices for drop-downs.
''' </summary>
Public Class 计算设置

    <System.ComponentModel.Category("基本"), System.ComponentModel.DisplayName("编号")>
    Public Property Number As String
        Get
            Return Settings_Default("承台", "编号")
        End Get
        Set(value As String)
            Settings_Default("承台", "编号") = value.Trim
        End Set

    End Property

    <System.ComponentModel.Category("基本"), System.ComponentModel.DisplayName("X向")>
    Public Property XDirectionBar As String
        Get
            Return Settings_Default("承台", "X向")
        End Get
        Set(value As String)
            ' The input is parsed by OddsBet and rebuilt from its parts as Kind1 & Value1 & "@" &
            ' Rate, so only this form is stored; for example, parts "A", 12 and 150 store
            ' "A12@150".
            Dim jj As New OddsBet(value, True)
            ' Both Value1 and Rate must be positive. Otherwise the setting is cleared to an empty
            ' string rather than keeping the old value.
            If jj.Value1 > 0 And jj.Rate > 0 Then
                Settings_Default("承台", "X向") = jj.Kind1 & jj.Value1 & "@" & jj.Rate
            Else
                Settings_Default("承台", "X向") = ""
            End If

        End Set
    End Property

    <System.ComponentModel.Category("基本"), System.ComponentModel.DisplayName("Y向")>
    Public Property YDirectionBar As String
        Get
            Return Settings_Default("承台", "Y向")
        End Get
        Set(value As String)
            ' Same parsing and clearing rule as the X向 setter.
            Dim jj As New OddsBet(value, True)
            If jj.Value1 > 0 And jj.Rate > 0 Then
                Settings_Default("承台", "Y向") = jj.Kind1 & jj.Value1 & "@" & jj.Rate
            Else
                Settings_Default("承台", "Y向") = ""
            End If

        End Set
    End Property

    <System.ComponentModel.DisplayName("弯钩"), System.ComponentModel.Category("基本")>
    Public Property Hook As String
        Get
            Return Settings_Default("承台", "弯钩")

        End Get
        Set(value As String)
            ' Deformation gets the raw value before it is stored lowercased. If it throws, the
            ' stored value stays unchanged.
            Call Deformation(value)
            Settings_Default("承台", "弯钩") = value.ToLower
        End Set
    End Property

    <System.ComponentModel.Category("基本"), System.ComponentModel.DisplayName("保护层")>
    Public Property CoverThickness As Integer
        Get
            ' Val reads leading digits, so an empty or non-numeric stored value reads as 0.
            Return CInt(Val(Settings_Default("承台", "保护层")))
        End Get
        Set(value As Integer)
            ' Values outside 0..100 are silently ignored, leaving the previous thickness in place.
            If value > -1 And value <= 100 Then Settings_Default("承台", "保护层") = CStr(value)
        End Set

    End Property

    <System.ComponentModel.DisplayName("缩减"), System.ComponentModel.Category("基本")>
    Public Property ShrinkOption() As JSBoolean
        Get
            ' Any nonzero stored number reads as 缩减, so "1", "2" and "-1" all map to it; empty or
            ' non-numeric text reads as 不缩减.
            Return If(Val(Settings_Default("承台", "缩减")) <> 0, JSBoolean.缩减, JSBoolean.不缩减)
        End Get
        Set(value As JSBoolean)
            If value = JSBoolean.缩减 Then
                Settings_Default("承台", "缩减") = CStr(1)
            Else
                Settings_Default("承台", "缩减") = CStr(0)
            End If
        End Set

    End Property
    Public Enum JSBoolean
        不缩减 = 0
        缩减 = 1
    End Enum

    <System.ComponentModel.DisplayName("布筋线"), System.ComponentModel.Category("基本")>
    Public Property isDraw() As DrBoolean
        Get
            Return If(Val(Settings_Default("承台", "布筋线")) <> 0, DrBoolean.绘制, DrBoolean.不绘制)
        End Get
        Set(value As DrBoolean)
            ' Stored as "1" or "0" and read back with the same nonzero test as ShrinkOption.
            If value = DrBoolean.绘制 Then Settings_Default("承台", "布筋线") = CStr(1) Else Settings_Default("承台", "布筋线") = CStr(0)
        End Set

    End Property


    Public Enum DrBoolean
        不绘制 = 0
        绘制 = 1
    End Enum

End Class
