' Defines grip types that all draw a red circle whose radius is 0.9 of the grip size in pixels,
' converted to drawing units at the grip point so the circle keeps its screen size at any zoom.
' OffsetGrip also carries an integer the caller sets when creating it.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Public Class TickGrip
    Inherits GripData

    Public Overrides Function ViewportDraw(ByVal worldDraw As Autodesk.AutoCAD.GraphicsInterface.ViewportDraw, ByVal entityId As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByVal type As Autodesk.AutoCAD.DatabaseServices.GripData.DrawType, ByVal imageGripPoint As Autodesk.AutoCAD.Geometry.Point3d?, ByVal gripSizeInPixels As Integer) As Boolean
        Dim sizex As Point2d = worldDraw.Viewport.GetNumPixelsInUnitSquare(Me.GripPoint)
        worldDraw.SubEntityTraits.Color = 1
        worldDraw.Geometry.Circle(Me.GripPoint, 0.9 * gripSizeInPixels / sizex.X, worldDraw.Viewport.ViewDirection)
        Return True
    End Function
End Class

Public Class OffsetGrip
    Inherits GripData
    ''' <summary>
    ''' Integer set by the constructor and left for the code that handles this grip; nothing here
    ''' reads it.
    ''' </summary>
    Public Num As Int32 = 0
    ''' <summary>
    ''' A 2D point becomes a grip at Z = 0.
    ''' </summary>
    Public Sub New(Pt As Point2d, n As Int32)
        Me.GripPoint = New Point3d(Pt.X, Pt.Y, 0)
        Num = n
    End Sub
    Public Sub New(Pt As Point3d, n As Int32)
        Me.GripPoint = Pt
        Num = n
    End Sub
    Public Overrides Function ViewportDraw(ByVal worldDraw As Autodesk.AutoCAD.GraphicsInterface.ViewportDraw, ByVal entityId As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByVal type As Autodesk.AutoCAD.DatabaseServices.GripData.DrawType, ByVal imageGripPoint As Autodesk.AutoCAD.Geometry.Point3d?, ByVal gripSizeInPixels As Integer) As Boolean
        Dim sizex As Point2d = worldDraw.Viewport.GetNumPixelsInUnitSquare(Me.GripPoint)
        worldDraw.SubEntityTraits.Color = 1
        ' GetNumPixelsInUnitSquare gives pixels per drawing unit, so dividing by its X turns the
        ' pixel size into a world radius.
        worldDraw.Geometry.Circle(Me.GripPoint, 0.9 * gripSizeInPixels / sizex.X, worldDraw.Viewport.ViewDirection)
        Return True
    End Function
End Class
