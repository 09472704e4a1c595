Imports System.Drawing.Drawing2D
' The half of CAD_Text that draws or edits the text once Draw has set up the Graphics.
Partial Public Class CAD_Text
    ''' <summary>
    ''' The Graphics of the running Draw, with the text's place, angle and zoom applied.
    ''' </summary>
    <NonSerialized()>
    Private _graphics As Graphics

    ''' <summary>
    ''' TextEditMode 1: draws the text.
    ''' </summary>
    Private Sub KillText3(ByVal txt As String, ByVal offsetMatrix As Matrix, ByVal pt As PointF, ByVal font As Font, ByVal br As Brush)
        _graphics.MultiplyTransform(offsetMatrix)
        Using format As StringFormat = Me.StringFormat
            _graphics.DrawString(txt, font, br, 0, 0, format)
        End Using
    End Sub

    ''' <summary>
    ''' TextEditMode 2: shows the text in the container's TextBox at the text's place on screen,
    ''' where typing changes Text and leaving hides the box.
    ''' </summary>
    Private Sub ModifyText(ByVal txt As String, ByVal offsetMatrix As Matrix, ByVal pt As PointF, ByVal font As Font, ByVal br As Brush)
        Dim p() As PointF = {PointF.Empty}
        Using t As Matrix = _graphics.Transform
            t.TransformPoints(p)
        End Using
        RemoveHandler _textBox.TextChanged, AddressOf TextBox_TextChanged
        RemoveHandler _textBox.LostFocus, AddressOf TextBox_LostFocus
        _textBox.Text = txt
        _textBox.Font = font
        _textBox.ForeColor = CType(br, SolidBrush).Color
        _textBox.Location = Point.Round(p(0))
        _textBox.Visible = True
        AddHandler _textBox.TextChanged, AddressOf TextBox_TextChanged
        AddHandler _textBox.LostFocus, AddressOf TextBox_LostFocus
    End Sub
End Class
