Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' A bar spec such as "C8@200", "12C8@200", "C8/C10@200" (alternating) or "4C12/3C14": optional
''' count, grade A-D and diameter, optional second count, grade and diameter after "/", optional
''' spacing after "@" or "-". With del the matched text is cut from the caller's string, so a
''' second New reads the next spec ("C8@200 C10@100").
''' </summary>
Public Structure OddsBet
    Dim Kind1, Kind2 As String
    Dim Value1, Value2 As Single
    Dim Rate As Integer
    Dim Count1, Count2 As Integer

    Friend Const Pattern As String = "(?<C1>\d+)?(?<K1>[ABCDabcd])(?<V1>\d{1,2}(\.\d)?)(/(?<C2>\d+)?(?<K2>[ABCDabcd])(?<V2>\d{1,2}(\.\d)?))?([@-](?<R>\d{2,4}))?"

    Public Sub New(ByRef txt As String, Optional ByVal del As Boolean = False)
        Dim m = Read(txt, del)
        If m Is Nothing Then Exit Sub
        Count1 = Val(m.Groups("C1").Value) : Kind1 = m.Groups("K1").Value.ToUpper : Value1 = Val(m.Groups("V1").Value)
        Count2 = Val(m.Groups("C2").Value) : Kind2 = m.Groups("K2").Value.ToUpper : Value2 = Val(m.Groups("V2").Value)
        Rate = Val(m.Groups("R").Value)
    End Sub

    Friend Shared Function Read(ByRef txt As String, ByVal del As Boolean) As Match
        If txt Is Nothing Then Return Nothing
        Dim m = Regex.Match(txt, Pattern)
        If Not m.Success Then Return Nothing
        If del Then txt = txt.Remove(m.Index, m.Length)
        Return m
    End Function

    ''' <summary>Grades and diameters with the spacing, without counts: "C8/C10@200".</summary>
    Public ReadOnly Property Text As String
        Get
            If Value1 = 0 Then Return ""
            Return Kind1 & Value1 & If(Value2 > 0, "/" & Kind2 & Value2, "") & Text3
        End Get
    End Property

    ''' <summary>The whole spec with its counts: "4C12/3C14@200".</summary>
    Public ReadOnly Property Text2 As String
        Get
            If Value1 = 0 Then Return ""
            Return Text4 & Text3
        End Get
    End Property

    ''' <summary>The spacing part: "@200", or "" without one.</summary>
    Public ReadOnly Property Text3 As String
        Get
            Return If(Rate > 0, "@" & Rate, "")
        End Get
    End Property

    ''' <summary>Counts, grades and diameters without the spacing: "4C12/3C14".</summary>
    Public ReadOnly Property Text4 As String
        Get
            If Value1 = 0 Then Return ""
            Return If(Count1 > 0, CStr(Count1), "") & Kind1 & Value1 & If(Value2 > 0, "/" & If(Count2 > 0, CStr(Count2), "") & Kind2 & Value2, "")
        End Get
    End Property
End Structure

''' <summary>
''' A bar group with counts, as bar lines store it ("4C12", "4C12/3C14@200"); same grammar as
''' OddsBet, and its Text keeps the counts.
''' </summary>
Public Structure ComboBet
    Dim Kind1, Kind2 As String
    Dim Value1, Value2 As Single
    Dim Rate As Integer
    Dim Count1, Count2 As Integer

    Public Sub New(ByRef txt As String, Optional ByVal del As Boolean = False)
        Dim b As New OddsBet(txt, del)
        Kind1 = b.Kind1 : Kind2 = b.Kind2 : Value1 = b.Value1 : Value2 = b.Value2
        Rate = b.Rate : Count1 = b.Count1 : Count2 = b.Count2
    End Sub

    Private ReadOnly Property Bet As OddsBet
        Get
            Return New OddsBet With {.Kind1 = Kind1, .Kind2 = Kind2, .Value1 = Value1, .Value2 = Value2, .Rate = Rate, .Count1 = Count1, .Count2 = Count2}
        End Get
    End Property

    Public ReadOnly Property Text As String
        Get
            Return Bet.Text2
        End Get
    End Property
    Public ReadOnly Property Text2 As String
        Get
            Return Bet.Text
        End Get
    End Property
    Public ReadOnly Property Text3 As String
        Get
            Return Bet.Text3
        End Get
    End Property
    Public ReadOnly Property Text4 As String
        Get
            Return Bet.Text4
        End Get
    End Property
End Structure

''' <summary>
''' Longitudinal bars of a beam: "2C25", "(2C12)" (erection bars, Type "J"), or with isWaist only
''' the waist form "G4C12"/"N4C12" (Type "G"/"N"), which is then cut from the text.
''' </summary>
Public Structure LGjing
    Dim Kind As String
    Dim Value As Single
    Dim Count As Integer
    Dim Type As String

    Public Sub New(ByRef txt As String, Optional ByVal isWaist As Boolean = False)
        If txt Is Nothing Then Exit Sub
        Dim p = If(isWaist, "(?<T>[GNgn])(?<C>\d+)(?<K>[ABCDabcd])(?<V>\d{1,2})", "(?<O>\()?(?<C>\d+)(?<K>[ABCDabcd])(?<V>\d{1,2})\)?")
        Dim m = Regex.Match(txt, p)
        If Not m.Success Then Exit Sub
        Count = Val(m.Groups("C").Value) : Kind = m.Groups("K").Value.ToUpper : Value = Val(m.Groups("V").Value)
        Type = If(isWaist, m.Groups("T").Value.ToUpper, If(m.Groups("O").Success, "J", ""))
        If isWaist Then txt = txt.Remove(m.Index, m.Length)
    End Sub

    Public ReadOnly Property Text As String
        Get
            If Count = 0 Then Return ""
            Dim s = Count & Kind & Value
            Return If(Type = "J", "(" & s & ")", If(Type = "G" OrElse Type = "N", Type & s, s))
        End Get
    End Property
End Structure

''' <summary>One row of bars joined by "+": "2C25+2C22".</summary>
Public Class GjingS
    Public List As New List(Of LGjing)

    Public Sub New(ByVal row As String)
        For Each part In row.Split("+"c)
            Dim g As New LGjing(part)
            If g.Count > 0 Then List.Add(g)
        Next
    End Sub

    Public ReadOnly Property Text As String
        Get
            Return String.Join("+", List.Select(Function(g) g.Text))
        End Get
    End Property
End Class

''' <summary>
''' A beam's top or bottom bars, rows from the top down split by "/": "2C25+2C22/2C20". The top set
''' comes before ";", the bottom set (second) after it.
''' </summary>
Public Class GjingP
    Public List As New List(Of GjingS)

    Public Sub New(ByRef txt As String, Optional ByVal second As Boolean = False)
        If txt Is Nothing Then Exit Sub
        Dim m = Regex.Match(txt, "(\(?\d+[ABCDabcd]\d{1,2}\)?)([+/]\(?\d+[ABCDabcd]\d{1,2}\)?)*(\s*;\s*(?<B>(\(?\d+[ABCDabcd]\d{1,2}\)?)([+/]\(?\d+[ABCDabcd]\d{1,2}\)?)*))?")
        If Not m.Success Then Exit Sub
        Dim s = If(second, m.Groups("B").Value, m.Value.Split(";"c)(0))
        For Each row In s.Split("/"c)
            Dim r As New GjingS(row.Trim)
            If r.List.Count > 0 Then List.Add(r)
        Next
    End Sub

    Public ReadOnly Property Text As String
        Get
            Return String.Join("/", List.Select(Function(r) r.Text))
        End Get
    End Property

    ''' <summary>Takes one bar of the first group of row i out of the set (Count 1); Nothing when the row is empty.</summary>
    Public Function GetGjing(ByVal i As Integer) As Object
        If i >= List.Count OrElse List(i).List.Count = 0 Then Return Nothing
        Return Take(i, 0)
    End Function

    ''' <summary>Takes one bar of the same grade and diameter out of row i; true when there was one.</summary>
    Public Function ClearGjin(ByVal G As LGjing, ByVal i As Integer) As Boolean
        If i >= List.Count Then Return False
        Dim k = List(i).List.FindIndex(Function(x) x.Kind = G.Kind AndAlso x.Value = G.Value)
        If k < 0 Then Return False
        Take(i, k)
        Return True
    End Function

    Private Function Take(ByVal i As Integer, ByVal k As Integer) As LGjing
        Dim g = List(i).List(k)
        g.Count -= 1
        If g.Count > 0 Then List(i).List(k) = g Else List(i).List.RemoveAt(k)
        g.Count = 1
        Return g
    End Function
End Class

''' <summary>A beam section "300x600", or "300x600/500" with a varying height; cut from the text.</summary>
Public Structure Jiemian
    Dim Width As Integer
    Dim Height, Height2 As Integer

    Public Sub New(ByRef txt As String)
        If txt Is Nothing Then Exit Sub
        Dim m = Regex.Match(txt, "(?<W>\d{2,4})\s*[xX×*]\s*(?<H>\d{2,4})(/(?<H2>\d{2,4}))?")
        If Not m.Success Then Exit Sub
        Width = Val(m.Groups("W").Value) : Height = Val(m.Groups("H").Value) : Height2 = Val(m.Groups("H2").Value)
        txt = txt.Remove(m.Index, m.Length)
    End Sub

    Public ReadOnly Property MaxHeight As Integer
        Get
            Return Math.Max(Height, Height2)
        End Get
    End Property

    Public ReadOnly Property Text As String
        Get
            If Width = 0 Then Return ""
            Return Width & "x" & Height & If(Height2 > 0, "/" & Height2, "")
        End Get
    End Property
End Structure

''' <summary>A grade and diameter such as "C25".</summary>
Public Structure KindValue
    Dim Kind As String
    Dim Value As Single

    Public Sub New(ByVal txt As String)
        Dim m = Regex.Match(txt, "(?<K>[ABCDabcd])(?<V>\d{1,2}(\.\d)?)")
        If m.Success Then Kind = m.Groups("K").Value.ToUpper : Value = Val(m.Groups("V").Value)
    End Sub
End Structure

''' <summary>Two whole numbers written "a,b" (or "a b", "a/b"); a single number is First.</summary>
Public Structure IntPair
    Dim First, Second As Integer

    Public Sub New(ByVal txt As String)
        Dim p = Regex.Matches(If(txt, ""), "-?\d+")
        If p.Count > 0 Then First = Val(p(0).Value)
        If p.Count > 1 Then Second = Val(p(1).Value)
    End Sub
End Structure

''' <summary>
''' A wall's tie bars: "A6@600" (one tie every 600 each way) or "A6@600*600" staggered (IsMultiply,
''' twice as many rows), with an optional remark after a space.
''' </summary>
Public Structure LAGOUBAO
    Dim Kind As String
    Dim Value As Single
    Dim Rate As Integer
    Dim EffectiveTimes As Integer
    Dim IsMultiply As Boolean
    Dim Remark As String

    Public Sub New(ByVal txt As String)
        Remark = ""
        Dim m = Regex.Match(If(txt, ""), "(?<K>[ABCDabcd])(?<V>\d{1,2}(\.\d)?)[@-](?<R>\d{2,4})([*xX](?<E>\d{2,4}))?(\s+(?<M>\S.*))?")
        If Not m.Success Then Exit Sub
        Kind = m.Groups("K").Value.ToUpper : Value = Val(m.Groups("V").Value) : Rate = Val(m.Groups("R").Value)
        IsMultiply = m.Groups("E").Success
        EffectiveTimes = If(IsMultiply, Val(m.Groups("E").Value), Rate)
        Remark = m.Groups("M").Value
    End Sub
End Structure

''' <summary>
''' A wall's vertical bar line (fenvilix xdata 2: rows QB, "&lt;立&gt;bars&lt;/立&gt;&lt;拉&gt;ties&lt;/拉&gt;&lt;上&gt;top lap&lt;/上&gt;&lt;下&gt;bottom
''' dowel&lt;/下&gt;"); the bars spread along the line at their spacing, once per row.
''' </summary>
Public Structure StandData
    Dim sPt, ePt As Double()
    Dim Lgo As LAGOUBAO
    Dim Rows As Integer
    Dim Bars, Top, Bottom As String
    Dim Length As Double

    Public Sub New(ByVal L As Line)
        sPt = {L.StartPoint.X, L.StartPoint.Y}
        ePt = {L.EndPoint.X, L.EndPoint.Y}
        Length = L.Length
        Dim rb = L.GetXDataForApplication("fenvilix")
        Rows = Math.Max(1, CInt(rb(2).Value))
        Dim tp As String = rb(3).Value
        Bars = Tag(tp, "立") : Top = Tag(tp, "上") : Bottom = Tag(tp, "下")
        Lgo = New LAGOUBAO(Tag(tp, "拉"))
    End Sub

    Private Shared Function Tag(ByVal s As String, ByVal t As String) As String
        Dim m = Regex.Match(If(s, ""), "<" & t & ">(?<A>.*?)</" & t & ">")
        Return If(m.Success, m.Groups("A").Value, "")
    End Function

    ''' <summary>Schedule records {"1|grade|00|length|remark", count} of the bars with the top lap length.</summary>
    Public Function 上接数据() As List(Of Object)
        Return Records(Top, "上接")
    End Function

    ''' <summary>Schedule records of the bars with the bottom dowel length.</summary>
    Public Function 下插数据() As List(Of Object)
        Return Records(Bottom, "下插")
    End Function

    Private Function Records(ByVal lengthText As String, ByVal remark As String) As List(Of Object)
        Dim r As New List(Of Object)
        Dim b As New OddsBet(Bars)
        If b.Value1 = 0 OrElse lengthText = "" Then Return r
        Dim n As Integer = If(b.Count1 > 0, b.Count1, GetQuantity(Length, b.Rate, 0)) * Rows
        Dim len As Integer = Val(Eval(lengthText, "d", b.Value1, "D", b.Value1))
        If n > 0 And len > 0 Then r.Add({String.Format("{0}|{1}|{2}|{3}|{4}", 1, b.Kind1 & b.Value1, "00", len, remark & b.Text3), n})
        Return r
    End Function
End Structure

''' <summary>Orders points (Double() x,y) by X, then Y.</summary>
Public Class 坐标排序
    Implements IComparer(Of Double())
    Public Function Compare(ByVal a As Double(), ByVal b As Double()) As Integer Implements IComparer(Of Double()).Compare
        Dim c = a(0).CompareTo(b(0))
        Return If(c <> 0, c, a(1).CompareTo(b(1)))
    End Function
End Class

''' <summary>Points (Double() x,y) closer than 1 in X and Y count as one.</summary>
Public Class 重复坐标
    Implements IEqualityComparer(Of Double())
    Public Overloads Function Equals(ByVal a As Double(), ByVal b As Double()) As Boolean Implements IEqualityComparer(Of Double()).Equals
        Return Math.Abs(a(0) - b(0)) < 1 AndAlso Math.Abs(a(1) - b(1)) < 1
    End Function
    Public Overloads Function GetHashCode(ByVal a As Double()) As Integer Implements IEqualityComparer(Of Double()).GetHashCode
        Return 0
    End Function
End Class
