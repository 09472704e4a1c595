' Explodes MText tagged by the "fenvilix" application with 13 as its second XData value into a
' header text, per-row pieces and horizontal rule lines, scaled from the MText's own text height.
' Untagged MText, other tag values, blank text or text that EMtext.FxText parses into no rows all
' fall back to the base explode. The new entities go into entitySet, and the source MText loses
' its XData and is erased.
Imports System.Math
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
''' <summary>
''' Overrides explode for MText tagged with "fenvilix" xdata whose second value is 13, turning it
''' into separate texts and ruled lines. Any other MText explodes the default way.
''' </summary>
Public Class MtextExplode
    Inherits Autodesk.AutoCAD.DatabaseServices.TransformOverrule

    Public Overrides Sub Explode(ByVal entity As Entity, ByVal entitySet As DBObjectCollection)
        Dim mt As MText
        mt = CType(entity, MText)
        Dim xdat As ResultBuffer = mt.GetXDataForApplication("fenvilix")

        If (xdat Is Nothing) Then
            MyBase.Explode(entity, entitySet)
        ElseIf (xdat(1).Value = 13) Then
            Dim txt, StrReturn As String
            StrReturn = "" : txt = mt.Text

            ' Blank text and an empty parse result both defer to the default explode before the
            ' entity is changed.
            If txt.Trim = "" Then MyBase.Explode(entity, entitySet) : Exit Sub
            Dim List1 = EMtext.FxText(txt, StrReturn)
            If List1.Count = 0 Then MyBase.Explode(entity, entitySet) : Exit Sub

            ' Writing XData needs the entity open for write, so it is upgraded first.
            mt.UpgradeOpen()
            mt.XData = NullXData()

            Dim LeftPoint As Point3d = mt.Location                  '读原点
            Dim x1 As Double = LeftPoint.X
            Dim y1 As Double = LeftPoint.Y

            Dim x0 As Double
            ' hb scales the fixed layout units to the drawing, with 400 units equal to one text
            ' height. For a height of 2.5, hb is 0.00625, so rules run 28.125 long and start 2.5
            ' left of the origin.
            Dim hb As Double = mt.TextHeight / 400
            x0 = x1 - 400 * hb

            Dim LineXD As Double = 4500 * hb

            ' The header text sits 450·hb below the origin, and the first rule is then pushed
            ' 500·hb down beneath it.
            If StrReturn <> "" Then
                entitySet.Add(AddText(StrReturn, New Autodesk.AutoCAD.Geometry.Point3d(x1, y1 - 450 * hb, 0), 400 * hb, 0, mt.Layer, mt.ColorIndex, 0))
                y1 -= 500 * hb
            End If

            Dim startPnt As New Point3d(x0, y1, 0)
            Dim endPnt As New Point3d(x0 + LineXD, y1, 0)
            Dim dwline As New Autodesk.AutoCAD.DatabaseServices.Line(startPnt, endPnt)
            dwline.Layer = mt.Layer
            dwline.ColorIndex = mt.ColorIndex
            entitySet.Add(dwline)

            ' Each row is drawn at the current y1, then y1 steps down 600·hb and a rule is drawn
            ' there, so n rows give n+1 rules.
            For Each mtx In List1
                mtx.Explode(entitySet, x1, y1, hb, mt.Layer, mt.ColorIndex)
                y1 -= 600 * hb
                Dim startpnt2 As New Point3d(x0, y1, 0)
                Dim endpnt2 As New Point3d(x0 + LineXD, y1, 0)

                Dim dwLine2 As New Autodesk.AutoCAD.DatabaseServices.Line(startpnt2, endpnt2)
                dwLine2.Layer = mt.Layer
                dwLine2.ColorIndex = mt.ColorIndex
                entitySet.Add(dwLine2)
            Next
            mt.Erase(True)
        Else
            MyBase.Explode(entity, entitySet)
        End If
    End Sub

End Class
