' Edits a property value in the property grid through Dialog4, a modal dialog that is given the
' grid context and whose TextBox1 is pre-filled with the current value. Cancelling keeps the old
' value.
Imports System.Drawing.Design
Imports System.ComponentModel
Imports AcadLib
Public Class WanGouEditor
    Inherits UITypeEditor

    Public Overloads Overrides Function EditValue( _
           ByVal context As ITypeDescriptorContext, _
           ByVal provider As IServiceProvider, _
           ByVal value As Object) As Object

        Using f As New Dialog4(context)
            f.TextBox1.Text = value
            If f.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The result keeps the type of the incoming value: Integer properties get Val of
                ' the text truncated by CInt, so "12abc" gives 12 and empty text gives 0; anything
                ' else gets the raw string.
                If TypeOf (value) Is Integer Then
                    Return CInt(Val(f.TextBox1.Text))
                Else
                    Return f.TextBox1.Text
                End If
            Else
                Return value
            End If
        End Using
    End Function


    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function GetPaintValueSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return False
    End Function

End Class
