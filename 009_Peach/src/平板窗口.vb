' Hosts a PropertyGrid bound to 平板计算.板属性 and gives its control to 平板计算.PropertyGrid, so other code
' can reach the grid. Each of the six buttons sets 平板计算.IsSet and passes a different command name
' to Command.
Option Explicit On
Public Class 平板窗口

    Private Sub 平板窗口_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' SelectedObject is assigned on Load, so the grid shows the current 板属性 instance each time
        ' the form loads.
        Me.PropertyGrid1.SelectedObject = 平板计算.板属性
        平板计算.PropertyGrid = Me.PropertyGrid1
        Me.PropertyGrid1.HelpVisible = True
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        平板计算.IsSet = True
        Command("GangJingToolPinBanBuJingA")

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        平板计算.IsSet = True
        Command("GangJingToolPinBanBuJingB")
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        平板计算.IsSet = True
        Command("GangJingToolPinBanBuJingC")

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        平板计算.IsSet = True
        Command("GangJingToolPinBanBuJingB2")
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        平板计算.IsSet = True
        Command("GangJingToolPinBanBuJingB3")
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        平板计算.IsSet = True
        Command("GangJingToolPinBanBuJingA2")
    End Sub
End Class
