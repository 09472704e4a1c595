' Holds a text shape: its content, font settings, alignment and insertion point. It saves them as
' one XML element that is read back by attribute position, and exports them as an AutoCAD Lisp
' mtext command. Draw attaches the event handler that matches MDIForm1.TextEditMode and rebuilds
' the outline path with SetAreaPath. It then sets up the graphics transform and raises
' FistDrawText with the text, an offset matrix, a font and a brush. SetControl links the shape to
' a host text box, and the TextBox handlers copy edits back into Text and clear the cached path so
' the next build uses the new content.
Imports CadApplication.CADDraw
Imports CadApplication.EnumText
Imports System.Drawing.Drawing2D
Imports System.Xml
<Serializable()>
Partial Public Class CAD_Text
    Inherits BaseShape
    ''' <summary>
    ''' Writes the text and then, in the order the XML constructor reads them by position, the
    ''' other 13 values; Lid goes under the attribute name Lib.
    ''' </summary>
    Public ReadOnly Property XMLstring As String
        Get
            Dim ss As String
            ' Booleans are written as True or False and TextAlign as its integer value, which are
            ' the forms the XML constructor's conversions read back. Only the text goes through
            ' SecurityElement.Escape.
            ss = "<Text Text=""" & Security.SecurityElement.Escape(Me.Text) & """ Wsize = """ & Me.Wsize & """ FontSize=""" & Me.FontSize & """ FlipX=""" & Me.FlipX & """ FlipY=""" & Me.FlipY & """ TextAlign=""" & CInt(Me.TextAlign) & """ FontName=""" & Me.FontName & """ Lib=""" & Me.Lid.ToString & """ FontBold=""" & Me.FontBold & """ FontItalic=""" & Me.FontItalic & """ FontUnderline=""" & Me.FontUnderline & """ FontRotateAngle=""" & Me.FontRotateAngle & """ X=""" & Me.StartLocation.X & """ Y=""" & Me.StartLocation.Y & """ />"
            Return ss
        End Get
    End Property
    ''' <summary>
    ''' Attributes are read by index, not by name, so a node must list them in exactly this
    ''' order from index 1 to 13. Index 0 holds the text.
    ''' </summary>
    Sub New(ByVal xml As XmlNode)
        MyBase.New(xml)
        Dim obj As XmlAttributeCollection = xml.Attributes
        Me.Text = obj(0).Value
        Me.Wsize = obj(1).Value
        Me.FontSize = CSng(obj(2).Value)
        ' CType from String to Boolean accepts the True and False that XMLstring writes.
        Me.FlipX = CType(obj(3).Value, Boolean)
        Me.FlipY = CType(obj(4).Value, Boolean)
        Me.TextAlign = CType(obj(5).Value, TextalignEnum)
        Me.FontName = obj(6).Value
        Me.Lid = obj(7).Value
        Me.FontBold = CType(obj(8).Value, Boolean)
        Me.FontItalic = CType(obj(9).Value, Boolean)
        Me.FontUnderline = CType(obj(10).Value, Boolean)
        Me.FontRotateAngle = CSng(obj(11).Value)
        Me.StartLocation.X = CSng(obj(12).Value)
        Me.StartLocation.Y = CSng(obj(13).Value)
    End Sub
    Public Sub New()
        ' With no arguments the text starts centred, and the other constructor starts from the
        ' same value.
        Me.TextAlign = EnumText.TextalignEnum.MiddleCenter
        Me.ShapeType = emShapeTypeName.CAD_Text
    End Sub
    Public Overrides Sub Move(ByVal nx As Single, ByVal ny As Single)
        Me.StartLocation.X += nx
        Me.StartLocation.Y += ny
        ' Unlike Offset, Move also calls ReNewPath after shifting, so the stored outline follows
        ' the new position.
        Me.ReNewPath()
    End Sub
    Public ReadOnly Property StringFormat As StringFormat
        Get
            ' A new StringFormat is made on each read, so the caller owns it and must dispose it,
            ' as SetAreaPath does with Using.
            Dim strFormat As New StringFormat
            strFormat.Alignment = Me.TextAlign
            Return strFormat
        End Get
    End Property
    Public Event onSetText(ByVal sender As Object, ByVal e As System.EventArgs)

    <NonSerialized()>
    Private _textBox As TextBox

    ''' <summary>
    ''' Vertical offset that Draw uses for some alignments. SetAreaPath fills it only while it is
    ''' still 0.
    ''' </summary>
    Private txtlength As Double
    ''' <summary>
    ''' 获取或设置文字内容
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Text As String
    ''' <summary>
    ''' Shifts only the insertion point and, unlike Move, leaves Area as it is.
    ''' </summary>
    Public Sub Offset(ByVal x As Single, ByVal y As Single)
        Me.StartLocation.X += x
        Me.StartLocation.Y += y
    End Sub

    Public ReadOnly Property CAD_InPoint As Double()
        Get
            ' Each read returns a new two-element array, X then Y, so changing it does not move
            ' the text.
            Return {Me.StartLocation.X, Me.StartLocation.Y}
        End Get
    End Property
    Public ReadOnly Property FocusPoint As PointF
        Get

        End Get
    End Property
    Public Sub New(ByVal txt As String, Optional ByVal h As Single = 100, Optional ByVal a As Single = 0, Optional ByVal fn As String = "宋体", Optional ByVal sa As Integer = 0, Optional ByVal tx As String = "", Optional ByVal sb As Integer = 0)
        Me.TextAlign = EnumText.TextalignEnum.MiddleCenter
        ' sa is added to MiddleCenter's underlying value. The default sa = 0 keeps MiddleCenter,
        ' and any other sa selects the enum value that many steps away.
        Me.TextAlign += sa
        Me.ShapeType = emShapeTypeName.CAD_Text
        Text = txt
        ' Starting at 0 lets the first SetAreaPath call record txtlength.
        Me.txtlength = 0
        Me.FontSize = h
        Me.FontRotateAngle = a
        Me.FontName = fn
        Me.Wsize = tx
        Me.Lid = sb
    End Sub
    Public Sub SetAreaPath()
        Using Temps As New Bitmap(20, 20), DGraphic As Graphics = Graphics.FromImage(Temps)
            ' Area is replaced before glyphs are added, so a rebuild never stacks onto the
            ' previous outline.
            Me.Area = New GraphicsPath
            Dim fotmat As Drawing.Text.TextRenderingHint = DGraphic.TextRenderingHint
        End Using
        ' The family and format are disposed when the block ends. AddString lays the outline at
        ' StartLocation, using FontSize as the em size in path units.
        Using family As New FontFamily(Me.FontName), format As StringFormat = Me.StringFormat
            If Me.FontBold Then
                If Me.FontItalic Then
                    ' Bold (1) plus Italic (2) gives 3, the same value as combining them with Or.
                    Me.Area.AddString(Me.Text, family, CType(FontStyle.Bold + FontStyle.Italic, Integer), Me.FontSize, Me.StartLocation, format)
                Else
                    Me.Area.AddString(Me.Text, family, CType(FontStyle.Bold, Integer), Me.FontSize, Me.StartLocation, format)
                End If

            Else
                If Me.FontItalic Then
                    Me.Area.AddString(Me.Text, family, CType(FontStyle.Italic, Integer), Me.FontSize, Me.StartLocation, format)
                Else
                    Me.Area.AddString(Me.Text, family, CType(FontStyle.Regular, Integer), Me.FontSize, Me.StartLocation, format)
                End If
            End If
        End Using
        Dim FO As Drawing2D.Matrix
        FO = New Drawing2D.Matrix(1, 0, 0, 1, 0, 0)
        Me.Area.Transform(FO)
        ' txtlength is set only on the first build after construction, while it is still 0.
        If Me.txtlength = 0 Then
            txtlength = FO.OffsetY
        End If
        FO.Dispose()
    End Sub
    Public Event FistDrawText As EndDrawText
    Public Overrides Sub Draw(ByVal g As Graphics, ByVal zoom As Single, Optional ByVal Black As Boolean = False)
        ' Both handlers are detached first and then at most one is attached again. Repeated draws
        ' therefore never leave a handler subscribed twice or both handlers subscribed at once.
        RemoveHandler FistDrawText, AddressOf ModifyText

        RemoveHandler FistDrawText, AddressOf KillText3
        Select Case MDIForm1.TextEditMode
            Case 0
                ' Mode 0 returns before anything is drawn, with no handler attached.
                Exit Sub
            Case 1
                RemoveHandler FistDrawText, AddressOf KillText3
                AddHandler FistDrawText, AddressOf KillText3
            Case 2
                RemoveHandler FistDrawText, AddressOf ModifyText
                AddHandler FistDrawText, AddressOf ModifyText
        End Select
        ' Clearing Area forces SetAreaPath to rebuild the outline on every draw, so edits to the
        ' text or font always show.
        Me.Area = Nothing
        If Area Is Nothing Then
            Me.SetAreaPath()
        End If
        Dim PTY As Integer
        Dim offx As Single, offy As Single

        Dim offsetMatrix As Matrix
        offsetMatrix = New Matrix(1, 0, 0, 1, 0, 0)
        Dim FO As Drawing2D.Matrix
        FO = New Drawing2D.Matrix(1, 0, 0, 1, 0, 0)
        PTY = Me.TextAlign And &H14
        Select Case PTY
            Case 0
                offx = 0 * FO.OffsetX
            Case 16
                offx = -FO.OffsetX
            Case 4
                offx = -FO.OffsetX
            Case 20
                offx = -2 * FO.OffsetX
        End Select
        PTY = Me.TextAlign And &H7
        Select Case PTY
            Case 0
                offy = 0 * Me.txtlength
            Case 1
                offy = Me.txtlength
            Case 2
                offy = txtlength
        End Select
        offsetMatrix.Translate(-offx, offy)
        ' Graphics transforms prepend by default. A point is therefore scaled by zoom first, then
        ' moved to StartLocation, then rotated by FontRotateAngle about g's original origin.
        g.RotateTransform(Me.FontRotateAngle)
        g.TranslateTransform(Me.StartLocation.X, Me.StartLocation.Y)
        g.ScaleTransform(zoom, zoom)
        ' Because the flip is prepended, handlers that use this matrix mirror the text vertically
        ' first and apply the offset translation afterwards.
        offsetMatrix.Scale(1.0!, -1.0!, MatrixOrder.Prepend)
        Dim colorselect As Color = Me.color
        g.SmoothingMode = Drawing2D.SmoothingMode.None
        If Me.IsSelect And (Not Black) Then
            colorselect = Color.Cyan
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        End If
        ' Black is checked after selection so that it overrides the cyan selection colour.
        If Black Then
            colorselect = Color.Black
        End If
        Dim br As Brush = New SolidBrush(colorselect)
        Me._graphics = g
        ' The four raises differ only in font style; the text, matrix, location and brush passed
        ' are the same.
        If Me.FontBold Then
            If Me.FontItalic Then
                RaiseEvent FistDrawText(Text, offsetMatrix, Me.StartLocation, New Font(Me.FontName, Me.FontSize, FontStyle.Bold Or FontStyle.Italic, GraphicsUnit.Point), br)
            Else
                RaiseEvent FistDrawText(Text, offsetMatrix, Me.StartLocation, New Font(Me.FontName, Me.FontSize, FontStyle.Bold, GraphicsUnit.Point), br)
            End If
        Else
            If Me.FontItalic Then
                RaiseEvent FistDrawText(Text, offsetMatrix, Me.StartLocation, New Font(Me.FontName, Me.FontSize, FontStyle.Italic, GraphicsUnit.Point), br)
            Else
                RaiseEvent FistDrawText(Text, offsetMatrix, Me.StartLocation, New Font(Me.FontName, Me.FontSize, FontStyle.Regular, GraphicsUnit.Point), br)
            End If
        End If
        br.Dispose()
        offsetMatrix.Dispose()
        FO.Dispose()
        ' AntiAlias is left set on g for whatever draws next.
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

    End Sub
    Public Overrides Function IntersectsWith(ByVal rect As RectangleF) As Boolean
        Return True
    End Function
    Public Overrides Function SurroundedBy(ByVal rect As System.Drawing.RectangleF) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' 当图元是先画出来，后加载到CADDraw上时，不执行Draw，因此需要显式调用
    ''' </summary>
    ''' <param name="control"></param>
    ''' <param name="cad"></param>
    ''' <remarks></remarks>
    Public Overrides Sub SetControl(ByVal control As Control, ByVal cad As CAD_Draw)
        MyBase.SetControl(control, cad)
        ' The text box is looked up before Area is built, and it receives the current Text once
        ' the path exists.
        Me._textBox = GetTextBox()
        If Me.Area Is Nothing Then
            Me.SetAreaPath()
        End If
        Me._textBox.Text = Me.Text
    End Sub

    Public Function GetTextBox() As TextBox
        ' The container's first control must be a TextBox. Otherwise CType throws
        ' InvalidCastException, and an empty Controls collection throws
        ' ArgumentOutOfRangeException.
        Return CType(Me.Container.Controls(0), TextBox)
    End Function
    Private Sub TextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Text = GetTextBox.Text
        ' Clearing Area makes the next path build use the new text.
        Me.Area = Nothing
    End Sub
    Private Sub TextBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ID = 0
        Me._textBox.Visible = False
    End Sub

    Public Function Lisp(ByVal nx As Single, ByVal ny As Single, Optional ByVal TTY As String = "", Optional ByVal Lay As String = "") As String
        Dim s As String
        Dim strP As String = "'(" & Me.ConvertD(Me.StartLocation.X, nx) & " " & Me.ConvertD(Me.StartLocation.Y, ny) & ")"
        Dim colors As String = ""
        ' The OLE colour number keeps red in the low byte and drops alpha: red (255) maps to 1
        ' and blue (16711680) to 4, any other colour to 3.
        Select Case ColorTranslator.ToOle(Me.color)
            Case 255
                colors = "1"
            Case 16711680
                colors = "4"
            Case Else
                colors = "3"
        End Select
        ' Without a layer the Lisp test below compares "" with "" and leaves the layer as it is.
        Dim layer As String = """"""
        If Lay = "" Then
        Else
            layer = """" & Lay & """"
        End If
        ' Backslashes are doubled before quotes are escaped, so the escape characters added for
        ' quotes are not doubled again; a"b\ becomes a\"b\\.
        Dim safeText As String = Replace(Replace(Me.Text, "\", "\\"), """", "\""")

        ' The mtext call passes the quoted text, then Wsize, then the converted insertion point as
        ' a quoted Lisp list.
        s = "(command ""mtext"" " & """" & safeText & """" & " " & Me.Wsize & " " & strP & "" & ")" + vbCrLf
        ' The colour is changed only when it differs from the drawing's current colour, and the
        ' layer only when one was given.
        s += "(if (/= " & colors & " (getvar ""cecolor""))" + vbCrLf
        s += "(command ""chprop"" """" ""C"" """ & colors & """ """")" + vbCrLf
        s += ")" + vbCrLf
        s += "(if (/= " & layer & " """")" + vbCrLf
        s += "(command ""chprop"" """" ""LA"" " & layer & " """")" + vbCrLf
        s += ")" + vbCrLf
        Return s
    End Function
End Class
