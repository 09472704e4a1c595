' Defines three drawing modes, Normal, Edit and Hit, numbered 0 to 2 and marked serializable.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports acgi = Autodesk.AutoCAD.GraphicsInterface
<System.Serializable()> Public Enum DrawType
    Normal = 0
    Edit = 1
    Hit = 2
End Enum
