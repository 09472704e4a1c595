' Holds the two points, angle with its sine and cosine, Y-axis and view vectors, and scale used to
' draw bars.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Partial Public Class CalSteelLine
    Partial Public Structure Data
        Dim SP As Point3d, EP As Point3d, YAxisVector As Vector3d, ViewDirection As Vector3d, Angle As Double, SinAngle As Double, CosAngle As Double, Scale As Integer
    End Structure

End Class
