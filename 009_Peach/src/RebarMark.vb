' Holds one mark's stirrup spec, section size and two offsets, derives the Data description from
' them, and packs everything into the XData buffer that GUClass reads back by index. The Size and
' offset setters regenerate Data only when the value changes.
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.PlottingServices
Imports Autodesk.AutoCAD.DatabaseServices
Public Class RebarMark

    Public Mark As String

    Public Spec As GJing
    Public mSize As Jsize
    Public Offset1, Offset2 As Integer
    Public Elevation As Single
    Public Height1, Height2 As Integer

    Public Data As String

    Public Function isNull() As Boolean
        If SpecText = "" Then Return True
        If Size = "" Then Return True
        If Data = "" Then Return True
        Return False
    End Function

    ReadOnly Property Buff As ResultBuffer
        Get
            Dim RB As New ResultBuffer
            ' These are standard XData group codes: 1001 is the application name, 1070 a 16-bit
            ' integer, 1000 a string and 1010 a point. The order fixes the indices that GUClass
            ' reads.
            RB.Add(New TypedValue(1001, "fenvilix"))
            RB.Add(New TypedValue(1070, 12))
            RB.Add(New TypedValue(1000, Spec.Text))
            RB.Add(New TypedValue(1000, Data))
            RB.Add(New TypedValue(1000, RaiseNO(Mark)))
            RB.Add(New TypedValue(1010, New Geometry.Point3d(Spec.Spacing, Spec.SecondSpacing, Elevation)))
            RB.Add(New TypedValue(1010, New Geometry.Point3d(mSize.Width, mSize.Height, 0)))
            RB.Add(New TypedValue(1010, New Geometry.Point3d(Height1, Height2, 0)))
            RB.Add(New TypedValue(1010, New Geometry.Point3d(Offset1, Offset2, Spec.LegCount)))
            Return RB
        End Get
    End Property


    Public ReadOnly Property SpecText() As String
        Get
            Return Spec.Text
        End Get
    End Property


    Public Property Size() As String

        Get
            Return mSize.Text
        End Get
        Set(ByVal value As String)
            ' Comparing normalised text means inputs that parse to the same size, such as 500 and
            ' 500x500, do not rerun UpdateDescription.
            Dim tmp As New Jsize(value)
            If tmp.Text <> mSize.Text Then
                mSize = tmp
                UpdateDescription()
            End If
        End Set
    End Property

    Public Property Offset1Value As Integer
        Get
            Return Offset1
        End Get
        Set(ByVal value As Integer)
            If Offset1 <> value Then
                Offset1 = value
                UpdateDescription()
            End If
        End Set
    End Property

    Public Property Offset2Value As Integer
        Get
            Return Offset2
        End Get
        Set(ByVal value As Integer)
            If Offset2 <> value Then
                Offset2 = value
                UpdateDescription()
            End If
        End Set
    End Property


    Public Sub UpdateDescription()
        ' Clearing Data first leaves it empty for a zero width, so isNull then returns True.
        Data = ""

        If mSize.Width = 0 Then Exit Sub

        Dim w, h As Integer
        w = mSize.Width - Offset1Value * 2

        h = mSize.Height - Offset2Value * 2

        Dim t As Single
        t = (Spec.LegCount / 2 - 1)
        Data = w & "x" & h
        ' The first line is the inner size, and more than two legs add further lines. For an inner
        ' size of 350x550, 4 legs give (350-40)/3+40, rounded to 143 and then to 140, so 140x550.
        ' 6 legs give 100x550x2, and 3 legs give only L570.
        If Spec.LegCount > 2 Then
            Dim c As Integer
            c = Math.Truncate(t)
            If c > 0 Then
                w = (w - 40) / (Spec.LegCount - 1) + 40
                Dim u As Integer
                u = w / 10
                u = u * 10
                Data = Data & vbCrLf & u & "x" & h
                If c > 1 Then
                    Data = Data & "x" & c
                End If
            End If


            If t - c > 0 Then
                ' & binds more loosely than +, so the height plus 20 is computed before the
                ' concatenation.
                Data = Data & vbCrLf & "L" & h + 20
            End If
        End If

    End Sub
End Class
