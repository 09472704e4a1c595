' A single point that works both as a shape on its own and as the handle of other shapes. It draws
' as a fixed-size blue square with a yellow border, centred on its zoomed position. Pickup tests
' whether the point lies inside the hit rectangle, and Move shifts it. For text editing,
' GetTextBox makes a borderless TextBox tagged with this point, and SetControl sizes and places it
' just off the point. When the box loses focus, its text goes to Text, which raises onSetText, and
' then the box is disposed.
Imports System.Drawing.Drawing2D

<Serializable()> _
Public Class Y_Point
    Inherits BaseShape

    Public X As Single
    Public Y As Single
    Public ShowTextBox As Boolean = False
    Sub New()
    End Sub

    Sub New(ByVal nx As Single, ByVal ny As Single)
        Me.X = nx
        Me.Y = ny
    End Sub
    Sub New(ByVal pt As PointF)
        Me.X = pt.X
        Me.Y = pt.Y
    End Sub
    Property Point() As PointF
        Get
            Return New PointF(Me.X, Me.Y)
        End Get
        Set(ByVal value As PointF)
            Me.X = value.X
            Me.Y = value.Y
        End Set
    End Property

    ''' <summary>
    ''' Writing Text stores nothing; it only raises this event with the new string.
    ''' </summary>
    Event onSetText(ByVal str As String)  '用于子控件的事件传递
    WriteOnly Property Text() As String
        Set(ByVal vStr As String)
            RaiseEvent onSetText(vStr)
        End Set
    End Property
    ''绘制控件本身
    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics, ByVal z As Single)
        Using br As New SolidBrush(Color.Blue), pn As New Pen(Color.Yellow, 0)
            ' The square is 10 units wide at every zoom, because only its centre is scaled.
            g.FillRectangle(br, Me.X * z - 5, Me.Y * z - 5, 10, 10)
            g.DrawRectangle(pn, Me.X * z - 5, Me.Y * z - 5, 10, 10)
        End Using

    End Sub
    ''本控件的捡起函数，即上层调用点捡起时调用该函数
    Public Overrides Function Pickup(ByVal rect As System.Drawing.RectangleF) As Boolean
        ' RectangleF.Contains leaves out points on the right and bottom edges.
        Return rect.Contains(Me.X, Me.Y)
    End Function
    ''命令本控件移动函数，即命令本点基于原坐标移动 dxy
    Public Overrides Sub Move(ByVal nX As Single, ByVal nY As Single)
        Me.X += nX
        Me.Y += nY
        MyBase.Move(nX, nY)
    End Sub


    Public Sub SetControl(ByVal control As Control, ByVal cad As SmallCAD)
        ' Font size follows the zoom: 80 times Zoom, so Zoom 0.2 gives size 16.
        control.Font = New Font("宋体", 80 * cad.Zoom)
        Dim Ptxb As PointF
        Dim myS As SizeF
        Using mgcs As Graphics = control.CreateGraphics, mFont As New Font("宋体", 80 * cad.Zoom)
            ' An extra "4" is measured to leave room for the next typed character.
            myS = mgcs.MeasureString(control.Text & "4", mFont)
        End Using
        ' The anchor is 150 drawing units away from the point along Y and is converted with
        ' cad.GetFromPoint; the box is centred on it horizontally.
        Ptxb = cad.GetFromPoint(Me.X, Me.Y + 150)
        control.Left = CInt(Ptxb.X - myS.Width / 2)
        control.Top = CInt(Ptxb.Y)
        control.Width = CInt(myS.Width + 5)
        control.Height = CInt(myS.Height)
    End Sub
    ''得到一个合适的文本输入文本框
    Public Function GetTextBox() As TextBox
        Dim mytb As New TextBox
        mytb.Tag = Me
        mytb.ForeColor = Color.Blue
        mytb.BorderStyle = BorderStyle.None
        mytb.TextAlign = HorizontalAlignment.Center
        AddHandler mytb.TextChanged, AddressOf TextBox_TextChanged
        AddHandler mytb.LostFocus, AddressOf TextBox_LostFocus
        ' The point stays in Hit state while its text box is open.
        Me.Show = DrawType.Hit
        Return mytb
    End Function
    '控件事件：文本改变时自动调整大小（连带位置）
    Private Sub TextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim myTxb As TextBox = CType(sender, TextBox)
        Dim xW As Integer = myTxb.Width
        Dim myS As SizeF = TextRenderer.MeasureText(myTxb.Text & "4", myTxb.Font)
        myTxb.Width = Convert.ToInt32(myS.Width + 5)
        ' Left moves by half the change in width to keep the box centred: a width going from 50 to
        ' 60 moves Left by -5.
        myTxb.Left += (xW - myTxb.Width) / 2
    End Sub
    '控件事件： 文本框 失去焦点时赋值
    Private Sub TextBox_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim myTxb As TextBox = CType(sender, TextBox)
        ' Tag is late-bound here, and setting its Text raises onSetText on the point that made
        ' this box.
        myTxb.Tag.Text = myTxb.Text
        ' The box is disposed after its text is committed, so each edit needs a new one from
        ' GetTextBox.
        myTxb.Dispose()
    End Sub
End Class
