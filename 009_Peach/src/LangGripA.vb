' A custom grip that carries a shape selector, an index and flags alongside its grip point, and
' draws itself as a circle or a diamond. The drawn size follows the grip size in pixels, converted
' to drawing units through the viewport's pixel density at the grip point.
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface
Public Class LangGripA
    Inherits GripData

    Public Index As Integer
    Public Flags As Integer
    Public ShapeKind As Integer
    Sub New(ByVal pt As Point3d, ByVal U As Integer, ByVal i As Integer, ByVal f As Integer)
        ShapeKind = U
        Index = i
        Flags = f
        Me.GripPoint = pt
    End Sub
    Public Overrides Function ViewportDraw(ByVal worldDraw As Autodesk.AutoCAD.GraphicsInterface.ViewportDraw, ByVal entityId As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByVal type As Autodesk.AutoCAD.DatabaseServices.GripData.DrawType, ByVal imageGripPoint As System.Nullable(Of Autodesk.AutoCAD.Geometry.Point3d), ByVal gripSizeInPixels As Integer) As Boolean
        Dim pixelsPerUnit As Point2d = worldDraw.Viewport.GetNumPixelsInUnitSquare(GripPoint)
        ' Pixels divided by pixels per unit gives drawing units; for example, 10 pixels at 5
        ' pixels per unit gives a size of 2.
        Dim gripSize = gripSizeInPixels / (pixelsPerUnit.X)
        ' A ShapeKind of 0 draws a circle whose radius is 0.9 of the size. Any other value draws
        ' the diamond.
        If ShapeKind = 0 Then
            worldDraw.Geometry.Circle(GripPoint, 0.9 * gripSize, worldDraw.Viewport.ViewDirection)
        Else
            worldDraw.Geometry.Polygon(DiamondPoints(gripSize))
        End If
        Return True
    End Function
    ''' <summary>
    ''' Diamond with half-height 0.9*size and half-width 1.732 times that; size = 2 gives about
    ''' 1.8 by 3.12. Every point gets Z = 0.
    ''' </summary>
    Private Function DiamondPoints(ByVal size As Double) As Point3dCollection
        Dim vv As Double = size * 0.9
        Dim k As Double = vv * 1.732
        Dim pts As New Point3dCollection
        ' The vertices run left, top, right, bottom around the grip point.
        pts.Add(New Point3d(GripPoint.X - k, GripPoint.Y, 0))
        pts.Add(New Point3d(GripPoint.X, GripPoint.Y + vv, 0))
        pts.Add(New Point3d(GripPoint.X + k, GripPoint.Y, 0))
        pts.Add(New Point3d(GripPoint.X, GripPoint.Y - vv, 0))
        Return pts
    End Function
End Class
