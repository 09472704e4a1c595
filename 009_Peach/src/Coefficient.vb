''' <summary>
''' Gujing parses text specs made of a grade letter, a diameter, "@", a spacing, an optional second
''' spacing or a whole second spec, and bracketed counts, such as C8@100/200(2). SetText fills the
''' fields from the first spec it finds, and the three Text properties rebuild strings from those
''' fields. NumEval evaluates arithmetic strings by rewriting text: Eval substitutes name/value
''' pairs, then 括号计算 collapses innermost parentheses, and 乘除 and then 加减 each replace the leftmost
''' binary operation with its result until none is left. Running 乘除 before 加减 gives * and /
''' precedence over + and -, and Deformation is a separate step that inserts * between adjacent
''' letters and digits.
''' </summary>
Public Structure Gujing
    ''' <summary>
    ''' 根数
    ''' </summary>
    Dim Quantity As Integer

    ''' <summary>
    ''' 钢筋级别
    ''' </summary>
    Dim Grade As String

    ''' <summary>
    ''' 直径
    ''' </summary>
    Dim Size As Single

    ''' <summary>
    ''' 间距1
    ''' </summary>
    Dim Spacing As Integer


    ''' <summary>
    ''' 肢数
    ''' </summary>
    Dim Count As Integer


    ''' <summary>
    ''' 钢筋级别2
    ''' </summary>
    Dim Grade2 As String

    ''' <summary>
    ''' 直径2
    ''' </summary>
    Dim Size2 As Single


    ''' <summary>
    ''' 间距2
    ''' </summary>
    Dim Spacing2 As Integer


    ''' <summary>
    ''' 肢数2
    ''' </summary>
    Dim Count2 As Integer

    ''' <summary>
    ''' txt is ByRef so that, when del is True, the caller's string loses the matched spec and can
    ''' be scanned again for further specs.
    ''' </summary>
    Public Sub New(ByRef txt As String, Optional del As Boolean = True)
        SetText(txt, del)
    End Sub

    ''' <summary>
    ''' A distinct second diameter gives two whole specs joined by "/". Differing counts, with a
    ''' nonzero second count, give the second spacing with its own count; otherwise one count
    ''' follows an optional "/spacing". Example: Quantity 4, C, 12, 200, 4 with C, 10, 100, 2 gives
    ''' 4C12@200(4)/C10@100(2).
    ''' </summary>
    Public ReadOnly Property Text() As String
        Get
            If Size = 0 Then Return ""
            Dim gjxx As String = Grade & Size & "@" & Spacing
            If Size2 > 0 And (Size <> Size2) Then
                gjxx &= "(" & Count & ")/" & Grade2 & Size2 & "@" & Spacing2 & "(" & Count2 & ")"
            ElseIf Count <> Count2 And Count2 > 0 Then
                gjxx &= "(" & Count & ")/" & Spacing2 & "(" & Count2 & ")"
            Else
                gjxx &= If(Spacing2 = 0, "", "/" & Spacing2) & "(" & Count & ")"
            End If
            Return If(Quantity > 0, Quantity, "") & gjxx
        End Get
    End Property

    ''' <summary>
    ''' Uses the same branch choice as Text but leaves out grades and diameters, keeping only
    ''' spacings and counts.
    ''' </summary>
    Public ReadOnly Property Text2() As String
        Get
            If Size = 0 Then Return ""
            Dim gjxx As String = "@" & Spacing
            If Size2 > 0 And (Size <> Size2) Then
                gjxx &= "(" & Count & ")/@" & Spacing2 & "(" & Count2 & ")"
            ElseIf Count <> Count2 And Count2 > 0 Then
                gjxx &= "(" & Count & ")/" & Spacing2 & "(" & Count2 & ")"
            Else
                gjxx &= If(Spacing2 = 0, "", "/" & Spacing2) & "(" & Count & ")"
            End If
            Return If(Quantity > 0, Quantity, "") & gjxx
        End Get
    End Property

    ''' <summary>
    ''' Uses the same branch choice as Text but drops every bracketed count, so C, 8, 100 with
    ''' Spacing2 200 and no second diameter gives C8@100/200.
    ''' </summary>
    Public ReadOnly Property Text3() As String
        Get
            If Size = 0 Then Return ""
            Dim gjxx As String = Grade & Size & "@" & Spacing
            If Size2 > 0 And (Size <> Size2) Then
                gjxx &= "/" & Grade2 & Size2 & "@" & Spacing2
            ElseIf Count <> Count2 And Count2 > 0 Then
                gjxx &= "/" & Spacing2
            Else
                gjxx &= If(Spacing2 = 0, "", "/" & Spacing2)
            End If
            Return If(Quantity > 0, Quantity, "") & gjxx
        End Get
    End Property

    ''' <summary>
    ''' Patterns are tried from most to least specific, s5 then s2 then s1, because s1 also matches
    ''' the start of texts the other two accept. The grade is A to D in either case and is stored
    ''' uppercased. The diameter is one or two digits with an optional single decimal, the spacing
    ''' is two or three digits, and "-" may stand for "@". If nothing matches, every field keeps its
    ''' value.
    ''' </summary>
    Public Sub SetText(ByRef txt As String, del As Boolean)
        Dim s1 = "(?<A>[ABCDabcd])(?<B>\d{1,2}(\.\d)?)[@-](?<C>\d{2,3})([/](?<D>\d+))?([[(<](?<E>\d{1,2}))?" '4C12@200/8(4)
        Dim s2 = "(?<A>[ABCDabcd])(?<B>\d{1,2}(\.\d)?)[@-](?<C>\d{2,3})([[(<](?<D>\d{1,2}))[)\]>]([/](?<E>\d+))([[(<](?<F>\d{1,2}))?"
        Dim s3 = "(?<A>[ABCDabcd])(?<B>\d{1,2}(\.\d)?)[@-](?<C>\d{2,3})([[(<](?<D>\d{1,2})[)\]>])?"
        Dim s4 = "(?<E>[ABCDabcd])(?<F>\d{1,2}(\.\d)?)[@-](?<G>\d{2,3})([[(<](?<H>\d{1,2})[)\]>])?"
        Dim s5 = "(?<P>\d+)?" & s3 & "/" & s4
        If System.Text.RegularExpressions.Regex.IsMatch(txt, s5) Then
            Dim m0 = System.Text.RegularExpressions.Regex.Match(txt, s5)
            Dim s = m0.Value
            Quantity = Val(m0.Groups("P").Value)
            Grade = UCase(m0.Groups("A").Value)
            Size = Val(m0.Groups("B").Value)
            Spacing = Val(m0.Groups("C").Value)
            Count = Val(m0.Groups("D").Value)
            ' A missing count becomes 2; each count read below gets the same default.
            If Count = 0 Then
                Count = 2
            End If
            Grade2 = UCase(m0.Groups("E").Value)
            Size2 = Val(m0.Groups("F").Value)
            Spacing2 = Val(m0.Groups("G").Value)
            Count2 = Val(m0.Groups("H").Value)
            If Count2 = 0 Then
                Count2 = 2
            End If
            ' String.Replace removes every occurrence of the matched text, not only the first, and
            ' leaves a space so neighbouring text stays apart.
            If del Then
                txt = txt.Replace(s, " ")
            End If
        ElseIf System.Text.RegularExpressions.Regex.IsMatch(txt, s2) Then
            ' Example: C8@100(4)/200(2) sets Spacing 100, Count 4, Spacing2 200 and Count2 2;
            ' Quantity, Grade2 and Size2 are not touched in this branch.
            Dim m = System.Text.RegularExpressions.Regex.Match(txt, s2)
            Dim s = m.Value
            Grade = UCase(m.Groups("A").Value)
            Size = Val(m.Groups("B").Value)
            Spacing = Val(m.Groups("C").Value)
            Count = Val(m.Groups("D").Value)
            If Count = 0 Then
                Count = 2
            End If
            Spacing2 = Val(m.Groups("E").Value)
            Count2 = Val(m.Groups("F").Value)
            If Count2 = 0 Then
                Count2 = 2
            End If
            If del Then
                txt = txt.Replace(s, " ")
            End If
        ElseIf System.Text.RegularExpressions.Regex.IsMatch(txt, s1) Then
            ' Example: C8@100/200(4) sets Spacing 100, Spacing2 200 and Count 4. Count2 is left as
            ' it was, so on a fresh value it stays 0 and Text gives back C8@100/200(4).
            Dim m = System.Text.RegularExpressions.Regex.Match(txt, s1)
            Dim s = m.Value
            Grade = UCase(m.Groups("A").Value)
            Size = Val(m.Groups("B").Value)
            Spacing = Val(m.Groups("C").Value)
            Spacing2 = Val(m.Groups("D").Value)
            Count = Val(m.Groups("E").Value)
            If Count = 0 Then
                Count = 2
            End If
            If del Then
                txt = txt.Replace(s, "")
            End If
        End If
    End Sub
End Structure

''' <summary>
''' Shared helpers with no state; each step writes its intermediate result back into the expression
''' as a number string.
''' </summary>
Public Class NumEval
    ''' <summary>
    ''' Takes the leftmost number-operator-number pair, where either number may carry a leading
    ''' minus, and computes it as a Double via Val. Only that first match is replaced, so 5-3-1
    ''' becomes 2-1 and then 1. The loop stops once no pair is left, for example at -2.
    ''' </summary>
    Private Shared Sub 加减(ByRef Txt As String)
        Dim Regex As System.Text.RegularExpressions.Regex
        Dim S As String = "(\-?\d+\.?\d*)"
        Dim S1 As String = S & "([+-])" & S
        While System.Text.RegularExpressions.Regex.IsMatch(Txt, S1)
            Dim M As System.Text.RegularExpressions.Match
            M = System.Text.RegularExpressions.Regex.Match(Txt, S1)
            ' S was already used to build S1, so it can now hold the matched text.
            S = M.Value
            Dim A = Val(M.Groups(1).Value)
            Dim Symbol = M.Groups(2).Value
            Dim B = Val(M.Groups(3).Value)
            Dim R As String = ""
            Select Case Symbol
                Case "+"
                    R = A + B
                Case "-"
                    R = A - B
            End Select
            ' Replace with count 1 rewrites only the first match, which is the pair just
            ' evaluated.
            Regex = New System.Text.RegularExpressions.Regex(S1)
            Txt = Regex.Replace(Txt, R, 1)
        End While
    End Sub
    ''' <summary>
    ''' Works like 加减 for * and /. Because the second number may be negative, 2*-3 becomes -6.
    ''' </summary>
    Private Shared Sub 乘除(ByRef Txt As String)
        Dim Regex As System.Text.RegularExpressions.Regex
        Dim S As String = "(\-?\d+\.?\d*)"
        Dim S1 As String = S & "([*/])" & S
        While System.Text.RegularExpressions.Regex.IsMatch(Txt, S1)
            Dim M As System.Text.RegularExpressions.Match
            M = System.Text.RegularExpressions.Regex.Match(Txt, S1)
            S = M.Value
            Dim A = Val(M.Groups(1).Value)
            Dim Symbol = M.Groups(2).Value
            Dim B = Val(M.Groups(3).Value)
            Dim R As String = ""
            ' A product is always computed, but a quotient only when the divisor is nonzero;
            ' otherwise R stays empty and the pair is replaced by nothing.
            If Symbol = "*" Or B <> 0 Then
                Select Case Symbol
                    Case "*"
                        R = A * B
                    Case "/"
                        R = A / B
                End Select
                ' A zero keeps the minus the pair took from before it, so "50-0*12" gives "50-0".
                If R = "0" And S.StartsWith("-") Then R = "-0"
            End If
            Regex = New System.Text.RegularExpressions.Regex(S1)
            Txt = Regex.Replace(Txt, R, 1)
        End While
    End Sub

    ''' <summary>
    ''' The pattern only matches parentheses with no parenthesis inside, so nesting resolves from
    ''' the inside out: (2+(3*4)) becomes (2+12) and then 14. The inner text goes through 乘除 and
    ''' then 加减 before replacing the whole bracketed group.
    ''' </summary>
    Private Shared Sub 括号计算(ByRef Txt As String)
        Dim Regex As System.Text.RegularExpressions.Regex
        Dim S As String = "\(([^\(\)]+)\)"
        While System.Text.RegularExpressions.Regex.IsMatch(Txt, S)
            Dim M As System.Text.RegularExpressions.Match
            M = System.Text.RegularExpressions.Regex.Match(Txt, S)
            Dim MV As String = M.Value
            Dim TH As String = M.Groups(1).Value
            乘除(TH)
            加减(TH)
            Regex = New System.Text.RegularExpressions.Regex(S)
            Txt = Regex.Replace(Txt, TH, 1)
        End While
    End Sub
    ''' <summary>
    ''' V holds find/replace pairs applied in order; an odd last element is ignored. Example:
    ''' Eval("a*2+b", "a", "3", "b", "1") gives 3*2+1, then 6+1, then 7. An empty Txt is returned as
    ''' it is.
    ''' </summary>
    Public Shared Function Eval(Txt As String, ParamArray V() As String) As String
        Dim T = Txt
        Select Case T
            Case ""
            Case Else
                If V.Length > 1 Then
                    For i = 0 To V.Length - 1 Step 2
                        If i < V.Length - 1 Then
                            T = T.Replace(V(i), V(i + 1))
                        End If
                    Next
                End If
                If Txt IsNot Nothing Then
                    括号计算(T)
                    乘除(T)
                    加减(T)
                End If
        End Select
        Return T
    End Function
    ''' <summary>
    ''' After removing spaces, the first loop inserts * where a letter is followed by a digit and
    ''' the second loop where a digit is followed by a letter, so 2a3 becomes 2a*3 and then 2*a*3.
    ''' Each replacement hits all occurrences of the pair, and each loop ends once no such adjacency
    ''' remains.
    ''' </summary>
    Public Shared Sub Deformation(ByRef Txt As String)
        Txt = Txt.Replace(" ", "")
        Dim s As String = "(?<A>[a-zA-Z])(?<B>\d)" '正则表达式，
        Dim s1 As String = "(?<A>\d)(?<B>[a-zA-Z])" '正则表达式，
        Do While System.Text.RegularExpressions.Regex.IsMatch(Txt, s)
            Dim m As System.Text.RegularExpressions.Match
            m = System.Text.RegularExpressions.Regex.Match(Txt, s)
            Dim b, c As String
            b = m.Groups("A").Value
            c = m.Groups("B").Value
            Txt = Txt.Replace(m.Value, b & "*" & c)
        Loop
        Do While System.Text.RegularExpressions.Regex.IsMatch(Txt, s1)
            Dim m As System.Text.RegularExpressions.Match
            m = System.Text.RegularExpressions.Regex.Match(Txt, s1)
            Dim b, c As String
            b = m.Groups("A").Value
            c = m.Groups("B").Value
            Txt = Txt.Replace(m.Value, b & "*" & c)
        Loop
    End Sub
End Class
