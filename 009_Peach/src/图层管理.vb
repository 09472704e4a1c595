' Each button sends a fixed AutoCAD command name to Command for locking, unlocking, turning layers
' off or on, exploding layers, or showing all. The combo box lets the user pick one object and
' stores its layer in the shared field 图层操作.分解图层.
Imports Autodesk.AutoCAD.DatabaseServices

Public Class 图层管理

    Private Sub Button17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button17.Click
        Command("_laylck")
    End Sub

    Private Sub Button18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button18.Click
        Command("LayersUnlockAll")
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Command("_layoff")
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Command("_layon")
    End Sub


    Private Sub ComboBox5_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox5.SelectedIndexChanged
        ' The last item, "提取图层...", acts as a pick trigger; choosing it rebuilds the list.
        If ComboBox5.SelectedIndex = ComboBox5.Items.Count - 1 Then
            ComboBox5.Items.Clear()
            图层操作.分解图层 = ""
            Dim ent As Entity = 单选对象("选择对象")
            If Not ent Is Nothing Then
                图层操作.分解图层 = ent.Layer
                ComboBox5.Items.Add(图层操作.分解图层)
            End If
            ComboBox5.Items.Add("提取图层...")
            ' With no pick, only the trigger remains and index -1 leaves nothing selected; index 0
            ' is never the last item here, so this handler does not re-trigger itself.
            If ComboBox5.Items.Count = 1 Then
                ComboBox5.SelectedIndex = -1
            Else
                ComboBox5.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub Button19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button19.Click
        Command("LayersExplodeAll")
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Command("SelectLayersShowAll")
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Command("LayersExplodeArea")
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Command("LayersExplodeAreaPoint")
    End Sub

End Class
