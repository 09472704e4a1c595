' A Windows Forms panel that reads reinforcement hook shapes, hook lengths, bar spacing, joint
' settings and stock length from its controls, and launches AutoCAD commands by name. Each button
' handler stores its input in members declared outside this class and then calls Command with a
' command string, passing no other arguments. 取钩 turns a hook list choice plus its length text
' into a Point3d offset and sets 弯钩有效. Most handlers run their command only while that flag is
' True. The owner-drawn hook lists show one picture per index, in the same order 取钩 uses for its
' cases.
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Public Class 基础构件面板
    ''' <summary>
    ''' Starts True, so Button4 can run before any hook has been read.
    ''' </summary>
    Private 弯钩有效 As Boolean = True

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        弯钩 = 取钩(ComboBox1, TextBox1)
        ClearGap = 50
        ' In .NET regex, \< and \> are literal angle brackets, so this matches a tag such as
        ' "<80>" in the spacing text. "<80>" gives 80, "<150>" is capped to 100 below, and "<5>"
        ' does not match, which leaves the default of 50.
        If System.Text.RegularExpressions.Regex.IsMatch(TextBox2.Text, "\<\d{2,3}\>") Then
            Dim 正则 As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(TextBox2.Text, "\<(?<A>\d{2,3})\>")
            ClearGap = Val(正则.Groups("A").Value)
        End If
        If ClearGap > 100 Then ClearGap = 100
        X筋 = New OddsBet(TextBox2.Text, False)
        Y筋 = New OddsBet(TextBox3.Text, False)
        ' A zero Rate on either direction stops the handler before JointType is stored or any
        ' command runs.
        If X筋.Rate = 0 Or Y筋.Rate = 0 Then
            MsgBox("规格间距输入不正确", 0, "操作提示")
            Exit Sub
        End If
        X筋.Count1 = 1
        Y筋.Count1 = 1
        JointType = ComboBox3.SelectedIndex
        If 弯钩有效 Then Command("JiChuGangJingToolCoomA")
    End Sub
    ''' <summary>
    ''' Turns the hook shape index and the length text into an offset vector. Index 0 means no hook
    ''' and returns the zero vector. 弯钩有效 is reset to True here and set to False on bad input; callers
    ''' check 弯钩有效 before running a command.
    ''' </summary>
    Private Function 取钩(ByVal ComboBox As ComboBox, ByVal TextBox As TextBox) As Point3d '钢筋钩的方向
        弯钩有效 = True
        ' Covers both -1 (nothing selected) and 0 (no hook). The zero vector comes back with 弯钩有效
        ' left True, so "no hook" counts as valid.
        If ComboBox.SelectedIndex < 1 Then Return New Point3d(0, 0, 0)
        Dim 长度1 As Integer = 0
        Dim 长度2 As Integer = 0
        Dim Str As String = TextBox.Text
        If System.Text.RegularExpressions.Regex.IsMatch(Str, "\d+") Then
            Dim 正则 As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(Str, "\d+")
            长度1 = Val(正则.Value)
            Dim R As New System.Text.RegularExpressions.Regex("\d+", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' Only the first occurrence is removed, so the later lookup finds the next number. For
            ' "200,500", 长度1 becomes 200 and Str becomes ",500".
            Str = R.Replace(Str, "", 1)
        End If

        ' Also catches text with no digits at all, and an explicit "0".
        If 长度1 = 0 Then
            MsgBox("输入的弯钩长度不正确", 0, "操作提示")
            弯钩有效 = False
            Return New Point3d(0, 0, 0)
        End If

        Select Case ComboBox.SelectedIndex
            ' Single-length shapes keep the hook in the XY plane. 0.7071 is about cos 45°, so
            ' indexes 4 and 9 are diagonal legs: "500" with index 4 gives (353.55, -353.55, 0).
            Case 1, 4, 6, 9
                Select Case ComboBox.SelectedIndex
                    Case 1 : Return New Point3d(0, -长度1, 0)
                    Case 6 : Return New Point3d(0, 长度1, 0)
                    Case 4 : Dim L1 = 长度1 * 0.7071 : Return New Point3d(L1, -L1, 0)
                    Case 9 : Dim L1 = 长度1 * 0.7071 : Return New Point3d(L1, L1, 0)
                End Select
            ' Two-length shapes use the first number as the Z component and the second as the
            ' in-plane leg. "200,500" with index 2 gives (0, -500, 200), and with index 5 gives
            ' (353.55, -353.55, 200).
            Case Else
                If System.Text.RegularExpressions.Regex.IsMatch(Str, "\d+") Then
                    Dim 正则 As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(Str, "\d+")
                    长度2 = Val(正则.Value)
                End If

                If 长度2 = 0 Then
                    MsgBox("输入的弯钩长度不正确", 0, "操作提示")
                    弯钩有效 = False
                    Return New Point3d(0, 0, 0)
                End If

                Select Case ComboBox.SelectedIndex
                    Case 2 : Return New Point3d(0, -长度2, 长度1)
                    Case 3 : Return New Point3d(0, -长度2, -长度1)
                    Case 7 : Return New Point3d(0, 长度2, 长度1)
                    Case 8 : Return New Point3d(0, 长度2, -长度1)
                    Case 5 : Dim L1 = 长度2 * 0.7071 : Return New Point3d(L1, -L1, 长度1)
                    Case 10 : Dim L1 = 长度2 * 0.7071 : Return New Point3d(L1, L1, 长度1)
                End Select
        End Select
        ' Indexes above 10 reach this line and return zero while 弯钩有效 stays True.
        Return New Point3d(0, 0, 0)
    End Function

    ''' <summary>
    ''' Owner-draw for both hook lists. If the picture for an index changes, the vector that 取钩
    ''' returns for that index must change with it.
    ''' </summary>
    Private Sub ComboBox1_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ComboBox1.DrawItem, ComboBox2.DrawItem
        Dim RT As New Rectangle(3, e.Bounds.Y, e.Bounds.Width - 5, e.Bounds.Height - 2)
        Dim Buf As BufferedGraphicsContext = BufferedGraphicsManager.Current
        ' The item is drawn into an off-screen buffer sized to its bounds and then rendered once,
        ' so the list does not flicker.
        Dim BG As BufferedGraphics = Buf.Allocate(e.Graphics, e.Bounds)
        Dim graph As Graphics = BG.Graphics
        Using 底刷 As New SolidBrush(Color.FromArgb(255, 255, 255))
            graph.FillRectangle(底刷, e.Bounds)
        End Using
        ' The highlight is chosen by counting the flag names in the state's text. Four or more
        ' comma-separated names fill the item with the highlight colour.
        Dim A() = Split(e.State.ToString, ",")
        If A.Length > 3 Then
            Using 选刷 As New SolidBrush(Color.FromArgb(229, 195, 101))
                graph.FillRectangle(选刷, e.Bounds)
            End Using
        End If
        Dim Y As Integer = e.Bounds.Y
        Dim L As Integer = e.Bounds.Height
        Select Case e.Index
            ' Lime lines under items 0 and 5 split the list into three groups: no hook, indexes
            ' 1–5 drawn with a downward leg, and indexes 6–10 as their mirrored upward forms.
            ' Diagonal legs end at L + 2, so their slope follows the item height.
            Case 0 : graph.DrawLine(Pens.Red, 4, Y + L * 0.5F, 50, Y + L * 0.5F) : graph.DrawLine(Pens.Lime, 0, e.Bounds.Bottom - 1, e.Bounds.Width, e.Bounds.Bottom - 1)
            Case 1 : graph.DrawLine(Pens.Red, 10, Y + 4, 10, Y + L - 4) : graph.DrawLine(Pens.Red, 10, Y + L - 4, 50, Y + L - 4)
            Case 2 : graph.DrawLine(Pens.Red, 4, Y + 4, 10, Y + 4) : graph.DrawLine(Pens.Red, 10, Y + 4, 10, Y + L - 4) : graph.DrawLine(Pens.Red, 10, Y + L - 4, 50, Y + L - 4)
            Case 3 : graph.DrawLine(Pens.Red, 16, Y + 4, 10, Y + 4) : graph.DrawLine(Pens.Red, 10, Y + 4, 10, Y + L - 4) : graph.DrawLine(Pens.Red, 10, Y + L - 4, 50, Y + L - 4)
            Case 4 : graph.DrawLine(Pens.Red, 10, Y + 4, L + 2, Y + L - 4) : graph.DrawLine(Pens.Red, L + 2, Y + L - 4, 50, Y + L - 4)
            Case 5 : graph.DrawLine(Pens.Red, 4, Y + 4, 10, Y + 4) : graph.DrawLine(Pens.Red, 10, Y + 4, L + 2, Y + L - 4) : graph.DrawLine(Pens.Red, L + 2, Y + L - 4, 50, Y + L - 4) : graph.DrawLine(Pens.Lime, 0, e.Bounds.Bottom - 1, e.Bounds.Width, e.Bounds.Bottom - 1)
            Case 6 : graph.DrawLine(Pens.Red, 10, Y + 4, 10, Y + L - 4) : graph.DrawLine(Pens.Red, 10, Y + 4, 50, Y + 4)
            Case 7 : graph.DrawLine(Pens.Red, 4, Y + L - 4, 10, Y + L - 4) : graph.DrawLine(Pens.Red, 10, Y + 4, 10, Y + L - 4) : graph.DrawLine(Pens.Red, 10, Y + 4, 50, Y + 4)
            Case 8 : graph.DrawLine(Pens.Red, 16, Y + L - 4, 10, Y + L - 4) : graph.DrawLine(Pens.Red, 10, Y + 4, 10, Y + L - 4) : graph.DrawLine(Pens.Red, 10, Y + 4, 50, Y + 4)
            Case 9 : graph.DrawLine(Pens.Red, 10, Y + L - 4, L + 2, Y + 4) : graph.DrawLine(Pens.Red, L + 2, Y + 4, 50, Y + 4)
            Case 10 : graph.DrawLine(Pens.Red, 4, Y + L - 4, 10, Y + L - 4) : graph.DrawLine(Pens.Red, 10, Y + L - 4, L + 2, Y + 4) : graph.DrawLine(Pens.Red, L + 2, Y + 4, 50, Y + 4)
        End Select
        BG.Render(e.Graphics)
        BG.Dispose()
    End Sub

    Private Sub 基础构件面板_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ComboBox1.DropDownStyle = ComboBoxStyle.DropDownList
        ' Setting SelectedIndex raises SelectedIndexChanged, so at load TextBox1 is filled with
        ' "500" and TextBox4 is emptied.
        ComboBox1.SelectedIndex = 1
        ComboBox2.DropDownStyle = ComboBoxStyle.DropDownList
        ComboBox2.SelectedIndex = 0
        ComboBox3.SelectedIndex = 0
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' The default text matches how 取钩 parses it. Shapes 1, 4, 6 and 9 get one number, and the
        ' rest get "Z,leg".
        Select Case ComboBox1.SelectedIndex
            Case 0 : TextBox1.Text = ""
            Case 1, 4, 6, 9 : TextBox1.Text = "500"
            Case Else : TextBox1.Text = "200,500"
        End Select
    End Sub

    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles ComboBox2.SelectedIndexChanged
        Select Case ComboBox2.SelectedIndex
            Case 0 : TextBox4.Text = ""
            Case 1, 4, 6, 9 : TextBox4.Text = "500"
            Case Else : TextBox4.Text = "200,500"
        End Select
    End Sub

    Private Sub Button3_Click_1(ByVal sender As System.Object, ByVal e As EventArgs) Handles Button3.Click
        NumEval.Deformation(TextBox6.Text)
        ' If the joint check fails, the handler returns before any setting is stored.
        If CalSteelLine.接头长度检查(TextBox6.Text, ComboBox3.SelectedIndex) = False Then Return
        JointFormula = TextBox6.Text
        StockLength = Val(TextBox7.Text)
        JointType = ComboBox3.SelectedIndex
        ' Val gives 0 for blank or non-numeric text, so such input becomes 9000. The value is
        ' written back to the box so the user sees it.
        If StockLength < 6000 Then StockLength = 9000 : TextBox7.Text = 9000
        Command("JiChuGangJingToolCoomB")
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles Button2.Click
        设置弯钩2()
        If 弯钩有效 Then Command("JiChuGangJingToolCoomC")
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles Button5.Click
        设置弯钩2()
        If 弯钩有效 Then Command("JiChuGangJingToolCoomD")
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles Button6.Click
        设置弯钩2()
        If 弯钩有效 Then Command("JiChuGangJingToolCoomE")
    End Sub
    Private Sub 设置弯钩2()
        缩进 = Val(TextBox5.Text)
        弯钩2 = 取钩(ComboBox2, TextBox4)
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles Button4.Click
        ' 弯钩有效 still holds the result of the last hook read, so a failed hook entry also blocks this
        ' command.
        If 弯钩有效 Then Command("JiChuGangJingToolCoomF")
    End Sub

    Private Sub Button18_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles Button18.Click
        ' Runs with no validation and no settings read from this panel.
        Command("SteelLineToolCoomM")
    End Sub

End Class
