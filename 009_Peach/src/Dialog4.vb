' A pick-list dialog that fills ListBox1 with preset values and copies the chosen entry into
' TextBox1, where it can still be edited before OK or Cancel closes the form. One constructor
' starts from an existing text box and the WanList of 钢筋工具.设置. The other works from a PropertyGrid
' context and picks its list by the edited property's name.
Option Explicit On
Public Class Dialog4


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        ' SelectedIndex is -1 when the selection is cleared, so this keeps an emptied selection
        ' from wiping text already in TextBox1.
        If ListBox1.SelectedIndex = -1 Then Exit Sub
        Me.TextBox1.Text = Me.ListBox1.Text
    End Sub

    Public Sub New(ByVal TBoxt As System.Windows.Forms.TextBox)   '加筋窗口专用

        ' 此调用是设计器所必需的。
        InitializeComponent()

        For i = 0 To 钢筋工具.设置.WanList.Count - 1
            Me.ListBox1.Items.Add(钢筋工具.设置.WanList.Item(i))
        Next
        ' The list is filled first and the current value copied last, so the dialog opens showing
        ' the text box's existing value rather than a list item.
        Me.TextBox1.Text = TBoxt.Text

    End Sub

    Public Sub New(ByVal context As System.ComponentModel.ITypeDescriptorContext) '适用于PropertyGrid保存专用

        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' obj is typed Object here, so BaoList and WanList below are late-bound and fail at run
        ' time if the grid's object lacks them.
        Dim obj = context.Instance, PropName = context.PropertyDescriptor.Name

        Select Case PropName
            Case Is = "保护层"
                For i = 0 To obj.BaoList.Count - 1
                    Me.ListBox1.Items.Add(obj.BaoList(i))
                Next
            Case Is = "原材长度"
                ' The whole string, note after the apostrophe included, becomes the item text, so
                ' choosing it puts that note into TextBox1 too.
                Me.ListBox1.Items.Add("9000  ' 9米")
                Me.ListBox1.Items.Add("12000 '12米")
            ' Every property other than these two falls back to WanList.
            Case Else
                For i = 0 To obj.WanList.Count - 1
                    Me.ListBox1.Items.Add(obj.WanList(i))
                Next
        End Select
    End Sub
End Class
