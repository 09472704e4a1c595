' Lets a property grid fill a value by picking a text entity in the AutoCAD drawing rather than by
' typing it. The edit style is modal, so the grid calls EditValue directly. EditValue brings the
' AutoCAD main window to the front and prompts for a single DBText. It returns that text passed
' through Symbol, or the unchanged value if the prompt gives Nothing.
Imports System.Drawing.Design
Imports System.ComponentModel
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Common
Public Class PropertyEditor
    Inherits UITypeEditor

    Public Overrides Function EditValue( _
            ByVal context As ITypeDescriptorContext, _
            ByVal provider As IServiceProvider, _
            ByVal value As Object) As Object


        SetFocusAPI(Application.MainWindow.Handle)
        Dim res As PromptEntityResult = GetEntity(vbLf & "选择钢筋标注:", GetType(DBText))
        If res Is Nothing Then
            Return value
        End If
        ' The picked entity is only read, so the transaction is never committed; the value is
        ' returned from inside the Using block, which disposes the transaction on exit.
        Using tr As Transaction = 数据库.TransactionManager.StartTransaction
            Dim t As DBText = tr.GetObject(res.ObjectId, OpenMode.ForRead)
            Return Symbol(t.TextString)
        End Using
    End Function


    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function GetPaintValueSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return False
    End Function

End Class
