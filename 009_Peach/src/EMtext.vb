' Replaces the drawing of MText entities that carry xdata under "fenvilix" with a marker value of
' 13, and exports the same text as string rows. Each text line is parsed by regex into an optional
' bracketed tag, a mandatory digits-letter-digits code, a type keyword and a list of numeric
' values or ranges. The first line that fails to parse serves as a heading. WorldDraw renders the
' parsed rows through Draw_Mtext between dashed rules. GJFdata builds export rows through FxText2
' and scales them using counts written in the heading.
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Public Class EMtext
    Inherits DrawableOverrule
    Public Overrides Function WorldDraw(drawable As Drawable, wd As WorldDraw) As Boolean
        Dim Text = DirectCast(drawable, MText)
        Dim rb = Text.GetXDataForApplication("fenvilix")
        If rb Is Nothing Then
            Return MyBase.WorldDraw(drawable, wd)
        End If
        ' The xdata value at index 1 decides the mode: 13 means table drawing, and any other value
        ' falls through to the normal MText drawing.
        Dim IsTable As Boolean = rb(1).Value = 13
        rb.Dispose()
        If IsTable Then
            Dim N As String = ""
            Dim S = Text.Text
            If S.Trim = "" Then Return MyBase.WorldDraw(drawable, wd)
            Dim Ls = FxText(S, N)
            If Ls.Count = 0 Then Return MyBase.WorldDraw(drawable, wd)
            Dim X = Text.Location.X
            Dim Y = Text.Location.Y
            ' Every offset is in units of TextHeight/400. At height 400, Z is 1, so rules start
            ' 400 left of the insertion point, span 4500, and rows step 600 downward.
            Dim Z = Text.TextHeight / 400
            Dim X1 = X - 400 * Z
            Dim L = 4500 * Z
            If N <> "" Then
                Draw_Mtext.DrawText(wd, N, 400 * Z, X, Y - 450 * Z, 0)
                Y -= 500 * Z
            Else
                Draw_Mtext.DrawText(wd, " ", 100, 0, 0, 2)
            End If
            ' A rule is drawn above the first row and again below each row.
            WorldLine(wd, X1, L, Y, Z)
            For Each Item In Ls
                Item.Draw(wd, X, Y, Z)
                Y -= 600 * Z
                WorldLine(wd, X1, L, Y, Z)
            Next
            ' Returning True stops the default MText drawing, so only the parsed table shows.
            Return True
        End If
        Return MyBase.WorldDraw(drawable, wd)
    End Function
    Private Sub WorldLine(wd As WorldDraw, X1 As Double, L As Double, Y As Double, Z As Double)
        ' Draws a dash of 100*Z followed by a gap of 100*Z. With L = 4500*Z this gives 23 dashes,
        ' and the last one ends past the nominal length.
        Do While L > 0
            wd.Geometry.WorldLine(New Point3d(X1, Y, 0), New Point3d(X1 + 100 * Z, Y, 0))
            X1 += 200 * Z
            L -= 200 * Z
        Loop
    End Sub
    ''' <summary>
    ''' N receives the trimmed first line only when that line fails to parse. VB's And does not
    ''' short-circuit, so FxText still runs on every line. If the first line parses, N keeps the
    ''' caller's value.
    ''' </summary>
    Public Shared Function FxText(txt As String, ByRef N As String) As List(Of Draw_Mtext)
        Dim ss = txt.Split(ChrW(13))
        Dim Ls = New List(Of Draw_Mtext)
        Dim First As Boolean = True
        For Each s In ss
            If Not FxText(s, Ls) And First Then
                N = s.Trim
            End If
            First = False
        Next
        Return Ls
    End Function
    ''' <summary>
    ''' Each matched piece is replaced by a space so later patterns cannot reuse it. Removing the
    ''' bracket first keeps its digits out of the values.
    ''' </summary>
    Public Shared Function FxText(txt As String, ByRef Ls As List(Of Draw_Mtext)) As Boolean
        Dim TYPE As String = ""
        Dim TP As String = ""
        Dim Cs As New List(Of String)
        Dim KG As String = ""
        If Regex.IsMatch(txt, "[[](?<A>.*?)([]])") Then
            Dim match = Regex.Match(txt, "[[](?<A>.*?)([]])")
            KG = match.Groups("A").Value.ToUpper
            Dim REE As New Regex("[[](?<A>.*?)([]])", RegexOptions.IgnoreCase)
            txt = REE.Replace(txt, " ", 1)
        End If
        ' For example, "3C16 L 200-300 150" gives TP "3%%13216", TYPE "L" and values "200~300" and
        ' "150". The inserted codes contain only digits and %, so the later Replace calls leave
        ' them intact.
        Dim S = "\d{1,4}[ABCD]\d{1,3}"
        If Regex.IsMatch(txt, S, RegexOptions.IgnoreCase) Then
            Dim match = Regex.Match(txt, S, RegexOptions.IgnoreCase)
            TP = match.Value.ToUpper
            TP = TP.Replace("A", "%%130")
            TP = TP.Replace("B", "%%131")
            TP = TP.Replace("C", "%%132")
            TP = TP.Replace("D", "%%133")
            Dim ff As New Regex(S, RegexOptions.IgnoreCase)
            txt = ff.Replace(txt, " ", 1)
        Else
            ' A line without a code adds no row and returns False; the caller then may take it as
            ' the heading.
            Return False
        End If
        ' The leftmost position wins, then the listed order, so "TLW" yields TLW and "FW" yields
        ' FW rather than F.
        S = "TZ|BZ|TW|BW|TLW|BLW|TRW|BRW|LW|RW|FW|G|W|L|F"
        If Regex.IsMatch(txt, S, RegexOptions.IgnoreCase) Then
            Dim match = Regex.Match(txt, S, RegexOptions.IgnoreCase)
            TYPE = match.Value.ToUpper
            Dim ff As New Regex(S, RegexOptions.IgnoreCase)
            txt = ff.Replace(txt, " ", 1)
        Else
            TYPE = "BZ"
        End If
        ' Single digits are ignored. Each pass blanks its match, which guarantees the loop ends.
        Do While Regex.IsMatch(txt, "\d{2,5}([~-]\d{2,5})?")
            Dim match = Regex.Match(txt, "\d{2,5}([~-]\d{2,5})?")
            Dim B = match.Value
            B = B.Replace("-", "~")
            Cs.Add(B)

            Dim ff As New Regex("\d{2,5}([~-]\d{2,5})?")
            txt = ff.Replace(txt, " ", 1)
        Loop
        ' A line with a code but no values also adds nothing and returns False.
        If Cs.Count = 0 Then Return False
        Ls.Add(New Draw_Mtext(TYPE, TP, Cs, KG))
        Return True
    End Function
    Public Shared Sub GJFdata(Text As MText, OutArr As List(Of Object()))
        Dim A As New List(Of String())
        Dim rb = Text.GetXDataForApplication("fenvilix")
        If rb(1).Value <> 13 Then Return
        Dim N = ""
        Dim First As Boolean = True
        For Each s In Text.Text.Split(ChrW(13))
            If Not FxText2(s, A) And First Then
                N = s.Trim
            End If
            First = False
        Next
        If A.Count = 0 Then Return
        If N <> "" Then
            ' With heading "<3> 2", A1 is 3 and A2 is 2. A row whose B(1) is "4201" and whose B(4)
            ' is "5" becomes "10*3", while other rows become "5*3". Values below 1 are raised to
            ' 1.
            Dim R1 = "[<](?<A>\d+)[>]\s*(?<B>\d+)?"
            If Regex.IsMatch(N, R1) Then
                Dim m = Regex.Match(N, R1)
                Dim A1 As Integer = Math.Max(1, Val(m.Groups("A").Value))
                Dim A2 As Integer = 1
                If m.Groups("B").Value <> "" Then
                    A2 = Math.Max(1, Val(m.Groups("B").Value))
                End If
                For i = 0 To A.Count - 1
                    Dim B = A(i)
                    Dim C As Integer = Val(B(4))
                    If B(1) = "4201" Or B(1) = "4220" Then C *= A2
                    B(4) = C & If(A1 > 1, "*" & A1, "")
                    A(i) = B
                Next
            End If
            Dim a3 = InStr(N, ">")
            ' Keeps the heading up to and including the first ">" and drops its spaces, so "<3> 2"
            ' becomes "<3>".
            If a3 > 0 Then N = Mid(N, 1, a3).Replace(" ", "")
            A(0)(0) = N
        End If
        OutArr.Add({N, A})
    End Sub
    ''' <summary>
    ''' Mirrors FxText but keeps the code's letter unconverted and pads the values before building
    ''' the row.
    ''' </summary>
    Private Shared Function FxText2(txt As String, ByRef Ls As List(Of String())) As Boolean
        Dim TYPE As String = ""
        Dim TP As String = ""
        Dim Cs As New List(Of String)
        Dim KG As String = ""
        If Regex.IsMatch(txt, "[[](?<A>.*?)([]])") Then
            Dim match = Regex.Match(txt, "[[](?<A>.*?)([]])")
            KG = match.Groups("A").Value.ToUpper
            Dim REE As New Regex("[[](?<A>.*?)([]])", RegexOptions.IgnoreCase)
            txt = REE.Replace(txt, " ", 1)
        End If
        Dim S = "\d{1,4}[ABCD]\d{1,3}"
        If Regex.IsMatch(txt, S, RegexOptions.IgnoreCase) Then
            Dim match = Regex.Match(txt, S, RegexOptions.IgnoreCase)
            TP = match.Value.ToUpper
            Dim ff As New Regex(S, RegexOptions.IgnoreCase)
            txt = ff.Replace(txt, " ", 1)
        Else
            Return False
        End If
        S = "TZ|BZ|TW|BW|TLW|BLW|TRW|BRW|LW|RW|FW|G|W|L|F"
        If Regex.IsMatch(txt, S, RegexOptions.IgnoreCase) Then
            Dim match = Regex.Match(txt, S, RegexOptions.IgnoreCase)
            TYPE = match.Value.ToUpper
            Dim ff As New Regex(S, RegexOptions.IgnoreCase)
            txt = ff.Replace(txt, " ", 1)
        Else
            TYPE = "BZ"
        End If
        Do While Regex.IsMatch(txt, "\d{2,5}([~-]\d{2,5})?")
            Dim match = Regex.Match(txt, "\d{2,5}([~-]\d{2,5})?")
            Dim B = match.Value
            B = B.Replace("-", "~")
            Cs.Add(B)
            Dim ff As New Regex("\d{2,5}([~-]\d{2,5})?")
            txt = ff.Replace(txt, " ", 1)
        Loop
        ' For example, "TW 200 300" stores 200, 300, 200, and "G 150" stores 150 twice.
        If (TYPE = "TW" Or TYPE = "BW" Or TYPE = "FW" Or TYPE = "W") And Cs.Count = 2 Then
            Cs.Add(Cs(0))
        ElseIf TYPE = "G" And Cs.Count = 1 Then
            Cs.Add(Cs(0))
        End If
        If Cs.Count = 0 Then Return False
        Ls.Add(New Draw_Mtext(TYPE, TP, Cs, KG).GJFdata)
        Return True
    End Function
End Class
