''' <summary>
''' Base type for the drawable shapes. It holds the display state, pen weight, colour and dash
''' style, plus a list of child shapes in Controls. Pickup, Draw and Move are overridable defaults:
''' Pickup returns False, Draw does nothing, and Move only raises onMove. DetonateSendOut lets
''' outside code raise onSendOut for this shape.
''' </summary>
<Serializable()> _
Public Class BaseShape

    Sub New()
    End Sub
    Public Show As DrawType = DrawType.Normal
    Public Weight As Single = 0
    Public PColor As Color = Color.White
    Public PenStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid
    '----------------------------
    Public Tag As Object

    Public Controls As List(Of BaseShape)

    '事件处理：移动时将自己的引用发送给调用者（所以必须知道自己是什么类型,模型数据控件属于所在容器的一部分，只有容器释放后才会被释放，
    Event onMove(ByVal sender As Object)
    Event onSendOut(ByVal sender As Object)

    Overridable Function Pickup(ByVal rect As RectangleF) As Boolean
        Return False
    End Function
    Overridable Sub Draw(ByVal g As Graphics, ByVal z As Single)

    End Sub
    Overridable Sub Move(ByVal nX As Single, ByVal nY As Single)
        RaiseEvent onMove(Me)
    End Sub
    Sub DetonateSendOut()
        RaiseEvent onSendOut(Me)
    End Sub
End Class
