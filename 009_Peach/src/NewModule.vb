Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Settings and plain helpers: the persistent settings store, curve lengths and counts.
''' </summary>
Public Module NewModule
    Private _settings As Dictionary(Of String, String)

    ''' <summary>The settings file, beside the plug-in: one "section|key=value" a line.</summary>
    Public ReadOnly Property SettingsFile As String
        Get
            Return Path.Combine(GetDLLPath(), "Peach.settings")
        End Get
    End Property

    ''' <summary>
    ''' A stored setting of a section (承台, 工具, 平板, 梁, 窗口, Toolbar); "" when it was never set. Setting
    ''' it writes the store at once.
    ''' </summary>
    Public Property Settings_Default(ByVal section As String, ByVal key As String) As String
        Get
            Dim v As String = Nothing
            If Store.TryGetValue(section & "|" & key, v) Then Return v
            Return ""
        End Get
        Set(ByVal value As String)
            Store(section & "|" & key) = If(value, "")
            File.WriteAllLines(SettingsFile, Store.Select(Function(kv) kv.Key & "=" & kv.Value.Replace(vbCr, "").Replace(vbLf, "\n")))
        End Set
    End Property

    Private ReadOnly Property Store As Dictionary(Of String, String)
        Get
            If _settings Is Nothing Then
                _settings = New Dictionary(Of String, String)
                If File.Exists(SettingsFile) Then
                    For Each l In File.ReadAllLines(SettingsFile)
                        Dim i = l.IndexOf("="c)
                        If i > 0 Then _settings(l.Substring(0, i)) = l.Substring(i + 1).Replace("\n", vbCrLf)
                    Next
                End If
            End If
            Return _settings
        End Get
    End Property

    ''' <summary>Length of a line or polyline (or any curve the host measures).</summary>
    Public Function GetDbLineLength(ByVal c As Object) As Double
        If TypeOf c Is Curve Then Return CType(c, Curve).Length
        Return c.Length
    End Function

    ''' <summary>What must be added to L to round it up to the next whole 10.</summary>
    Public Function GetInteger(ByVal L As Double) As Integer
        Return CInt(Math.Ceiling(Math.Round(L, 6) / 10) * 10 - L)
    End Function

    ''' <summary>
    ''' Bars spread over a length at a spacing, the first and last the start distance in from the
    ''' ends: the spaces rounded up, plus one. 0 without a spacing.
    ''' </summary>
    Public Function GetQuantity(ByVal Length As Double, ByVal Rate As Double, ByVal Start As Double) As Integer
        If Rate <= 0 Then Return 0
        Dim L = Length - 2 * Start
        If L <= 0 Then Return 1
        Return CInt(Math.Ceiling(Math.Round(L / Rate, 6))) + 1
    End Function

    ''' <summary>The folder of the plug-in's assembly.</summary>
    Public Function GetDLLPath() As String
        Return Path.GetDirectoryName(GetType(NewModule).Assembly.Location)
    End Function
End Module
