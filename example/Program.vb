''' <summary>
''' Draws a small scene through MagicGraphics into the PNG file named by the one argument.
''' </summary>
Module Program

    Sub Main(ByVal Args() As String)
        Dim Target As New Bitmap(300, 200)
        ' The container draws onto the Graphics of Target, a 300 by 200 canvas, over a white
        ' background.
        Dim Container As New ShapeContainer(Graphics.FromImage(Target), 300, 200, Color.White)
        Dim Sun As New Ellipse(New Pen(Color.Orange, 4), Brushes.Yellow, 60, 60, 220, 20)
        Dim House As New MagicGraphics.Rectangle(New Pen(Color.Black, 2), Brushes.SkyBlue, 100, 80, 40, 100)
        ' Shapes take width and height before X and Y, so the roof is a filled 121 by 51 triangle
        ' at (30, 50), and its points are offset by that location.
        Dim Roof As New Lines(New Pen(Color.DarkRed, 2), Brushes.Firebrick, {New Point(0, 50), New Point(60, 0), New Point(120, 50)}, True, 121, 51, 30, 50)
        Container.AddShape(Sun)
        Container.AddShape(House)
        Container.AddShape(Roof)
        Sun.Move(200, 10)
        For Each Shp As Shape In Container.ShapesL
            Console.WriteLine(Shp.ToString)
        Next
        ' With no argument, Args(0) throws IndexOutOfRangeException.
        Target.Save(Args(0), ImageFormat.Png)
    End Sub

End Module
