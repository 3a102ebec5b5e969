''' <summary>
''' One test for each job in JOBS.md, each through a ShapeContainer over a bitmap's Graphics, read
''' back from the target bitmap's pixels; then the error paths those jobs rest on.
''' </summary>
Public Class ShapeContainerTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from an empty container over
    ''' a blank bitmap.
    ''' </summary>
    Private ReadOnly _Target As New Bitmap(100, 100)
    Private ReadOnly _Container As ShapeContainer

    Public Sub New()
        _Container = New ShapeContainer(Graphics.FromImage(_Target), 100, 100, Color.White)
    End Sub

    ''' <summary>
    ''' Compares ARGB values because a pixel read back is never a named Color, so comparing Color
    ''' values directly would fail even on the same shade.
    ''' </summary>
    Private Sub AssertColor(ByVal Expected As Color, ByVal X As Integer, ByVal Y As Integer, Optional ByVal Bmp As Bitmap = Nothing)
        If Bmp Is Nothing Then Bmp = _Target
        Assert.Equal(Expected.ToArgb, Bmp.GetPixel(X, Y).ToArgb)
    End Sub

    ''' <summary>
    ''' Returns a new array on each call: a right angle with legs along x = 5 and y = 40.
    ''' </summary>
    Private Function Points() As Point()
        Return {New Point(5, 5), New Point(5, 40), New Point(40, 40)}
    End Function

#Region "Jobs"

    <Fact>
    Public Sub ComposesShapesInOrderOverTheBackground()
        ' Red is 40 by 40 at (10, 10) and blue is 40 by 40 at (30, 30); (45, 45) lies in both and
        ' reads blue, so later shapes are drawn on top.
        _Container.AddShape(New Rectangle(Pens.Red, Brushes.Red, 40, 40, 10, 10))
        _Container.AddShape(New Rectangle(Pens.Blue, Brushes.Blue, 40, 40, 30, 30))
        AssertColor(Color.Red, 20, 20)
        AssertColor(Color.Blue, 45, 45)
        AssertColor(Color.White, 90, 90)

        ' A bitmap handed in is drawn into directly.
        Dim Own As New Bitmap(50, 50)
        ' Zero width and height are given, yet the green background fills all of Own.
        Dim Other As New ShapeContainer(Graphics.FromImage(New Bitmap(50, 50)), 0, 0, Color.Green, Own)
        Other.AddShape(New Rectangle(Pens.Red, Brushes.Red, 10, 10))
        AssertColor(Color.Red, 5, 5, Own)
        AssertColor(Color.Green, 30, 30, Own)
    End Sub

    <Fact>
    Public Sub DrawsAnEllipse()
        ' The bounding box runs from (20, 30) to (80, 70); (22, 32) is inside the box but outside
        ' the curve.
        _Container.AddShape(New Ellipse(Pens.Blue, Brushes.Blue, 60, 40, 20, 30))
        AssertColor(Color.Blue, 50, 50)
        AssertColor(Color.White, 22, 32)
    End Sub

    <Fact>
    Public Sub DrawsARectangle()
        ' The same box as the ellipse, so (22, 32) is now blue, and (85, 50) and (50, 75) lie just
        ' past the right and bottom edges.
        _Container.AddShape(New Rectangle(Pens.Blue, Brushes.Blue, 60, 40, 20, 30))
        AssertColor(Color.Blue, 22, 32)
        AssertColor(Color.White, 85, 50)
        AssertColor(Color.White, 50, 75)
    End Sub

    <Fact>
    Public Sub DrawsOpenAndFilledLines()
        Dim Thick As New Pen(Color.Black, 3)
        _Container.AddShape(New Lines(Thick, Nothing, Points(), False, 45, 45))
        _Container.AddShape(New Lines(Thick, Brushes.Red, Points(), True, 45, 45, 50, 50))
        ' Open: the segments are drawn, with no closing segment and no filling.
        AssertColor(Color.Black, 5, 20)
        ' (22, 22) lies on the diagonal that closing the shape would add, and (12, 33) lies inside
        ' the area a fill would cover.
        AssertColor(Color.White, 22, 22)
        AssertColor(Color.White, 12, 33)
        ' Filled: closed back to the first point and filled.
        AssertColor(Color.Black, 72, 72)
        AssertColor(Color.Red, 62, 83)
    End Sub

    <Fact>
    Public Sub TransformsRedrawTheShape()
        Dim Bar As New Rectangle(Pens.Blue, Brushes.Blue, 40, 10)
        _Container.AddShape(Bar)
        ' The bar now covers x 30 to 70 and y 45 to 55.
        Bar.Move(30, 45)
        AssertColor(Color.Blue, 50, 50)
        AssertColor(Color.White, 50, 35)
        ' Two turns of 45 degrees about Center make the bar upright.
        Bar.Rotate(45)
        Bar.Rotate(45)
        ' After 90 degrees the bar spans x 45 to 55 and y 30 to 70 about (50, 50).
        AssertColor(Color.Blue, 50, 35)
        AssertColor(Color.White, 35, 50)
        Bar.ResetRotation()
        AssertColor(Color.Blue, 35, 50)
        AssertColor(Color.White, 50, 35)
        ' Scale adds to the factor: 1 + 1 doubles the width.
        Bar.Scale(1, 0)
        ' Doubled from 40 to 80 wide, the bar now reaches (90, 50), which the 40-wide bar ending
        ' at x = 70 left white.
        AssertColor(Color.Blue, 90, 50)
        Bar.ResetScale()
        AssertColor(Color.White, 90, 50)
        AssertColor(Color.Blue, 50, 50)
    End Sub

    <Fact>
    Public Sub AutoFlushOffLeavesTheTargetUntilFlushed()
        Dim Box As New Rectangle(Pens.Blue, Brushes.Blue, 20, 20)
        _Container.AddShape(Box)
        _Container.AutoFlush = False
        Box.Move(50, 50)
        AssertColor(Color.Blue, 10, 10)
        AssertColor(Color.White, 60, 60)
        ' With AutoFlush off, the move is drawn only into the container's own BMP.
        AssertColor(Color.Blue, 60, 60, _Container.BMP)
        _Container.Flush()
        AssertColor(Color.Blue, 60, 60)
        AssertColor(Color.White, 10, 10)
        Box.Move(0, 0)
        AssertColor(Color.White, 10, 10)
        ' Render(True) pushes the redraw to the target even with AutoFlush off.
        _Container.Render(True)
        AssertColor(Color.Blue, 10, 10)
        ' Adding and removing leave the target alone too.
        _Container.AddShape(New Rectangle(Pens.Red, Brushes.Red, 20, 20, 70, 70))
        AssertColor(Color.White, 75, 75)
        _Container.RemoveShape(Box)
        AssertColor(Color.Blue, 10, 10)
    End Sub

    <Fact>
    Public Sub RemovesShapesEachWay()
        Dim Boxes As New List(Of Rectangle)
        For I As Integer = 0 To 3
            ' Four 20 by 20 boxes at x = 0, 25, 50 and 75.
            Boxes.Add(New Rectangle(Pens.Blue, Brushes.Blue, 20, 20, I * 25, 0))
            _Container.AddShape(Boxes(I))
        Next
        _Container.RemoveShape(Boxes(0))
        AssertColor(Color.White, 10, 10)
        AssertColor(Color.Blue, 35, 10)
        ' After Boxes(0) is removed, index 1 holds Boxes(2) at x = 50.
        _Container.RemoveShape(1)
        AssertColor(Color.White, 60, 10)
        AssertColor(Color.Blue, 35, 10)
        ' Disposing a shape removes it from its container, leaving only Boxes(3).
        Boxes(1).Dispose()
        AssertColor(Color.White, 35, 10)
        Assert.Equal(1, _Container.ShapesL.Count)
        _Container.Clear()
        AssertColor(Color.White, 85, 10)
        Assert.Empty(_Container.ShapesL)
    End Sub

    <Fact>
    Public Sub FindsAndDescribesShapes()
        _Container.AddShape(New Ellipse(Pens.Blue, Brushes.Blue, 5, 6, 7, 8))
        _Container.AddShape(New Rectangle(Pens.Blue, Brushes.Blue, 30, 40, 10, 20))
        _Container.AddShape(New Lines(Pens.Blue, Nothing, Points(), False, 1, 2, 3, 4))
        ' Arguments 5, 6, 7, 8 come back as width 5, height 6, X 7, Y 8.
        Assert.Equal("MagicGraphics.Ellipse X = 7 , Y = 8 , Width = 5 , Height = 6.", _Container(0).ToString)
        Assert.Equal("MagicGraphics.Rectangle X = 10 , Y = 20 , Width = 30 , Height = 40.", _Container(1).ToString)
        Assert.Equal("MagicGraphics.Lines X = 3 , Y = 4 , Width = 1 , Height = 2.", _Container(2).ToString)
        ' Index 3 is one past the three shapes.
        Assert.Throws(Of IndexOutOfRangeException)(Function() _Container(3))
    End Sub

    <Fact>
    Public Sub RefusesNegativeSizes()
        Dim E As Exception = Assert.Throws(Of Exception)(Function() New Rectangle(Pens.Blue, Brushes.Blue, -1, 10))
        Assert.Equal("The width you entered is invalid, please try again.", E.Message)
        E = Assert.Throws(Of Exception)(Function() New Ellipse(Pens.Blue, Brushes.Blue, 10, -1))
        Assert.Equal("The height you entered is invalid, please try again.", E.Message)
        ' Zero width is accepted and reads back as 0.
        _Container.AddShape(New Rectangle(Pens.Blue, Brushes.Blue, 0, 0, 50, 50))
        Assert.Equal(0, _Container(0).Width)
    End Sub

    <Fact>
    Public Sub RestyledShapesShowOnTheNextRender()
        Dim Round As New Ellipse(Pens.Blue, Brushes.Blue, 40, 40)
        Dim Box As New Rectangle(Pens.Blue, Brushes.Blue, 40, 40, 50, 0)
        Dim Path As New Lines(New Pen(Color.Blue, 3), Nothing, Points(), False, 45, 45, 0, 50)
        _Container.AddShape(Round)
        _Container.AddShape(Box)
        _Container.AddShape(Path)
        Round.FillingBrush = Brushes.Red
        Box.BorderPen = New Pen(Color.Green, 6)
        Path.Pen = New Pen(Color.Black, 3)
        ' (55, 20) lies within the new 6-pixel border near the box's left edge, (70, 20) is still
        ' blue fill, and (5, 70) is on the path's first leg.
        _Container.Render()
        AssertColor(Color.Red, 20, 20)
        AssertColor(Color.Green, 55, 20)
        AssertColor(Color.Blue, 70, 20)
        AssertColor(Color.Black, 5, 70)
    End Sub

#End Region

#Region "Error paths"

    <Fact>
    Public Sub RefusesAShapeNotInTheContainer()
        Dim E As Exception = Assert.Throws(Of Exception)(Sub() _Container.RemoveShape(New Rectangle(Pens.Blue, Brushes.Blue, 10, 10)))
        Assert.Equal("The given shape wasn't found in this container.", E.Message)
    End Sub

    <Fact>
    Public Sub DisposedShapesThrowAndDoNothing()
        ' Each shape is 10 by 10 at (5, 5).
        Dim Shapes As Shape() = {New Ellipse(Pens.Blue, Brushes.Blue, 10, 10, 5, 5), New Rectangle(Pens.Blue, Brushes.Blue, 10, 10, 5, 5), New Lines(Pens.Blue, Nothing, Points(), False, 10, 10, 5, 5)}
        For Each S As Shape In Shapes
            _Container.AddShape(S)
            S.Dispose()
            Assert.Throws(Of ObjectDisposedException)(Sub() S.Dispose())
            Assert.Throws(Of ObjectDisposedException)(Sub() S.Render())
            ' After disposal, Width reads 0 and Location is empty, while ToString still reports a
            ' width of 10, and the move leaves X and Y at 0.
            Assert.Equal(0, S.Width)
            Assert.Equal(Point.Empty, S.Location)
            S.Move(30, 30)
            Assert.EndsWith("X = 0 , Y = 0 , Width = 10 , Height = 10.", S.ToString)
        Next
        Assert.Empty(_Container.ShapesL)
    End Sub

#End Region

End Class
