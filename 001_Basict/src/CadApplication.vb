Imports System.Drawing.Drawing2D
Imports System.Xml

' The base layer of the drawing program that CAD_Text, J_Line and J_LineS build on, with the
' members those shapes use.
Namespace Global.CadApplication.CADDraw

    Public Enum emShapeTypeName
        CAD_Text
        CAD_Line
        CAD_LineS
    End Enum

    ''' <summary>
    ''' CAD_Text raises it to draw its text: text, offset matrix, start point, font and brush.
    ''' </summary>
    Public Delegate Sub EndDrawText(ByVal txt As String, ByVal offsetMatrix As Matrix, ByVal pt As PointF, ByVal font As Font, ByVal br As Brush)

    ''' <summary>
    ''' The drawing control that hosts the shapes.
    ''' </summary>
    Public Class CAD_Draw
        Inherits Control
    End Class

    <Serializable()>
    Public Class BaseShape
        Public ShapeType As emShapeTypeName
        Public StartLocation As PointF
        Public Wsize As String
        Public Lid As Integer
        Public FontSize As Single
        Public FontName As String
        Public FontBold As Boolean
        Public FontItalic As Boolean
        Public FontUnderline As Boolean
        Public FontRotateAngle As Single
        Public FlipX As Boolean
        Public FlipY As Boolean
        Public TextAlign As EnumText.TextalignEnum
        <NonSerialized()>
        Public Area As GraphicsPath
        Public color As Color = Color.Black
        Public IsSelect As Boolean
        Public ID As Integer
        <NonSerialized()>
        Public Container As Control

        Public Sub New()
        End Sub
        ''' <summary>
        ''' Each shape reads its own attributes after this.
        ''' </summary>
        Public Sub New(ByVal xml As XmlNode)
        End Sub

        ''' <summary>
        ''' Loads the shape that the node's name stands for: Text, Line, Lines or XLine.
        ''' </summary>
        Public Shared Function newFromXML(ByVal xml As XmlNode) As BaseShape
            Select Case xml.Name
                Case "Text"
                    Return New Basict.CAD_Text(xml)
                Case "Line"
                    Return New Basict.J_Line(xml)
                Case "Lines"
                    Return New Basict.J_LineS(xml)
                Case "XLine"
                    Return New X_Line(xml)
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' A coordinate plus its offset as Lisp number text.
        ''' </summary>
        Public Function ConvertD(ByVal d As Single, ByVal offset As Single) As String
            Return (d + offset).ToString(Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Drops the outline so that it is built again from the current state.
        ''' </summary>
        Public Sub ReNewPath()
            Me.Area = Nothing
        End Sub

        Public Overridable Sub Move(ByVal nx As Single, ByVal ny As Single)
            Me.StartLocation.X += nx
            Me.StartLocation.Y += ny
        End Sub
        Public Overridable Sub Draw(ByVal g As Graphics, ByVal zoom As Single, Optional ByVal Black As Boolean = False)
        End Sub
        Public Overridable Function IntersectsWith(ByVal rect As RectangleF) As Boolean
            Return False
        End Function
        Public Overridable Function SurroundedBy(ByVal rect As RectangleF) As Boolean
            Return False
        End Function
        Public Overridable Sub SetControl(ByVal control As Control, ByVal cad As CAD_Draw)
            Me.Container = control
        End Sub
        Public Overridable Function FindPoint(ByVal box As RectangleF) As Object
            Return Nothing
        End Function
        Public Overridable Function FindMiddlePt(ByVal pot As PointF) As PointF?
            Return Nothing
        End Function
        Public Overridable Function FindVertexPt(ByVal pot As PointF) As PointF?
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' 无理直线: the unbounded line through SPoint and EPoint.
    ''' </summary>
    <Serializable()>
    Public Class X_Line
        Inherits BaseShape
        Public SPoint As PointF
        Public EPoint As PointF

        Public ReadOnly Property XMLstring As String
            Get
                Return "<XLine StartX=""" & Me.SPoint.X & """ StartY=""" & Me.SPoint.Y & """ EndX=""" & Me.EPoint.X & """ EndY=""" & Me.EPoint.Y & """ />"
            End Get
        End Property
        Sub New(ByVal xml As XmlNode)
            MyBase.New(xml)
            Dim obj As XmlAttributeCollection = xml.Attributes
            Me.SPoint = New PointF(CSng(obj(0).Value), CSng(obj(1).Value))
            Me.EPoint = New PointF(CSng(obj(2).Value), CSng(obj(3).Value))
        End Sub
    End Class

End Namespace

Namespace Global.CadApplication.EnumText

    ''' <summary>
    ''' Taken as a StringAlignment number; CAD_Text offsets it by its sa argument.
    ''' </summary>
    Public Enum TextalignEnum
        MiddleCenter = 1
    End Enum

End Namespace

Namespace Global.CadApplication

    ''' <summary>
    ''' What the shapes read of the program's main form: how texts are drawn (0 not at all,
    ''' 1 drawn, 2 edited in place).
    ''' </summary>
    Public Class MDIForm1
        Public Shared TextEditMode As Integer = 1
    End Class

End Namespace
