' Hosts a property grid bound to the shared CtForm_Tool.Settings object, and its two buttons start
' CtFormToolA or CtFormToolB through Command. Loading the form also gives the grid to
' CtForm_Tool.Grid.
Imports Autodesk.AutoCAD.DatabaseServices

Partial Public Class CtForm
    Inherits System.Windows.Forms.UserControl
    Public Settings As New 计算设置

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Both direction-bar settings must be non-empty; otherwise the click does nothing.
        If CtForm_Tool.Settings.XDirectionBar = "" Or CtForm_Tool.Settings.YDirectionBar = "" Then Exit Sub
        Command("CtFormToolA")
    End Sub

    Private Sub PropertyGrid1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PropertyGrid1.Click

    End Sub

    Private Sub CtForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PropertyGrid1.SelectedObject = CtForm_Tool.Settings
        CtForm_Tool.Grid = PropertyGrid1
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If CtForm_Tool.Settings.XDirectionBar = "" Or CtForm_Tool.Settings.YDirectionBar = "" Then Exit Sub
        Command("CtFormToolB")
    End Sub
End Class
