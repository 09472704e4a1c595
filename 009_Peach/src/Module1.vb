Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application

''' <summary>
''' The plug-in's access to the host: the active document, database and editor, the COM objects,
''' prompts, the command line, layers, texts, xdata and bar joints.
''' </summary>
Public Module Module1
    ''' <summary>The application name the plug-in's xdata is written and read under.</summary>
    Public Const AppName As String = "fenvilix"

    Public ReadOnly Property 文档 As Document
        Get
            Return acApp.DocumentManager.MdiActiveDocument
        End Get
    End Property
    Public ReadOnly Property 数据库 As Database
        Get
            Return 文档.Database
        End Get
    End Property
    Public ReadOnly Property 编辑 As Editor
        Get
            Return 文档.Editor
        End Get
    End Property
    ''' <summary>The COM application (late bound: menus, toolbars).</summary>
    Public ReadOnly Property COM_Application As Object
        Get
            Return acApp.AcadApplication
        End Get
    End Property
    ''' <summary>The active COM document (late bound: blocks, model space, layers).</summary>
    Public ReadOnly Property COM_Document As Object
        Get
            Return 文档.AcadDocument
        End Get
    End Property

    ''' <summary>Registers the plug-in's xdata application.</summary>
    Public Sub Register_XData()
        Using tr As Transaction = 数据库.TransactionManager.StartTransaction
            Dim apps As RegAppTable = tr.GetObject(数据库.RegAppTableId, OpenMode.ForWrite)
            If Not apps.Has(AppName) Then
                Dim r As New RegAppTableRecord With {.Name = AppName}
                apps.Add(r)
                tr.AddNewlyCreatedDBObject(r, True)
            End If
            tr.Commit()
        End Using
    End Sub

    ''' <summary>A picked point as {x, y, z}; Nothing when cancelled.</summary>
    Public Function COM_GetPoint(ByVal msg As String) As Double()
        Return COM_GetPoint(Nothing, msg)
    End Function
    ''' <summary>A picked point with a rubber band from base ({x, y[, z]}); Nothing when cancelled.</summary>
    Public Function COM_GetPoint(ByVal base As Object, ByVal msg As String) As Double()
        Dim o As New PromptPointOptions(vbLf & msg)
        If base IsNot Nothing Then
            o.UseBasePoint = True
            o.BasePoint = New Point3d(base(0), base(1), 0)
        End If
        Dim r = 编辑.GetPoint(o)
        If r.Status <> PromptStatus.OK Then Return Nothing
        Return {r.Value.X, r.Value.Y, r.Value.Z}
    End Function

    ''' <summary>A picked entity of one of the types; Nothing when cancelled or of another type.</summary>
    Public Function GetEntity(ByVal msg As String, ByVal ParamArray types() As Type) As PromptEntityResult
        Dim o As New PromptEntityOptions(msg)
        If types.Length > 0 Then
            o.SetRejectMessage(vbLf & "对象类型不正确")
            For Each t In types
                o.AddAllowedClass(t, False)
            Next
        End If
        Dim r = 编辑.GetEntity(o)
        If r.Status <> PromptStatus.OK Then Return Nothing
        Return r
    End Function

    ''' <summary>A picked entity (open for read); Nothing when cancelled.</summary>
    Public Function 单选对象(ByVal msg As String) As Entity
        Dim r = 编辑.GetEntity(vbLf & msg)
        If r.Status <> PromptStatus.OK Then Return Nothing
        Using tr As Transaction = 数据库.TransactionManager.StartTransaction
            Return tr.GetObject(r.ObjectId, OpenMode.ForRead)
        End Using
    End Function

    ''' <summary>Sends text to the host's command line; it runs once the current command ends.</summary>
    Public Sub Command(ByVal s As String)
        文档.SendStringToExecute(s & " ", True, False, False)
    End Sub

    Public Sub ShowAlertDialog(ByVal msg As String)
        acApp.ShowAlertDialog(msg)
    End Sub

    Public Sub SetSystemVariable(ByVal name As String, ByVal value As Object)
        acApp.SetSystemVariable(name, value)
    End Sub

    ''' <summary>Gives the keyboard focus back to the host window (the stand-in host has no window of its own).</summary>
    Public Sub SetFocusAPI(ByVal handle As IntPtr)
        If handle <> IntPtr.Zero Then System.Windows.Forms.Control.FromHandle(handle)?.Focus()
    End Sub

    ''' <summary>The window a selection by crossing window works in, from ZoomStart to ZoomEnd.</summary>
    Public ZoomWindow As Point2d() = Nothing
    Public Sub ZoomStart(ByVal p1 As Point2d, ByVal p2 As Point2d)
        ZoomWindow = {p1, p2}
    End Sub
    Public Sub ZoomEnd()
        ZoomWindow = Nothing
    End Sub

    ''' <summary>Shows a temporary vector on screen.</summary>
    Public Sub DrawVector(ByVal p1 As Point3d, ByVal p2 As Point3d, ByVal color As Integer, ByVal highlighted As Boolean)
        编辑.DrawVector(p1, p2, color, highlighted)
    End Sub

    ''' <summary>The layer of that name, made when missing.</summary>
    Public Sub AddLayer(ByVal name As String)
        Using tr As Transaction = 数据库.TransactionManager.StartTransaction
            Dim lt As LayerTable = tr.GetObject(数据库.LayerTableId, OpenMode.ForRead)
            If Not lt.Has(name) Then
                lt.UpgradeOpen()
                Dim r As New LayerTableRecord With {.Name = name}
                lt.Add(r)
                tr.AddNewlyCreatedDBObject(r, True)
            End If
            tr.Commit()
        End Using
    End Sub

    ''' <summary>The current text style.</summary>
    Public Function GetTextStyle() As ObjectId
        Return 数据库.Textstyle
    End Function

    ''' <summary>Adds the entity to model space.</summary>
    Public Function AddEntity(ByVal ent As Entity) As ObjectId
        Using tr As Transaction = 数据库.TransactionManager.StartTransaction
            Dim bt As BlockTable = tr.GetObject(数据库.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim id = ms.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)
            tr.Commit()
            Return id
        End Using
    End Function

    ''' <summary>Replaces the entity in model space by what it explodes into.</summary>
    Public Sub 分解对象(ByVal ent As Entity)
        Using tr As Transaction = 数据库.TransactionManager.StartTransaction
            Dim bt As BlockTable = tr.GetObject(数据库.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim parts As New DBObjectCollection
            ent.Explode(parts)
            For Each p As Entity In parts
                ms.AppendEntity(p)
                tr.AddNewlyCreatedDBObject(p, True)
            Next
            Dim e As Entity = tr.GetObject(ent.ObjectId, OpenMode.ForWrite)
            e.Erase()
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' A text (not yet in the drawing). align 0: left on the base line at pt; 1: centred on the base
    ''' line; 2: centred in the middle. rot is an angle or the text's direction vector.
    ''' </summary>
    Public Function AddText(ByVal txt As String, ByVal pt As Point3d, ByVal h As Double, ByVal rot As Object, ByVal layer As String, ByVal color As Object, ByVal align As Integer) As DBText
        Dim t As New DBText
        t.SetDatabaseDefaults()
        t.TextString = txt
        t.Height = h
        t.Rotation = If(TypeOf rot Is Vector3d, Math.Atan2(CType(rot, Vector3d).Y, CType(rot, Vector3d).X), CDbl(rot))
        t.Layer = layer
        If TypeOf color Is Autodesk.AutoCAD.Colors.Color Then t.Color = color Else t.ColorIndex = CShort(color)
        t.Position = pt
        If align > 0 Then
            t.HorizontalMode = TextHorizontalMode.TextCenter
            If align = 2 Then t.VerticalMode = TextVerticalMode.TextVerticalMid
            t.AlignmentPoint = pt
        End If
        Return t
    End Function

    ''' <summary>Xdata that removes the plug-in's own (the application name alone).</summary>
    Public Function NullXData() As ResultBuffer
        Return New ResultBuffer(New TypedValue(1001, AppName))
    End Function

    ''' <summary>The plug-in's xdata of a kind: the application, 1070 kind, then the code/value pairs.</summary>
    Public Function GetXData(ByVal kind As Integer, ByVal ParamArray pairs() As Object) As ResultBuffer
        Dim rb As New ResultBuffer(New TypedValue(1001, AppName), New TypedValue(1070, kind))
        For i = 0 To pairs.Length - 2 Step 2
            rb.Add(New TypedValue(CInt(pairs(i)), pairs(i + 1)))
        Next
        Return rb
    End Function
    Public Function GetXData2(ByVal kind As Integer, ByVal ParamArray pairs() As Object) As ResultBuffer
        Return GetXData(kind, pairs)
    End Function
    Public Function EditXData(ByVal kind As Integer, ByVal ParamArray pairs() As Object) As ResultBuffer
        Return GetXData(kind, pairs)
    End Function

    ''' <summary>
    ''' Appends the joints of a bar to its xdata as 1010 points (X: distance from the previous joint's
    ''' centre, or from the start; Y: joint type; Z: joint length): a bar longer than the stock length
    ''' (hooks included) is cut into stock lengths, each lap shared by the two pieces it joins.
    ''' </summary>
    Public Sub 接头计算(ByVal rb As ResultBuffer, ByVal dia As Double, ByVal stock As Double, ByVal hl As Double, ByVal hr As Double, ByVal len As Double, ByVal type As Integer, ByVal lap As Double)
        If stock <= 0 OrElse hl + len + hr <= stock Then Exit Sub
        Dim x As Double = stock - hl - lap / 2
        Dim pos As Double = 0
        Do While x > 0 AndAlso pos + x + lap / 2 < len AndAlso len - (pos + x) + hr + lap / 2 > 0
            rb.Add(New TypedValue(1010, New Point3d(x, type, lap)))
            pos += x
            If len - pos + hr + lap / 2 <= stock Then Exit Do
            x = stock - lap
        Loop
    End Sub

    ''' <summary>Grade codes to letters: %%130..%%133 become A..D.</summary>
    Public Function Symbol(ByVal txt As String) As String
        If txt Is Nothing Then Return ""
        Return Regex.Replace(txt, "%%13([0-3])", Function(m) ChrW(AscW("A"c) + Val(m.Groups(1).Value)))
    End Function
    ''' <summary>A grade letter to its code: A..D become %%130..%%133.</summary>
    Public Function ToSymbol(ByVal kind As String) As String
        Return If(Expression.GetU(UCase(kind)), kind)
    End Function

    ''' <summary>A point from {x, y[, z]}.</summary>
    Public Function To3DPt(ByVal p As Double()) As Point3d
        Return New Point3d(p(0), p(1), If(p.Length > 2, p(2), 0))
    End Function
    ''' <summary>The middle of a text's extents as {x, y}.</summary>
    Public Function MiddlePoint(ByVal t As DBText) As Double()
        Dim e = t.GeometricExtents
        Return {(e.MinPoint.X + e.MaxPoint.X) / 2, (e.MinPoint.Y + e.MaxPoint.Y) / 2}
    End Function
    ''' <summary>pt turned by the angle about c.</summary>
    Public Function Rotation(ByVal pt As Point3d, ByVal c As Point3d, ByVal a As Double) As Point3d
        Return pt.Rotation(c, a)
    End Function

    ''' <summary>Compiles VB source (the waist-bar table) into an assembly in memory; Nothing when it fails.</summary>
    Public Function GetYaoDLL(ByVal src As String) As System.Reflection.Assembly
        Try
            Dim p As New VBCodeProvider
            Dim o As New CodeDom.Compiler.CompilerParameters With {.GenerateInMemory = True}
            o.ReferencedAssemblies.Add("Microsoft.VisualBasic.dll")
            Dim r = p.CompileAssemblyFromSource(o, src)
            If r.Errors.HasErrors Then Return Nothing
            Return r.CompiledAssembly
        Catch
            Return Nothing
        End Try
    End Function
End Module
