' Draws a custom grip as a red circle whose radius is set in screen pixels, so it keeps the same
' apparent size at any zoom.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Public Class ArcGrip
    Inherits GripData

    Public Overrides Function ViewportDraw(ByVal worldDraw As Autodesk.AutoCAD.GraphicsInterface.ViewportDraw, ByVal entityId As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByVal type As Autodesk.AutoCAD.DatabaseServices.GripData.DrawType, ByVal imageGripPoint As Autodesk.AutoCAD.Geometry.Point3d?, ByVal gripSizeInPixels As Integer) As Boolean
        Dim pixelsPerUnit As Point2d = worldDraw.Viewport.GetNumPixelsInUnitSquare(Me.GripPoint)
        worldDraw.SubEntityTraits.Color = 1
        ' Dividing by the viewport's pixels per unit at the grip turns 0.9 of the grip size into a
        ' world radius, e.g. a 10-pixel grip at 2 pixels per unit gives radius 4.5.
        worldDraw.Geometry.Circle(Me.GripPoint, 0.9 * gripSizeInPixels / pixelsPerUnit.X, worldDraw.Viewport.ViewDirection)
        Return True
    End Function
End Class
