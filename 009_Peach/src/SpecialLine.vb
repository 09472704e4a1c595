' Holds a line's device label, hook points and joint coordinates as plain fields, with no methods.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Public Class SpecialLine

    Public JBtext As String                          '设备标示
    Private Haotext As String
    Public LHook, RHook As Point3d                   '左挂载点，右挂载点
    Private TextHeight As Point3d
    Private TextPoint As Double
    ''' <summary>
    ''' Declared without New, so it stays Nothing until a caller assigns a list.
    ''' </summary>
    Public JetouS As List(Of Point3d)                '接头坐标
End Class
