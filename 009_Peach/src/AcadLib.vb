Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Global.AcadLib
    ''' <summary>Plane rotations of points given as coordinates, arrays or Point2d, and the angle at a corner.</summary>
    Public Class Geometry
        ''' <summary>(x, y) turned by a about c, as {x, y}.</summary>
        Public Shared Function Rotation(ByVal x As Double, ByVal y As Double, ByVal c As Double(), ByVal a As Double) As Double()
            Dim s = Math.Sin(a), k = Math.Cos(a), dx = x - c(0), dy = y - c(1)
            Return {c(0) + dx * k - dy * s, c(1) + dx * s + dy * k}
        End Function

        ''' <summary>p turned about c by the angle whose sine and cosine are given.</summary>
        Public Shared Function Rotation(ByVal p As Autodesk.AutoCAD.Geometry.Point2d, ByVal c As Autodesk.AutoCAD.Geometry.Point2d, ByVal sin As Double, ByVal cos As Double) As Autodesk.AutoCAD.Geometry.Point2d
            Dim dx = p.X - c.X, dy = p.Y - c.Y
            Return New Autodesk.AutoCAD.Geometry.Point2d(c.X + dx * cos - dy * sin, c.Y + dx * sin + dy * cos)
        End Function

        ''' <summary>The angle at b turned counter-clockwise from the edge to a to the edge to c (0..2π), points as {x, y}.</summary>
        Public Shared Function Vamgle(ByVal a As Double(), ByVal b As Double(), ByVal c As Double()) As Double
            Dim r = Math.Atan2(c(1) - b(1), c(0) - b(0)) - Math.Atan2(a(1) - b(1), a(0) - b(0))
            Return If(r < 0, r + 2 * Math.PI, r)
        End Function
    End Class

    ''' <summary>Rotation and coordinate access on the host's points.</summary>
    Public Module PointExtensions
        <Extension()>
        Public Function Rotation(ByVal p As Autodesk.AutoCAD.Geometry.Point3d, ByVal c As Autodesk.AutoCAD.Geometry.Point3d, ByVal a As Double) As Autodesk.AutoCAD.Geometry.Point3d
            Dim r = Geometry.Rotation(p.X, p.Y, {c.X, c.Y}, a)
            Return New Autodesk.AutoCAD.Geometry.Point3d(r(0), r(1), p.Z)
        End Function
        <Extension()>
        Public Function Rotation(ByVal p As Autodesk.AutoCAD.Geometry.Point2d, ByVal c As Autodesk.AutoCAD.Geometry.Point2d, ByVal a As Double) As Autodesk.AutoCAD.Geometry.Point2d
            Return Geometry.Rotation(p, c, Math.Sin(a), Math.Cos(a))
        End Function
        ''' <summary>Coordinate i: 0 X, 1 Y, 2 Z.</summary>
        <Extension()>
        Public Function Coordinate(ByVal p As Autodesk.AutoCAD.Geometry.Point3d, ByVal i As Integer) As Double
            Return If(i = 0, p.X, If(i = 1, p.Y, p.Z))
        End Function
    End Module
End Namespace

''' <summary>Layers of the active drawing.</summary>
Public Class LayerTools
    Public Shared Sub AddLayer(ByVal name As String)
        Module1.AddLayer(name)
    End Sub
    Public Shared Sub SetCurrentLayer(ByVal name As String)
        Dim lt As LayerTable = 数据库.LayerTableId.GetObject(OpenMode.ForRead)
        数据库.Clayer = lt(name)
    End Sub
End Class

''' <summary>Temporary zoom around a crossing selection.</summary>
Public Class E_API
    Public Shared Sub ZoomStart(ByVal p1 As Autodesk.AutoCAD.Geometry.Point2d, ByVal p2 As Autodesk.AutoCAD.Geometry.Point2d)
        Module1.ZoomStart(p1, p2)
    End Sub
    Public Shared Sub ZoomEnd()
        Module1.ZoomEnd()
    End Sub
End Class
