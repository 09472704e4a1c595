Imports System.Windows.Forms
Imports System.Xml
Imports CadApplication
Imports CadApplication.CADDraw

Public Class ShapeTests
    ''' <summary>
    ''' Parses the markup and returns its root element, so a shape's own XMLstring can be fed back
    ''' into BaseShape.newFromXML or a J_LineS constructor; malformed markup throws from LoadXml.
    ''' </summary>
    Private Shared Function Node(ByVal xml As String) As XmlNode
        Dim doc As New XmlDocument
        doc.LoadXml(xml)
        Return doc.DocumentElement
    End Function

    ''' <summary>
    ''' Counts pixels in r whose red channel is below 128, which on the white background means
    ''' inked; Right and Bottom are exclusive, so Rectangle(20, 9, 60, 3) scans x 20..79 and y
    ''' 9..11, 180 pixels.
    ''' </summary>
    Private Shared Function Inked(ByVal bmp As Bitmap, ByVal r As Rectangle) As Integer
        Dim n As Integer = 0
        For x As Integer = r.Left To r.Right - 1
            For y As Integer = r.Top To r.Bottom - 1
                If bmp.GetPixel(x, y).R < 128 Then n += 1
            Next
        Next
        Return n
    End Function

    <Fact>
    Public Sub ShapesDrawOnABitmapAtAZoom()
        ' TextEditMode is shared state read by CAD_Text.Draw, and the next test shows mode 0 draws
        ' nothing, so it is set to 1 before any text is drawn.
        MDIForm1.TextEditMode = 1
        ' At zoom 1 this line lands on row 10, inside the band checked at y 9..11 from x 20 to 79.
        Dim line As New Basict.J_Line(10, 10, 90, 10)
        Dim poly As New Basict.J_LineS()
        ' At zoom 2 these points become (10,60), (90,60) and (90,90); the check below looks only
        ' at the horizontal run.
        poly.Add(5, 30) : poly.Add(45, 30) : poly.Add(45, 45)
        Dim text As New Basict.CAD_Text("Hi", 20, 0, "DejaVu Sans")
        text.StartLocation = New PointF(100, 130)
        Using bmp As New Bitmap(200, 200)
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                ' The second argument of Draw scales coordinates, which is why the polyline drawn
                ' with 2 shows up at twice its stored position.
                line.Draw(g, 1)
                poly.Draw(g, 2)
                text.Draw(g, 1)
            End Using
            ' Requires more than half of the 60 columns in the band to be dark, so a line missing
            ' its middle still fails.
            Assert.True(Inked(bmp, New Rectangle(20, 9, 60, 3)) > 30)
            Assert.True(Inked(bmp, New Rectangle(10, 59, 80, 3)) > 40)   ' polyline at zoom 2: (10,60)-(90,60)
            Assert.True(Inked(bmp, New Rectangle(80, 90, 60, 40)) > 20)  ' text, flipped above its start point
            ' Rows 150..199 must stay white: the text sits above its start at y 130 and nothing
            ' else reaches that low.
            Assert.Equal(0, Inked(bmp, New Rectangle(0, 150, 200, 50)))
        End Using
    End Sub

    <Fact>
    Public Sub TextEditMode0DrawsNothingAnd2EditsInPlace()
        Dim text As New Basict.CAD_Text("abc", 12, 0, "DejaVu Sans")
        text.StartLocation = New PointF(40, 50)
        Dim host As New Panel()
        Dim box As New TextBox()
        host.Controls.Add(box)
        box.Visible = False
        ' SetControl fills the hidden box inside host with the shape's text, as the next assert
        ' shows.
        text.SetControl(host, Nothing)
        Assert.Equal("abc", box.Text)
        Using bmp As New Bitmap(100, 100)
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                ' Mode 0 leaves the bitmap blank; mode 2 also puts no ink down but shows the box
                ' at StartLocation (40,50), checked after the Using blocks.
                MDIForm1.TextEditMode = 0
                text.Draw(g, 1)
                Assert.Equal(0, Inked(bmp, New Rectangle(0, 0, 100, 100)))
                MDIForm1.TextEditMode = 2
                text.Draw(g, 1)
                ' Put back to 1 because the mode is shared and the drawing test expects text to be
                ' drawn.
                MDIForm1.TextEditMode = 1
            End Using
            Assert.Equal(0, Inked(bmp, New Rectangle(0, 0, 100, 100)))
        End Using
        Assert.True(box.Visible)
        Assert.Equal(New Point(40, 50), box.Location)
        ' Typing into the box changes the shape's Text at once, with no separate commit step.
        box.Text = "abcd"
        Assert.Equal("abcd", text.Text)
        Assert.Null(text.Area)
    End Sub

    <Fact>
    Public Sub LispCommands()
        Dim line As New Basict.J_Line(1.5F, 2, 3, 4)
        line.color = Color.Red
        ' Lisp adds the offsets (10,20) to each point, so (1.5,2) becomes (11.5,22) and (3,4)
        ' becomes (13,24); red is written as 1 in the cecolor test.
        Assert.Equal("(command ""pline"" (11.5 22) (13 24) """")" & vbCrLf &
                     "(if (/= 1 (getvar ""cecolor""))" & vbCrLf &
                     "(command ""chprop"" """" ""C"" ""1"" """")" & vbCrLf & ")" & vbCrLf &
                     "(if (/= ""L1"" """")" & vbCrLf &
                     "(command ""chprop"" """" ""LA"" ""L1"" """")" & vbCrLf & ")" & vbCrLf, line.Lisp(10, 20, "L1"))
        Dim poly As New Basict.J_LineS()
        poly.Add(0, 0) : poly.Add(2, 0)
        ' The expected text pins the two spaces before the closing pair of quotes; with offset
        ' (1,1), (0,0) and (2,0) become (1,1) and (3,1).
        Assert.StartsWith("(command ""pline"" (1 1) (3 1)  """")", poly.Lisp(1, 1))
        poly.color = Color.Blue
        Assert.Contains("(if (/= 4 ", poly.Lisp(1, 1))
        ' The quote and backslash in a"b\c come out escaped as \" and \\, the sixth argument w5 is
        ' written verbatim after the string, and the text's starting colour is written as 3.
        Dim text As New Basict.CAD_Text("a""b\c", 10, 0, "DejaVu Sans", 0, "w5")
        text.StartLocation = New PointF(7, 8)
        Assert.StartsWith("(command ""mtext"" ""a\""b\\c"" w5 '(7 8))" & vbCrLf & "(if (/= 3 ", text.Lisp(0, 0))
        ' A colour built from RGB values, not the named Blue, still maps to 4.
        text.color = Color.FromArgb(0, 0, 255)
        Assert.Contains("(if (/= 4 ", text.Lisp(0, 0))
        ' Without a layer the test compares "" with "", so chprop gets no empty layer name.
        Assert.Contains("(if (/= """" """")", text.Lisp(0, 0))
        Assert.Contains("(if (/= """" """")", line.Lisp(10, 20))
    End Sub

    <Fact>
    Public Sub XmlGivesBackTheSameShape()
        ' The "<" in the text must survive escaping, and the argument that reads back as TextAlign
        ' 2 must round-trip; comparing both XMLstrings checks every written attribute at once.
        Dim text As New Basict.CAD_Text("a<b", 12.5F, 30, "DejaVu Sans", 1, "w", 7)
        text.StartLocation = New PointF(3, 4)
        text.FontBold = True
        ' The cast throws if newFromXML builds a type other than CAD_Text from the element.
        Dim t2 = CType(BaseShape.newFromXML(Node(text.XMLstring)), Basict.CAD_Text)
        Assert.Equal(text.XMLstring, t2.XMLstring)
        Assert.Equal("a<b", t2.Text)
        Assert.Equal(2, CInt(t2.TextAlign))
        Assert.Equal(New PointF(3, 4), t2.StartLocation)

        Dim line As New Basict.J_Line(1, 2, 3, 4)
        Dim l2 = CType(BaseShape.newFromXML(Node(line.XMLstring)), Basict.J_Line)
        Assert.Equal(line.SPoint, l2.SPoint)
        Assert.Equal(line.EPoint, l2.EPoint)

        ' One XLine child gives a one-segment J_LineS, so Single succeeds only if the reread shape
        ' has exactly that segment.
        Dim poly As New Basict.J_LineS(Node("<Lines><XLine StartX=""1"" StartY=""2"" EndX=""3"" EndY=""4"" /></Lines>"))
        Dim p2 = CType(BaseShape.newFromXML(Node(poly.XMLstring)), Basict.J_LineS)
        Assert.Equal(New PointF(3, 4), Assert.Single(p2.LineS).EPoint)
        Dim drawn As New Basict.J_LineS()
        ' The 1.5 checks that a fractional coordinate survives writing and reading, not just whole
        ' numbers.
        drawn.Add(1.5F, 2) : drawn.Add(3, 4) : drawn.Add(5, 6)
        Dim d2 = CType(BaseShape.newFromXML(Node(drawn.XMLstring)), Basict.J_LineS)
        Assert.Equal(drawn.PointArray(), d2.PointArray())
    End Sub

    <Fact>
    Public Sub LineHitTests()
        ' A vertical segment on x = 0 from y 2 to y 20.
        Dim line As New Basict.J_Line(0, 2, 0, 20)
        ' The rectangle's left edge lies on x = 0 and its rows 0..10 overlap 2..20, so touching an
        ' edge counts as a hit.
        Assert.True(line.isIntersect(New RectangleF(0, 0, 10, 10)))
        Assert.True(line.isIntersect(New RectangleF(-1, 5, 2, 2)))
        Assert.False(line.isIntersect(New RectangleF(1, 0, 10, 10)))
        ' Rows 21..31 lie past the segment's end at y 20, so a rectangle beyond the tip misses.
        Assert.False(line.isIntersect(New RectangleF(-5, 21, 10, 10)))
        ' After moving to x = 5, the rectangle x 4..6, y 0..3 overlaps the segment's rows 2..3.
        line.Move(5, 0)
        Assert.True(line.isIntersect(New RectangleF(4, 0, 2, 3)))
    End Sub
End Class
