Imports Peach

''' <summary>Runs Peach's commands in the AutoCAD stand-in: a fresh drawing, the plug-in loaded and started, a script of answers.</summary>
Public Module Run
    Private started As Boolean

    ''' <summary>A new drawing with Peach loaded and SetWindowIcon run; the lines are the script's answers.</summary>
    Public Sub Start(ParamArray answers() As String)
        Host.NewDrawing()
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
