<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class 平板窗口
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PropertyGrid1 = New System.Windows.Forms.PropertyGrid()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'PropertyGrid1
        '
        Me.PropertyGrid1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PropertyGrid1.CommandsLinkColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.PropertyGrid1.CommandsVisibleIfAvailable = false
        Me.PropertyGrid1.HelpVisible = false
        Me.PropertyGrid1.LineColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.PropertyGrid1.Location = New System.Drawing.Point(1, 3)
        Me.PropertyGrid1.Name = "PropertyGrid1"
        Me.PropertyGrid1.PropertySort = System.Windows.Forms.PropertySort.Categorized
        Me.PropertyGrid1.Size = New System.Drawing.Size(149, 390)
        Me.PropertyGrid1.TabIndex = 14
        Me.PropertyGrid1.ToolbarVisible = false
        Me.PropertyGrid1.UseCompatibleTextRendering = true
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(3, 399)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(45, 25)
        Me.Button1.TabIndex = 15
        Me.Button1.Text = "底筋"
        Me.Button1.UseVisualStyleBackColor = true
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(54, 399)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(45, 25)
        Me.Button2.TabIndex = 16
        Me.Button2.Text = "盖筋"
        Me.Button2.UseVisualStyleBackColor = true
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(105, 399)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(45, 25)
        Me.Button3.TabIndex = 17
        Me.Button3.Text = "分布"
        Me.Button3.UseVisualStyleBackColor = true
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(3, 428)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(69, 22)
        Me.Button4.TabIndex = 18
        Me.Button4.Text = "盖筋连续"
        Me.Button4.UseVisualStyleBackColor = true
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(81, 428)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(69, 22)
        Me.Button5.TabIndex = 19
        Me.Button5.Text = "盖筋双向"
        Me.Button5.UseVisualStyleBackColor = true
        '
        'PrintDialog1
        '
        Me.PrintDialog1.UseEXDialog = true
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(3, 456)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(69, 25)
        Me.Button6.TabIndex = 20
        Me.Button6.Text = "底筋单向"
        Me.Button6.UseVisualStyleBackColor = true
        '
        '平板窗口
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96!, 96!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.PropertyGrid1)
        Me.Name = "平板窗口"
        Me.Size = New System.Drawing.Size(159, 507)
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents PropertyGrid1 As System.Windows.Forms.PropertyGrid
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents Button6 As System.Windows.Forms.Button

End Class
