Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' The bar schedule: groups {component number, records}, each record {"kind|grade+dia|shape|lengths|remark",
''' count}, become lines "number|kind|grade+dia|shape|lengths|remark|count".
''' </summary>
Public Class Tomato
    ''' <summary>Appends a group's lines to al; with merge, equal records of the group are one line with their counts added.</summary>
    Public Shared Sub GetComponent(ByVal group As Object, ByVal al As ArrayList, ByVal merge As Boolean)
        Dim key As String = group(0)
        Dim counts As New List(Of KeyValuePair(Of String, Integer))
        For Each r In CType(group(1), IEnumerable)
            Dim rec As String = r(0), n As Integer = r(1)
            Dim i = If(merge, counts.FindIndex(Function(kv) kv.Key = rec), -1)
            If i >= 0 Then counts(i) = New KeyValuePair(Of String, Integer)(rec, counts(i).Value + n) Else counts.Add(New KeyValuePair(Of String, Integer)(rec, n))
        Next
        For Each kv In counts
            al.Add(key & "|" & kv.Key & "|" & kv.Value)
        Next
    End Sub
End Class

''' <summary>Orders groups {number, ...} (or numbers) by their number: letters first, then the digits as a value.</summary>
Public Class 构件号排序
    Implements IComparer(Of Object)
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer(Of Object).Compare
        Dim a = Key(x), b = Key(y)
        Dim c = String.CompareOrdinal(a.Item1, b.Item1)
        If c <> 0 Then Return c
        c = a.Item2.CompareTo(b.Item2)
        Return If(c <> 0, c, String.CompareOrdinal(a.Item3, b.Item3))
    End Function
    Private Shared Function Key(ByVal o As Object) As Tuple(Of String, Double, String)
        Dim s As String = If(TypeOf o Is String, o, CStr(o(0)))
        Dim m = Regex.Match(If(s, ""), "^(?<A>\D*)(?<N>\d+)?")
        Return Tuple.Create(m.Groups("A").Value, If(m.Groups("N").Success, Val(m.Groups("N").Value), 0.0), If(s, ""))
    End Function
End Class

Public Module ScheduleWriter
    ''' <summary>The schedule file, beside the plug-in.</summary>
    Public ReadOnly Property ScheduleFile As String
        Get
            Return Path.Combine(GetDLLPath(), "钢筋明细.txt")
        End Get
    End Property

    ''' <summary>Writes the schedule lines to the schedule file and says where.</summary>
    Public Sub WriteArrayList(ByVal al As ArrayList)
        File.WriteAllLines(ScheduleFile, al.Cast(Of Object).Select(Function(o) CStr(o)))
        编辑.WriteMessage(vbLf & "钢筋明细: " & ScheduleFile)
    End Sub
End Module

Namespace My.Resources
    ''' <summary>The toolbar bitmaps: plain 16x16 images.</summary>
    Friend Module Resources
        Friend ReadOnly Property m1 As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property
        Friend ReadOnly Property m2 As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property
    End Module
End Namespace
