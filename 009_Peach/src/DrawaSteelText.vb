' Replaces the on-screen drawing of single-line texts that carry xdata under the application name
' "fenvilix" with 12 as the second value. WorldDraw applies that filter. DrawText takes the first
' "digits - digits" run from the text, draws only that run in a fixed shape-font style, and frames
' it with a padded rectangle turned to the text angle. Rotation maps the box corners worked out in
' local coordinates into world space, so one set of alignment offsets serves both the text and the
' frame. Texts that fail the filter, have no match or throw fall back to normal drawing, while the
' shared GJFdata and BJdata parse the same kind of text into data without drawing.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Colors
''' <summary>
''' 钢筋文字
''' </summary>
Public Class DrawaSteelText
    Inherits DrawableOverrule

    ''' <summary>
    ''' Returns True without calling the base only when DrawText has drawn the replacement, so the
    ''' original text is hidden; every other path ends in MyBase.WorldDraw.
    ''' </summary>
    Public Overrides Function WorldDraw(drawable As Drawable, wd As WorldDraw) As Boolean
        Dim xText As DBText = drawable
        Dim rb As ResultBuffer = xText.GetXDataForApplication("fenvilix")
        If rb Is Nothing Then
            Return MyBase.WorldDraw(drawable, wd)
        Else
            Try
                Dim arr2() = rb.AsArray()
                ' Index 1 is the second xdata item, after the application-name entry; a buffer
                ' with fewer items throws, the empty Catch swallows it and the text is drawn
                ' normally.
                If arr2(1).Value = 12 Then '钢筋文字
                    If DrawText(xText, wd) Then
                        Return True
                    End If
                End If
            Catch
            Finally
                ' Disposed in Finally so the buffer is released on every path, including swallowed
                ' exceptions.
                rb.Dispose()
            End Try
        End If
        Return MyBase.WorldDraw(drawable, wd)
    End Function

    Public Function DrawText(txt As DBText, wd As WorldDraw) As Boolean
        ' For "[KL1] C25 6000-4" this yields "6000-4"; with no such run the result is empty and
        ' WorldDraw falls back to the base drawing.
        Dim T_s As String = GetText(txt.TextString)
        If T_s = "" Then Return False
        Dim STYLE As New TextStyle
        STYLE.TextSize = txt.Height
        STYLE.FileName = "tssdeng.shx"
        STYLE.BigFontFileName = "GBCBIG.shx"
        Dim exts As Extents2d
        ' The extents box gives the unrotated width and height of the replacement string, and hd
        ' holds that size for the alignment offsets.
        exts = STYLE.ExtentsBox(T_s, False, False, wd)
        Dim hd As Vector2d
        hd = exts.MaxPoint - exts.MinPoint
        Dim arg As Double
        arg = txt.Rotation
        Dim Co, Si As Double
        Co = Math.Cos(arg)
        Si = Math.Sin(arg)
        ' Left/baseline texts are placed by Position; every other justification uses
        ' AlignmentPoint, which the offsets below then correct for.
        Dim wz As Point3d = If(txt.HorizontalMode = TextHorizontalMode.TextLeft AndAlso txt.VerticalMode = TextVerticalMode.TextBase, txt.Position, txt.AlignmentPoint)
        Dim xmin#, ymin#, xmax#, ymax#
        xmin = 0
        ymin = 0
        xmax = hd.X
        ymax = hd.Y

        ' The box starts at local (0,0) and is shifted by justification: with a width of 100,
        ' centred gives x from -50 to 50 and right-aligned gives -100 to 0.
        If txt.HorizontalMode = TextHorizontalMode.TextCenter Then
            xmin -= hd.X / 2
            xmax -= hd.X / 2
        ElseIf txt.HorizontalMode = TextHorizontalMode.TextRight Then
            xmin -= hd.X
            xmax -= hd.X
        End If

        If txt.VerticalMode = TextVerticalMode.TextVerticalMid Then
            ymin -= hd.Y / 2
            ymax -= hd.Y / 2
        ElseIf txt.VerticalMode = TextVerticalMode.TextTop Then
            ymin -= hd.Y
            ymax -= hd.Y
        End If
        '写文字
        Dim VT As New Autodesk.AutoCAD.Geometry.Vector3d(Co, Si, 0)
        ' The text origin is the rotated lower-left box corner, with its baseline direction VT
        ' following the text rotation and its normal pointing along +Z.
        wd.Geometry.Text(Rotation(New Point3d(xmin, ymin, 0), wz, Co, Si), _
                         New Vector3d(0, 0, 1), _
                         VT, _
                         T_s, _
                         True, _
                    STYLE)
        STYLE.Dispose()
        ' The frame is padded 30 on the left and right, 20 below and 60 above: a 100 by 20 box at
        ' the origin becomes (-30,-20) to (130,80).
        xmin -= 30 : ymin -= 20 : xmax += 30 : ymax += 60
        Dim pt1, pt2, pt3, pt4 As Point3d
        pt1 = Rotation(New Point3d(xmin, ymin, 0), wz, Co, Si)
        pt2 = Rotation(New Point3d(xmin, ymax, 0), wz, Co, Si)
        pt3 = Rotation(New Point3d(xmax, ymax, 0), wz, Co, Si)
        pt4 = Rotation(New Point3d(xmax, ymin, 0), wz, Co, Si)
        ' The four corners are joined in order, and the last line closes pt4 back to pt1.
        wd.Geometry.WorldLine(pt1, pt2)
        wd.Geometry.WorldLine(pt2, pt3)
        wd.Geometry.WorldLine(pt3, pt4)
        wd.Geometry.WorldLine(pt4, pt1)
        Return True
    End Function
    ''' <summary>
    ''' 将局部坐标点按角度旋转并平移到基点
    ''' </summary>
    Private Function Rotation(pt As Point3d, vp As Point3d, ByVal Co As Double, Si As Double) As Point3d
        ' Standard 2D rotation by the angle whose cosine and sine are given, then translation:
        ' (10,0) at 90 degrees with vp (5,5) gives (5,15); Z is always 0.
        Dim mx As Double = pt.X * Co - pt.Y * Si + vp.X
        Dim [My] As Double = pt.X * Si + pt.Y * Co + vp.Y
        Return New Point3d(mx, [My], 0)
    End Function
    Private Function GetText(txt As String) As String
        Dim B As String = "\d{3,5}\s*[-]\s*\d{1,4}"
        If System.Text.RegularExpressions.Regex.IsMatch(txt, B) Then
            Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(txt, B)
            Return m.Value
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' 根据单行梁钢筋文字获取钢筋信息
    ''' </summary>
    ''' <param name="Text">文字</param>
    Public Shared Sub GJFdata(Text As DBText, ByVal OutArr As Dictionary(Of String, List(Of Object)))
        Dim Arr As New List(Of Object)
        Dim rb As ResultBuffer = Text.GetXDataForApplication("fenvilix")
        ' Only texts whose second xdata value is 12 are parsed.
        If rb(1).Value <> 12 Then Exit Sub
        '获取钢筋文字信息
        Dim rgx_leixing, rgx_leixing2, rgx_length As String

        ' The name pattern is greedy, so "[A] x [B]" yields "A] x [B".
        rgx_leixing = "[[](?<A>.+)[]]"
        rgx_leixing2 = "[ABCDabcd]\d{1,2}(\.\d)?"
        rgx_length = "(?<A>\d{3,5})\s*[-]\s*(?<B>\d{1,4})"

        Dim TextStr As String = Text.TextString
        '首先获取钢筋名称
        If System.Text.RegularExpressions.Regex.IsMatch(TextStr, rgx_leixing) Then
            Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(TextStr, rgx_leixing)
            rgx_leixing = m.Groups("A").Value
        Else
            rgx_leixing = "" '钢筋名称不存在
        End If
        ' Without a grade code such as "c25" (upper-cased to "C25") nothing is recorded.
        If System.Text.RegularExpressions.Regex.IsMatch(TextStr, rgx_leixing2) Then
            Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(TextStr, rgx_leixing2)
            rgx_leixing2 = m.Value.ToUpper
            Dim length_ As Integer = 0
            Dim count_ As Integer = 0
            If System.Text.RegularExpressions.Regex.IsMatch(TextStr, rgx_length) Then
                Dim m3 As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(TextStr, rgx_length)
                ' length_ takes the 3 to 5 digit group before the hyphen and count_ the group after
                ' it. A zero in either discards the text.
                length_ = Val(m3.Groups("A").Value)
                count_ = Val(m3.Groups("B").Value)
                If length_ = 0 Or count_ = 0 Then Exit Sub
                '"2一根钢筋的信息 1:钢筋代码 2:钢筋型号 3:钢筋形状代码 4:钢筋直径 5:钢筋长度 6:钢筋根数"
                Dim strformat As String = "{0}|{1}|{2}|{3}|{4}"
                ' For "[KL1] c25 6000-4" this adds the pair {"0|C25|10000|6000|", 4}.
                Arr.Add(New Object(1) {String.Format(strformat, 0, rgx_leixing2, "10000", length_, ""), count_})
                ' Entries accumulate per name, and all texts without a bracketed name share the
                ' empty-string key.
                If OutArr.ContainsKey(rgx_leixing) Then
                    OutArr(rgx_leixing).AddRange(Arr)
                Else
                    OutArr.Add(rgx_leixing, Arr)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns grade and length such as "C25 6000" for "c25 6000-4", or an empty string when any
    ''' part is missing or zero; the count is parsed only to reject a zero.
    ''' </summary>
    Public Shared Function BJdata(Text As DBText, ByRef len As Integer) As String
        Dim Arr As New List(Of Object)
        Dim rb As ResultBuffer = Text.GetXDataForApplication("fenvilix")
        If rb(1).Value <> 12 Then Return ""
        '获取钢筋文字信息
        Dim rgx_leixing, rgx_leixing2, rgx_length As String

        rgx_leixing = "[[](?<A>.+)[]]"
        rgx_leixing2 = "[ABCDabcd]\d{1,2}(\.\d)?"
        rgx_length = "(?<A>\d{3,5})\s*[-]\s*(?<B>\d{1,4})"

        Dim TextStr As String = Text.TextString
        '首先获取钢筋名称
        If System.Text.RegularExpressions.Regex.IsMatch(TextStr, rgx_leixing) Then
            Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(TextStr, rgx_leixing)
            rgx_leixing = m.Groups("A").Value
        Else
            rgx_leixing = "" '钢筋名称不存在
        End If
        If System.Text.RegularExpressions.Regex.IsMatch(TextStr, rgx_leixing2) Then
            Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(TextStr, rgx_leixing2)
            rgx_leixing2 = m.Value.ToUpper
        Else
            Return ""
        End If
        Dim count_ As Integer = 0
        If System.Text.RegularExpressions.Regex.IsMatch(TextStr, rgx_length) Then
            Dim m3 As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(TextStr, rgx_length)
            ' len is written before the zero check, so the caller's variable can hold a parsed
            ' value even when the result is empty.
            len = Val(m3.Groups("A").Value)
            count_ = Val(m3.Groups("B").Value)
        Else
            Return ""
        End If
        If len = 0 Or count_ = 0 Then
            Return ""
        End If
        Return rgx_leixing2 & " " & len
    End Function
End Class
