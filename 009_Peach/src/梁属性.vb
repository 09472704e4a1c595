' Dialog that edits one value in a polyline's extended data. OK normalises the textbox text
' through Expression.LjData and writes it back only when it differs from JiZong, returning OK in
' that case. Unchanged input or Cancel returns Cancel.
Imports Autodesk.AutoCAD.DatabaseServices
Public Class 梁属性
    Private PL As Polyline
    Private XData As LangPolyline.LData
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim FMS As String = Expression.LjData(TextBox1.Text)
        If FMS = XData.JiZong Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Else
            XData.JiZong = FMS
            ' Opening for write is needed before XData can be assigned.
            PL.UpgradeOpen()
            PL.XData = XData.GetXData
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub 梁属性_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
End Class
