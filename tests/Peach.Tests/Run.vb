Imports System.Windows.Forms
Imports Peach

''' <summary>Runs Peach's commands in the AutoCAD stand-in: a fresh drawing, the plug-in loaded and started, a script of answers.</summary>
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Run
    Private started As Boolean
    Private WithEvents Closer As New Timer With {.Interval = 100}
    ''' <summary>Sees each modal dialog or message box before it is closed with OK (it may set another result).</summary>
    Public OnDialog As Action(Of Form) = Nothing
    ''' <summary>Titles of the modal dialogs met.</summary>
    Public ReadOnly Dialogs As New List(Of String)

    Private Sub Closer_Tick(sender As Object, e As EventArgs) Handles Closer.Tick
        For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
            Dialogs.Add(f.Text)
            OnDialog?.Invoke(f)
            If f.DialogResult = DialogResult.None Then f.DialogResult = DialogResult.OK
        Next
    End Sub

    ''' <summary>A new drawing with Peach loaded and SetWindowIcon run; the lines are the script's answers.</summary>
    Public Sub Start(ParamArray answers() As String)
        Host.NewDrawing()
        Closer.Start()
        Dialogs.Clear()
        OnDialog = Nothing
        If Not started Then Host.Load(GetType(OverruleLoader).Assembly) : started = True
        Script(answers)
        Host.Run("SetWindowIcon")
    End Sub

    Public Sub Script(ParamArray lines() As String)
        CadCore.CadScript.Current = CadCore.CadScript.Parse(String.Join(Microsoft.VisualBasic.vbLf, lines))
    End Sub

    Public ReadOnly Property Db As Database
        Get
            Return Host.Document.Database
        End Get
    End Property

    ''' <summary>Model-space entities of a type.</summary>
    Public Function All(Of T As Entity)() As List(Of T)
        Return Db.ModelSpace.Cast(Of ObjectId).Select(Function(i As ObjectId) CType(i.GetObject(OpenMode.ForRead), DBObject)).OfType(Of T).ToList
    End Function

    ''' <summary>The entity's fenvilix xdata.</summary>
    Public Function XD(ByVal e As Entity) As TypedValue()
        Dim rb = e.GetXDataForApplication("fenvilix")
        Return If(rb Is Nothing, Nothing, rb.AsArray)
    End Function
End Module
