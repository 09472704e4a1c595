' Two value types parse drawing text: GJing reads a stirrup spec and Jsize reads a section size,
' each using the first regex match. When isD is set, each strips that match from the caller's
' string through the ByRef argument. Text that does not match leaves the fields at their defaults,
' and both Text properties then return an empty string.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Runtime
<Serializable()> Public Structure GJing

    Public Grade As String
    Public Diameter As Single
    Public Spacing, SecondSpacing As Integer
    Public LegCount As Integer

    Public Sub New(ByRef txt As String, Optional ByVal isD As Boolean = False)
        Dim pattern As String
        ' The pattern takes a grade letter A-D in either case, a diameter with an optional single
        ' decimal, @ or - followed by the spacing, an optional /second spacing, and an optional
        ' digit leg count in ASCII or full-width parentheses. For example, a8@100/200(4) gives the
        ' Text A8@100/200(4).
        pattern = "(?<A>[ABCDabcd])(?<B>\d{1,2}(\.\d)?)[@-](?<C>\d{2,3})([/](?<D>\d{2,3}))?([（(](?<E>\d)[)）])?"

        Dim r As New System.Text.RegularExpressions.Regex(pattern)
        If r.IsMatch(txt) Then
            Dim m As System.Text.RegularExpressions.Match = r.Match(txt)
            Grade = m.Groups("A").Value.ToUpper
            Diameter = Val(m.Groups("B").Value)
            Spacing = Val(m.Groups("C").Value)
            SecondSpacing = Val(m.Groups("D").Value)
            ' A second spacing smaller than the first is dropped, so A10-200/150 yields
            ' A10@200(2), with the leg count defaulting to 2.
            If SecondSpacing > 0 And SecondSpacing < Spacing Then SecondSpacing = 0
            LegCount = Val(m.Groups("E").Value)
            If LegCount = 0 Then LegCount = 2
            If isD Then
                txt = New Text.RegularExpressions.Regex(pattern).Replace(txt, "", 1)

            End If
        End If
    End Sub

    ReadOnly Property Text As String
        Get
            If Diameter = 0 Then
                Return ""
            End If
            Return Grade & (Diameter & "@" & Spacing & If(SecondSpacing > 0, "/" & SecondSpacing, "") & "(" & LegCount & ")")
        End Get
    End Property
   
End Structure

<Serializable()> Public Structure Jsize
    Dim Width As Integer
    Dim Height As Integer

    Public Sub New(ByRef txt As String, Optional ByVal isD As Boolean = False)
        Dim pattern As String
        pattern = "(?<A>\d{2,4})([x X*](?<B>\d{2,4}))?"

        Dim r As New System.Text.RegularExpressions.Regex(pattern)

        If r.IsMatch(txt) Then
            Dim w, h As Integer

            Dim m As System.Text.RegularExpressions.Match = r.Match(txt)
            w = Val(m.Groups("A").Value)
            h = Val(m.Groups("B").Value)

            ' A single number means a square section, so 500 becomes 500x500.
            If h = 0 Then h = w
            Me.Width = w
            Me.Height = h
            If isD Then
                txt = New Text.RegularExpressions.Regex(pattern).Replace(txt, "", 1)
            End If
        End If
    End Sub

    ReadOnly Property Text As String
        Get
            If Me.Width = 0 Then
                Return ""
            End If
            Return Me.Width & "x" & Me.Height
        End Get
    End Property
 
  
End Structure
