''' <summary>
''' Edits the label text and height stored in a polyline's "fenvilix" extended data. The constructor
''' loads entries 3 to 5 into the form and prefixes the title according to the type code. OK
''' rebuilds the whole record in the order the drawing overrule reads: 30 at index 1, the text at 4,
''' the height at 5 and the offset point at 6. It then writes the record back.
''' </summary>
Public Class MBDialog
    Dim outline As Autodesk.AutoCAD.DatabaseServices.Polyline = Nothing
    Private ID As Integer = 0
    Public Sub New(ByVal pl As Autodesk.AutoCad.DatabaseServices.Polyline)
        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。
        outline = pl
        Dim buff = pl.XData
        ' Type code 0, 1 or any other value picks the title prefix below and is written back
        ' unchanged.
        ID = buff(3).Value
        textBox1.Text = buff(4).Value
        textBox2.Text = buff(5).Value

        Select Case ID
            Case 0 '墙,画长方体
                Text = "墙" & Text
            Case 1 '板,画梁和描绘封闭轮廓
                Text = "板" & Text
            Case Else '自动画梁
                Text = "梁" & Text
        End Select

    End Sub

    'OK 按钮事件 
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        '取数据
        outline.UpgradeOpen()
        '制作新数据
        Dim buff As New Autodesk.AutoCad.DatabaseServices.ResultBuffer
        ' The record is rebuilt rather than patched, so the order of these Add calls fixes each
        ' index.
        buff.Add(New Autodesk.AutoCad.DatabaseServices.TypedValue(Autodesk.AutoCad.DatabaseServices.DxfCode.ExtendedDataRegAppName, "fenvilix"))
        buff.Add(New Autodesk.AutoCad.DatabaseServices.TypedValue(Autodesk.AutoCad.DatabaseServices.DxfCode.ExtendedDataInteger16, 30))
        buff.Add(New Autodesk.AutoCad.DatabaseServices.TypedValue(Autodesk.AutoCad.DatabaseServices.DxfCode.ExtendedDataInteger16, 1))
        buff.Add(New Autodesk.AutoCad.DatabaseServices.TypedValue(Autodesk.AutoCad.DatabaseServices.DxfCode.ExtendedDataInteger16, ID))
        ' Non-positive or non-numeric input keeps the stored height. Values under 30 are scaled by
        ' 1000, so 3.2 becomes 3200, and the result is then rounded to Integer.
        Dim dbl As Single = Val(textBox2.Text)
        If (dbl <= 0) Then
            dbl = outline.XData(5).Value
        ElseIf (dbl < 30) Then
            dbl *= 1000
        End If
        Dim height As Integer = dbl
        buff.Add(New Autodesk.AutoCad.DatabaseServices.TypedValue(Autodesk.AutoCad.DatabaseServices.DxfCode.ExtendedDataAsciiString, textBox1.Text.Trim))
        buff.Add(New Autodesk.AutoCad.DatabaseServices.TypedValue(Autodesk.AutoCad.DatabaseServices.DxfCode.ExtendedDataInteger16, height))
        '判断是否存在文字定位点
        If outline.XData.AsArray.Length < 7 Then
            buff.Add(New Autodesk.AutoCad.DatabaseServices.TypedValue(Autodesk.AutoCad.DatabaseServices.DxfCode.ExtendedDataWorldXDisp, MBClass.GetTextPoint(outline, outline.XData(3).Value)))
        Else
            buff.Add(outline.XData(6))
        End If

        '写入数据
        outline.XData = buff

        ' Setting DialogResult lets the caller tell OK from Cancel.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    'Cancel 按钮事件 
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


End Class
