' Regex-based helpers read and rewrite marked-up text: values between <nm> and </nm>, plus-joined
' length groups with an optional letter suffix, counters to increment, and pattern-based
' classification. Most take the text ByRef and replace the first match with a space or nothing, so
' successive calls consume the text piece by piece. LjData chains this, stripping a "n#" label and
' "<n>" index first, then passing what is left to Lname and several constructors and joining their
' Text results line by line.
Imports System.Text.RegularExpressions

Public Class Expression

    ''' <summary>
    ''' 获取XML表达式的值 Value
    ''' isD 是否在表达式文本中删除1次出现的表达式
    ''' </summary>
    Public Shared Function GetValue(ByRef txt As String, ByVal nm As String, Optional ByVal isD As Boolean = False) As String
        ' nm goes into the pattern unescaped, and the lazy .*? stops at the first closing tag; for
        ' example "<J>3,4</J>" with nm "J" gives "3,4".
        Dim regexp As String = ("<" & nm & ">(?<A>.*?)</" & nm & ">")
        If Regex.IsMatch(txt, regexp) Then
            Dim found As Match = Regex.Match(txt, regexp)
            If isD Then
                ' Replace with count 1 removes the same leftmost occurrence that Match returned.
                txt = New Regex(regexp).Replace(txt, "", 1)
            End If
            Return found.Groups("A").Value
        End If
        ' An absent tag and an empty tag both give "".
        Return ""
    End Function

    ''' <summary>
    ''' 设置或增加XML表达式的值 Value
    ''' </summary>
    Public Shared Sub SetValue(ByRef txt As String, ByVal nm As String, ByVal V As String)
        Dim regexp As String = ("<" & nm & ">(?<A>.*?)</" & nm & ">")
        If Regex.IsMatch(txt, regexp) Then
            ' Only the first occurrence is rewritten, and "$" sequences in V are read as Regex
            ' substitution tokens.
            txt = New Regex(regexp).Replace(txt, "<" & nm & ">" & V & "</" & nm & ">", 1)
        Else
            ' A missing tag is appended at the end of the text.
            txt = txt & ("<" & nm & ">" & V & "</" & nm & ">")
        End If
    End Sub

    ''' <summary>
    ''' 获取长度   自动去掉文本中的长度值
    ''' </summary>
    Public Shared Function GetChang(ByRef txt As String) As String
        ' Matches digits joined by "+" with optional spaces and one optional letter; in "L 12 + 5a
        ' x" it finds "12 + 5a", returns "12;5A" and leaves the text as "L   x".
        Dim regexp As String = ("\d+(\s*[+]\s*\d+)*[a-zA-Z]?")
        If Regex.IsMatch(txt, regexp) Then
            Dim found As Match = Regex.Match(txt, regexp)
            txt = New Regex(regexp, System.Text.RegularExpressions.RegexOptions.IgnoreCase).Replace(txt, " ", 1)
            Dim CDStr As String = found.Value.Replace(" ", "")
            CDStr = CDStr.Replace("+", ";")
            Return CDStr.ToUpper
        End If
        Return ""
    End Function

    ''' <summary>
    ''' 从文本中获取长度1+2+3 获取长度1+2  获取长度1
    ''' </summary>
    Public Shared Function GetChang2(ByRef txt As String, ByRef cd1 As Integer, ByRef cd2 As Integer, ByRef cd3 As Integer, ByRef m As String) As Integer
        ' The patterns are tried longest first so "1+2+3" is not taken as a shorter form; outputs
        ' for parts that are not matched keep their previous values, and m is "" without a suffix
        ' letter.
        Dim reg As String = "(?<A>\d+)\+(?<B>\d+)\+(?<C>\d+)(?<D>[sStTfF])?"
        Dim reg2 As String = "(?<A>\d+)\+(?<B>\d+)(?<D>[sStTfF])?"
        Dim reg3 As String = "(?<A>\d+)(?<D>[sStTfF])?"
        If Regex.IsMatch(txt, reg) Then
            Dim found As Match = Regex.Match(txt, reg)
            cd1 = Val(found.Groups("A").Value)
            cd2 = Val(found.Groups("B").Value)
            cd3 = Val(found.Groups("C").Value)
            m = found.Groups("D").Value.ToUpper
            txt = New Regex(reg, System.Text.RegularExpressions.RegexOptions.IgnoreCase).Replace(txt, " ", 1)
            Return 3
        ElseIf Regex.IsMatch(txt, reg2) Then
            Dim found As Match = Regex.Match(txt, reg2)
            cd1 = Val(found.Groups("A").Value)
            cd2 = Val(found.Groups("B").Value)
            m = found.Groups("D").Value.ToUpper
            txt = New Regex(reg2, System.Text.RegularExpressions.RegexOptions.IgnoreCase).Replace(txt, " ", 1)
            Return 2
        ElseIf Regex.IsMatch(txt, reg3) Then
            Dim found As Match = Regex.Match(txt, reg3)
            cd1 = Val(found.Groups("A").Value)
            m = found.Groups("D").Value.ToUpper
            txt = New Regex(reg3, System.Text.RegularExpressions.RegexOptions.IgnoreCase).Replace(txt, " ", 1)
            Return 1
        End If
        Return 0
    End Function

    ''' <summary>
    ''' 从文本中获取长度7+8+9 获取长度(7+8)  获取长度7 
    ''' 因为有括号
    ''' </summary>
    Public Shared Function GetChang3(ByRef txt As String, ByRef cd1 As Integer, ByRef cd2 As Integer, ByRef cd3 As Integer, ByRef cd4 As Integer, ByRef cd5 As Integer, ByRef m As String) As Integer
        ' One pattern covers up to three plus-joined numbers, an optional bracket with one or two
        ' numbers (ASCII or full-width), and a suffix; "7+8(2+3)s" gives 7, 8, 0, 2, 3 and m="S".
        Dim reg As String = "(?<A>\d+)(\+(?<B>\d+))?(\+(?<C>\d+))?([（(](?<E>\d+)(\+(?<F>\d+))?[)）])?(?<D>[sStTfF])?"
        If Regex.IsMatch(txt, reg) Then
            Dim found As Match = Regex.Match(txt, reg)
            cd1 = Val(found.Groups("A").Value)
            cd2 = Val(found.Groups("B").Value)
            cd3 = Val(found.Groups("C").Value)
            cd4 = Val(found.Groups("E").Value)
            cd5 = Val(found.Groups("F").Value)
            m = found.Groups("D").Value.ToUpper
            txt = New Regex(reg).Replace(txt, " ", 1)
            ' The count comes from non-zero values, so "7+0+9" returns 1, and a leading 0 returns
            ' 0 even though the text was already changed.
            If cd1 > 0 And cd2 > 0 And cd3 > 0 Then
                Return 3
            ElseIf cd1 > 0 And cd2 > 0 Then
                Return 2
            ElseIf cd1 > 0 Then
                Return 1
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' 从文本中获取间隔数
    ''' </summary>
    Public Shared Function GetJtouS(ByRef txt As String) As List(Of Integer)
        ' GetValue is called without removal, so txt is left unchanged here.
        Dim jtxt As String = GetValue(txt, "J")
        ' Returns Nothing rather than an empty list when the J tag is missing or empty.
        If jtxt = "" Then Return Nothing
        Dim ls As New List(Of Integer)
        ' Takes the first digit run on each pass, so "10,20 30" gives {10, 20, 30} with any
        ' separators.
        While Regex.IsMatch(jtxt, "\d+")
            ls.Add(Val(Regex.Match(jtxt, "\d+").Value))
            jtxt = New Regex("\d+").Replace(jtxt, "", 1)
        End While
        Return ls
    End Function

    ''' <summary>
    ''' 从文本中获取一个整数
    ''' </summary>
    Public Shared Function GetInt(ByVal txt As String) As Integer
        ' Signs and decimals are ignored: "-5" gives 5 and "ab12cd34" gives 12.
        If Regex.IsMatch(txt, "\d+") Then
            Dim m As Match = Regex.Match(txt, "\d+")
            Return Val(m.Value)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' 从文本中获取编号+1  1+100 -> 2+100  ?号不加
    ''' </summary>
    Public Shared Function RaiseNO(ByRef Txt As String) As String
        Dim T As String = Txt
        ' The first "number +" is matched, with an optional "?" after it.
        Dim regexp As String = "(?<A>\d+)\s*[+](?<B>[?])?"
        If Regex.IsMatch(T, regexp) Then
            Dim found As Match = Regex.Match(T, regexp)
            Dim t1 As String = found.Groups("A").Value
            ' The returned copy keeps only the number, so "1+100" returns "1100", while Txt
            ' becomes "2+100"; "5+?" returns "5" and Txt becomes "6+?".
            T = New Regex(regexp).Replace(T, t1, 1)
            Dim n As Integer = Val(t1) + 1
            Txt = New Regex(regexp).Replace(Txt, n & "+" & found.Groups("B").Value, 1)
        End If
        Return Trim(T)
    End Function

    ''' <summary>
    ''' 从文本中获取编号+1+1  1++ -> 2++ 
    ''' </summary>
    Public Shared Function RaiseNO2(ByRef Txt As String) As String
        Dim T As String = Txt
        ' Needs "++" right after the number; "1++ A" makes Txt "2++ A" and returns "1 A". Without
        ' a match it returns "" rather than the text.
        Dim regexp As String = "(?<A>\d+)\s*[+]{2}"
        If Regex.IsMatch(T, regexp) Then
            Dim found As Match = Regex.Match(T, regexp)
            Dim t1 As String = found.Groups("A").Value
            T = New Regex(regexp).Replace(T, t1, 1)
            Dim n As Integer = Val(t1) + 1
            Txt = New Regex(regexp).Replace(Txt, n & "++", 1)
            Return Trim(T)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' 将ABCDabcd分别转换为%%130 等
    ''' </summary>
    Public Shared Sub RaiseA(ByRef Txt As String)
        Dim regexp As String = "[ABCDabcd]"
        While Regex.IsMatch(Txt, regexp)
            Dim m As Match = Regex.Match(Txt, regexp)
            Dim t As String = m.Value.ToUpper
            Dim t1 As String = GetU(t)
            ' String.Replace swaps every copy of that exact character at once. The codes contain
            ' no A–D letters, so the loop ends; "a2B" becomes "%%1302%%131".
            Txt = Txt.Replace(m.Value, t1)
        End While
    End Sub

    ''' <summary>
    ''' 获取特殊字符
    ''' </summary>
    Public Shared Function GetU(ByVal Name As String) As String
        ' Switch gives Nothing for any name other than the four listed.
        Return Switch(Name = "A", "%%130",
                      Name = "B", "%%131",
                      Name = "C", "%%132",
                      Name = "D", "%%133"
                      )
    End Function

    ''' <summary>
    ''' 获取钢筋数据类型  
    ''' 0:不明类型 1:长条形 2:构件形 3:弯钩形 4:矩形
    ''' </summary>
    Public Shared Function GetDataType(ByVal txt As String) As Integer
        ' Checks run in order and the first match wins; "200x300" gives 4 unless the text contains
        ' "L".
        Dim reg As String = "\d+[xX*]\d+([/~-]\d+)?"
        If Regex.IsMatch(txt, reg) Then
            If InStr(txt, "L") > 0 Then Return 0
            Return 4
        End If

        reg = "[ABCDabcd]\d{1,2}(\.\d)?[@-]\d{2,3}"
        If Regex.IsMatch(txt, reg) Then Return 3

        ' This must come before the next check, because "N2A12" also contains "2A12", which would
        ' match type 1.
        reg = "[NnGg]\d{1,2}[ABCDabcd]\d{1,2}"
        If Regex.IsMatch(txt, reg) Then
            Return 2
        End If
        reg = "\d{1,2}[ABCDabcd]\d{1,2}"
        If Regex.IsMatch(txt, reg) Then
            Return 1
        End If

        ' A decimal such as "1.5" or "-0.5" gives 5, a value beyond the listed range.
        reg = "([+-])?\d\.\d"
        If Regex.IsMatch(txt, reg) Then
            Return 5
        End If

        Return 0
    End Function

    ''' <summary>
    ''' 获取Lname
    ''' 节点
    ''' </summary>
    Public Shared Function Lname(ByRef Txt As String, Optional ByVal isDl As Boolean = False) As String
        ' Returns the whole letter/digit/hyphen run that contains an uppercase L, for example
        ' "KL-3" from "KL-3 A".
        Dim Reg As String = "([A-Za-z0-9\-])*[L]([A-Za-z0-9\-])*"
        If Regex.IsMatch(Txt, Reg) Then
            Dim found As Match = Regex.Match(Txt, Reg)
            If isDl Then Txt = New Regex(Reg).Replace(Txt, " ", 1)
            Return found.Value
        End If
        Return ""
    End Function

    ''' <summary>
    ''' 获取连接的节点数据
    ''' </summary>
    Public Shared Function LjData(ByRef Txt As String) As String
        Dim found As Match
        Dim jm As Jiemian, jmidN As String = "", idxN As String = ""
        ' An optional "n#" label, with an optional "<n>" after it, is removed from Txt.
        If Regex.IsMatch(Txt, "(?<A>\d+#)\s*(<(?<B>\d+)>)?") Then
            found = Regex.Match(Txt, "(?<A>\d+#)\s*(<(?<B>\d+)>)?")
            Txt = New Regex("(?<A>\d+#)\s*(<(?<B>\d+)>)?").Replace(Txt, " ", 1)
            jmidN = found.Groups("A").Value
            ' Val drops leading zeros, so "<007>" becomes "<7>".
            If found.Groups("B").Value <> "" Then idxN = "<" & Val(found.Groups("B").Value) & ">"
        End If
        ' Falls back to a "<n>" at the start of the text or of a line, which is left in Txt.
        If idxN = "" AndAlso Regex.IsMatch(Txt, "(\n|\A)\s*<(?<A>\d+)>") Then
            found = Regex.Match(Txt, "(\n|\A)\s*<(?<A>\d+)>")
            idxN = "<" & Val(found.Groups("A").Value) & ">"
        End If

        ' The name is not removed, so the constructors below receive it in Txt too.
        Dim lnm As String = Lname(Txt)
        jm = New Jiemian(Txt)
        Dim gj As New Gujing(Txt, True)
        Dim lgj As New LGjing(Txt, True)
        Dim gjp As New GjingP(Txt, False)
        Dim gjp2 As New GjingP(Txt, True)

        ' Layout: label, index, then name with section text, then one line per non-empty part, the
        ' two GjingP results joined by ";".
        Dim ss = ""
        ss = lnm & If(jm.Text = "", "", " " & jm.Text)
        ss &= If(gj.Text = "", "", vbCrLf & gj.Text)
        ss &= If(gjp.Text = "", "", vbCrLf & gjp.Text & If(gjp2.Text = "", "", ";" & gjp2.Text))
        ss &= If(lgj.Text = "", "", vbCrLf & lgj.Text)
        If idxN <> "" Then ss = idxN & vbCrLf & ss
        If jmidN <> "" Then ss = jmidN & vbCrLf & ss
        Return ss
    End Function

End Class
