' Dialog that edits the "fenvilix" XData on a drawing Line or Polyline. Each constructor reads the
' XData, keeps the buffer and its string item in fields, and fills the text boxes; which boxes are
' enabled depends on the integer at index 1. On OK, the edits are merged back into the string with
' Expression.SetValue, the entity is upgraded to write and its XData replaced. For a polyline, its
' shape is also rebuilt through OverrulePolylineGrip.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports System

Public Class 钢筋编辑
    ''' <summary>
    ''' openLine is late-bound so one handler can call UpgradeOpen and set XData on either entity
    ''' type; it stays Nothing unless a constructor accepts the XData. Len keeps the stored point's
    ''' X so OK can write it back unchanged.
    ''' </summary>
    Dim openLine As Object, Len As Double = 0
    ''' <summary>
    ''' Xdat is the original buffer, read by index again on OK; Data is its index-3 string, edited
    ''' in place and written back.
    ''' </summary>
    Dim Xdat As ResultBuffer, Data As String = ""
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        TextBox5.Text = TextBox5.Text.Replace(" ", "") '删掉空格
        If TypeOf (openLine) Is Autodesk.AutoCAD.DatabaseServices.Line Then
            Dim JJ As New OddsBet(TextBox1.Text, False)
            ' A non-positive Rate shows a warning and leaves the dialog open with nothing written.
            If JJ.Rate > 0 Then
                Dim Zu As Integer = Xdat(1).Value
                Expression.SetValue(Data, "号", TextBox5.Text)
                ' Type codes above 4 take Text2 instead of Text, matching what the constructor
                ' displayed for types 5 and 6.
                Expression.SetValue(Data, "D", If(Zu > 4, JJ.Text2, JJ.Text))
                Dim JC As Integer, sExpress As String = TextBox6.Text
                NumEval.Deformation(sExpress)
                ' Both "d" and "D" in the user's expression are bound to the same value; the
                ' result goes through Val and is stored as an Integer.
                JC = Val(NumEval.Eval(sExpress, "d", JJ.Value1, "D", JJ.Value1))
                Expression.SetValue(Data, "JC", JC)
                ' The value is floored at 100: "60" or an empty box gives 100, "250" stays 250.
                Dim Hs As Integer = Math.Max(Val(TextBox7.Text), 100)
                Expression.SetValue(Data, "H", Hs)
                ' The entity is assumed to be open for read; it must be upgraded to write before
                ' XData can be assigned.
                openLine.UpgradeOpen()
                If Zu = 6 Then
                    ' Type 6 keeps items 2, 4 and 5 from the old buffer, since its other boxes are
                    ' disabled.
                    openLine.XData = Module1.GetXData2(6, 1041, Xdat(2).Value, 1000, Data, 1012, Xdat(4).Value, 1013, Xdat(5).Value)
                Else
                    Dim PJD As New IntPair(TextBox2.Text)
                    ' The point keeps the old X and takes Y,Z from TextBox2: stored (1200,3,5)
                    ' edited to "4,6" becomes (1200,4,6). Type 5 always writes 0 in place of
                    ' TextBox4.
                    openLine.XData = Module1.GetXData2(Zu, 1071, CDbl(If(Zu = 5, 0, Val(TextBox4.Text))), 1000, Data, 1010, New Point3d(Len, PJD.First, PJD.Second))
                End If
                DialogResult = Windows.Forms.DialogResult.OK
                Close()
            Else
                MsgBox("钢筋标注不正确", , "操作提示")
            End If
        ElseIf TypeOf (openLine) Is Autodesk.AutoCAD.DatabaseServices.Polyline Then
            Dim JJ As New OddsBet(TextBox1.Text, False)
            If JJ.Rate > 0 Then
                Expression.SetValue(Data, "号", TextBox5.Text)
                Expression.SetValue(Data, "D", JJ.Text)
                Expression.SetValue(Data, "MG", TextBox3.Text)
                Dim Hs As Integer = Math.Max(Val(TextBox7.Text), 100)
                Expression.SetValue(Data, "H", Hs)
                Dim PJD As New IntPair(TextBox2.Text)
                Dim pt As New Point3d(Len, PJD.First, PJD.Second)
                openLine.UpgradeOpen()
                ' Items 5, 6 and 7 are copied from the old buffer; the same new buffer is passed
                ' to SetPoly below.
                Dim resBuf As ResultBuffer = Module1.EditXData(4, 1071, Val(TextBox4.Text), 1000, Data, 1010, pt, 1011, Xdat(5).Value, 1012, Xdat(6).Value, 1040, Xdat(7).Value)
                openLine.XData = resBuf
                Dim DUI As Integer = Val(TextBox4.Text)
                Dim DD As Double = Xdat(7).Value
                Dim pts = OverrulePolylineGrip.GetPointS(openLine, Len, DUI, DD)
                Dim LX1, LyM As X_LineD
                LyM = New X_LineD(pts(0), pts(1))
                ' LX1 starts at LyM's start and runs at angle DD for twice DUI: DUI 50 and DD 0
                ' give an end 100 units to the right, before Rotation is applied.
                LX1 = New X_LineD(LyM.StartX, LyM.StartY, LyM.StartX + Math.Cos(DD) * DUI * 2, LyM.StartY + Math.Sin(DD) * DUI * 2)
                LX1 = LX1.Rotation
                OverrulePolylineGrip.SetPoly(openLine, LyM, LX1, resBuf)
                DialogResult = Windows.Forms.DialogResult.OK
                Close()
            Else
                MsgBox("钢筋标注不正确", , "操作提示")
            End If
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub 钢筋编辑_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    Sub New(ByVal Lx As Autodesk.AutoCAD.DatabaseServices.Line)

        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。
        Xdat = Lx.GetXDataForApplication("fenvilix")
        ' Without XData, openLine stays Nothing and OK only strips spaces without closing.
        If Not Xdat Is Nothing Then
            openLine = Lx
            Data = Xdat(3).Value
            TextBox5.Text = Expression.GetValue(Data, "号", False)
            TextBox6.Enabled = True
            TextBox6.Text = Expression.GetValue(Data, "JC", False)
            TextBox7.Text = Expression.GetValue(Data, "H", False)

            ' Types other than 3, 5 or 6 still set openLine but leave the type-specific boxes
            ' empty.
            If Xdat(1).Value = 3 Then

                TextBox4.Text = Xdat(2).Value
                TextBox1.Text = New OddsBet(Data, False).Text
                Dim st As Point3d = Xdat(4).Value
                Len = st.X
                TextBox2.Text = st.Y & "," & st.Z
            ElseIf Xdat(1).Value = 5 Then
                TextBox3.Enabled = False
                TextBox4.Enabled = False
                TextBox1.Text = New OddsBet(Data, False).Text2
                Dim st As Point3d = Xdat(4).Value
                Len = st.X
                TextBox2.Text = st.Y & "," & st.Z
            ElseIf Xdat(1).Value = 6 Then
                TextBox2.Enabled = False
                TextBox3.Enabled = False
                TextBox4.Enabled = False
                TextBox1.Text = New OddsBet(Data, False).Text2
            End If
        End If

    End Sub
    Sub New(ByVal Lx As Autodesk.AutoCAD.DatabaseServices.Polyline)

        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。
        Xdat = Lx.GetXDataForApplication("fenvilix")
        If Not Xdat Is Nothing Then
            ' Only type code 4 makes a polyline editable here.
            If Xdat(1).Value = 4 Then
                openLine = Lx
                TextBox4.Text = Xdat(2).Value
                Data = Xdat(3).Value
                TextBox5.Text = Expression.GetValue(Data, "号", False)
                TextBox1.Text = New OddsBet(Data, False).Text
                TextBox7.Text = Expression.GetValue(Data, "H", False)
                Dim st As Point3d = Xdat(4).Value
                Len = st.X
                TextBox2.Text = st.Y & "," & st.Z
                TextBox3.Enabled = True
                TextBox3.Text = Expression.GetValue(Data, "MG", False)

            End If
        End If
    End Sub
End Class
