' Wraps an AutoCAD Line with a steel bar's label text, hook points and joint list. Spoint and
' Epoint read and write the line's endpoints as 2D points, always setting Z to 0. LineSegment is
' built from those points, and isParallelTo compares two bars through it.
Imports adm = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Class SteelLine
    Public Line As Line

#Region "属性"

#Region "文本属性"
    Public JBtext As String
    Private BZtext As String


    Public Haotext As String
    Public LHook As Point3d
    Public RHook As Point3d
    Public TextHeight As Point3d
    Private TextPoint As Double
#End Region

#Region "用于存储属性"
    Public JetouS As List(Of Point3d)

#End Region


    ''' <summary>
    ''' Each Get returns a new ComboBet built from JBtext. Editing that instance changes nothing
    ''' until it is assigned back.
    ''' </summary>
    Public Property JointLabel As ComboBet
        Get
            Return New ComboBet(JBtext, False)
        End Get
        Set(ByVal value As ComboBet)
            JBtext = value.Text
        End Set
    End Property


    ''' <summary>
    ''' Line must be set before these properties are used, because they go straight to its
    ''' endpoints.
    ''' </summary>
    Public Property Spoint As Point2d
        Get
            Return New Point2d(Me.Line.StartPoint.X, Me.Line.StartPoint.Y)
        End Get
        Set(ByVal value As Point2d)
            Me.Line.StartPoint = New Point3d(value.X, value.Y, 0)
        End Set
    End Property
    Public Property Epoint As Point2d
        Get
            Return New Point2d(Me.Line.EndPoint.X, Me.Line.EndPoint.Y)
        End Get
        Set(ByVal value As Point2d)
            Me.Line.EndPoint = New Point3d(value.X, value.Y, 0)
        End Set
    End Property

#End Region

    Public ReadOnly Property LineSegment As LineSegment2d
        Get
            Return New LineSegment2d(Spoint, Epoint)
        End Get
    End Property

    ''' <summary>
    ''' A tolerance of 10 on the point check is very loose next to the global default.
    ''' </summary>
    Public Function isParallelTo(ByVal sl As SteelLine)

        ' Global tolerance on the equal-vector check; tolerance 10 on the equal-point check.
        Return Me.LineSegment.IsParallelTo(sl.LineSegment, New Tolerance(Tolerance.Global.EqualVector, 10))
    End Function



End Class
