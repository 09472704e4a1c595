''' <summary>
''' Base class for the input tools that act on a SmallCAD; all of its mouse and key handlers are
''' empty until overridden. SelectUp clears selection: each top-level shape in CAD.Document, and
''' each of its direct children, is changed from Edit back to Normal. Pickup hit-tests the document
''' against CAD.HitRect and writes the result into CAD.SeleBase as a two-slot array, parent first
''' and child second. A hit on a child, such as a corner handle, wins over a hit on its parent.
''' Every shape that is chosen is switched to Edit, so that the next Draw shows it as selected.
''' </summary>
Public Class TOOL

    Public CAD As SmallCAD = Nothing
    Sub New(ByVal SC As SmallCAD)
        Me.CAD = SC
    End Sub
    Overridable Sub MouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub
    Overridable Sub MouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub
    Overridable Sub MouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub
    Overridable Sub KeyDown(ByVal keyData As System.Windows.Forms.Keys)

    End Sub
    Overridable Sub MouseDoubleClick(ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub

    ''取消函数 【撤销选择，一般由对象进行选择，如果没有选择对象，则由上层容器进行选择】
    Sub SelectUp()
        If Me.CAD IsNot Nothing Then
            If Me.CAD.Document IsNot Nothing Then
                For Each b As BaseShape In Me.CAD.Document
                    ' Only Edit is reset here; a shape in any other state, Hit included, keeps
                    ' that state.
                    If b.Show = DrawType.Edit Then b.Show = DrawType.Normal
                    If b.Controls IsNot Nothing Then
                        If b.Controls.Count > 0 Then
                            ' Only one level of children is visited, so deeper descendants keep
                            ' their state.
                            For j As Integer = b.Controls.Count - 1 To 0 Step -1
                                If b.Controls(j).Show = DrawType.Edit Then b.Controls(j).Show = DrawType.Normal
                            Next
                        End If
                    End If
                Next
            End If
        End If
    End Sub
    Sub Pickup()
        ' Both slots stay Nothing when nothing is hit. When a child is hit, slot 1 gets the child
        ' and slot 0 gets the shape that owns it.
        Me.CAD.SeleBase = New BaseShape() {Nothing, Nothing}   '要求总是返回 2 个，前面部分是 父对象，后面是子对象，
        If Me.CAD IsNot Nothing Then
            If Me.CAD.Document IsNot Nothing Then
                ' Later entries in Document are tested first, so when shapes overlap the one added
                ' last wins.
                For i As Integer = Me.CAD.Document.Count - 1 To 0 Step -1
                    If Me.CAD.Document(i).Controls IsNot Nothing Then
                        If Me.CAD.Document(i).Controls.Count > 0 Then
                            ' A shape's children are tested before the shape itself, so grabbing a
                            ' handle selects the handle and not the whole shape.
                            For j As Integer = Me.CAD.Document(i).Controls.Count - 1 To 0 Step -1
                                If Me.CAD.Document(i).Controls(j).Pickup(Me.CAD.HitRect) Then
                                    Me.CAD.SeleBase(1) = Me.CAD.Document(i).Controls(j)
                                    Me.CAD.SeleBase(1).Show = DrawType.Edit

                                    Me.CAD.SeleBase(0) = Me.CAD.Document(i)
                                    Me.CAD.SeleBase(0).Show = DrawType.Edit
                                    Exit For
                                End If
                            Next
                        End If

                    End If
                    ' Once a child has been hit, the search ends. Otherwise the top-level shape
                    ' itself is tested, and only it goes into slot 0.
                    If Me.CAD.SeleBase(0) IsNot Nothing Then
                        Exit For
                    Else
                        If Me.CAD.Document(i).Pickup(Me.CAD.HitRect) Then
                            Me.CAD.Document(i).Show = DrawType.Edit
                            Me.CAD.SeleBase(0) = Me.CAD.Document(i)

                            Exit For
                        End If
                    End If
                Next
            End If
        End If
    End Sub

End Class
