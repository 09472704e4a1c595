Imports System.ComponentModel

''' <summary>
''' Settings of the wall tools (墙计算): cover, thickness, hooks, storey height, rows of vertical
''' bars, hook obstacle detection, wall number, horizontal/vertical/tie bar specs and the top lap
''' and bottom dowel lengths (expressions in d). Edited in the wall palette's property grid.
''' </summary>
Public Class 墙设置
    <Category("墙"), DisplayName("保护层")> Public Property BF As Integer = 25
    <Category("墙"), DisplayName("墙厚")> Public Property QW As Integer = 200
    <Category("墙"), DisplayName("弯钩")> Public Property Wg As Integer = 150
    <Category("墙"), DisplayName("层高")> Public Property QH As Integer = 3000
    <Category("墙"), DisplayName("立筋排数")> Public Property QB As Integer = 2
    <Category("墙"), DisplayName("弯钩检测")> Public Property ZD As Integer = 1
    <Category("墙"), DisplayName("编号")> Public Property BHao As String = "Q1+"
    <Category("钢筋"), DisplayName("水平筋")> Public Property Typ As String = "C10@200"
    <Category("钢筋"), DisplayName("立筋")> Public Property VJi As String = "C12@200"
    <Category("钢筋"), DisplayName("拉筋")> Public Property LAg As String = "A6@600"
    <Category("钢筋"), DisplayName("上接")> Public Property Tdata As String = "1.2*35*d"
    <Category("钢筋"), DisplayName("下插")> Public Property Bdata As String = "35*d"
End Class
