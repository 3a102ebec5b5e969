' Draws a filled, outlined rectangle as a container-managed shape. It renders onto a transparent
' bitmap enlarged by the pen width and copies that to the container's Graphics at the origin.
' Placement, rotation and scale come from the transform the container sets beforehand. Dispose
' removes the shape from its container before marking it disposed.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class Rectangle
    Inherits MagicGraphics.Shape
    Private _Pen As Pen
    Private _Brush As Brush

    Public Sub New(ByVal BorderPen As Pen, ByVal FillingBrush As Brush, ByVal Width As Integer, ByVal Height As Integer, Optional ByVal X As Integer = 0, Optional ByVal Y As Integer = 0)
        MyBase.New(Width, Height, X, Y)
        _Pen = BorderPen
        _Brush = FillingBrush
    End Sub

    Public Property FillingBrush() As Brush
        Get
            If _Disposed Then Throw New ObjectDisposedException("MagicGraphics.Rectangle")
            Return _Brush
        End Get
        Set(ByVal value As Brush)
            If _Disposed Then Throw New ObjectDisposedException("MagicGraphics.Rectangle")
            _Brush = value
        End Set
    End Property

    Public Property BorderPen() As Pen
        Get
            If _Disposed Then Throw New ObjectDisposedException("MagicGraphics.Rectangle")
            Return _Pen
        End Get
        Set(ByVal value As Pen)
            If _Disposed Then Throw New ObjectDisposedException("MagicGraphics.Rectangle")
            _Pen = value
        End Set
    End Property

    Public Overrides Sub Render()
        If _Disposed Then Throw New ObjectDisposedException("MagicGraphics.Rectangle")
        ' Widening the bitmap by the pen width keeps the stroke, which lies half outside the
        ' rectangle edge, from being cut off.
        Dim bmp As New Bitmap(CInt(Me.Width + Me.BorderPen.Width), CInt(Me.Height + Me.BorderPen.Width))
        Dim Gr As Graphics = Graphics.FromImage(bmp)
        Gr.Clear(Color.Transparent)
        Gr.SmoothingMode = SmoothingMode.AntiAlias
        ' The fill is offset by half the pen width; for example, a 6-pixel pen on a 50-wide
        ' rectangle fills from 3 across 50, and the border starts at 5 with width 45.
        Gr.FillRectangle(Me.FillingBrush, Me.BorderPen.Width / 2, Me.BorderPen.Width / 2, Me.Width, Me.Height)
        Gr.DrawRectangle(Me.BorderPen, Me.BorderPen.Width - 1, Me.BorderPen.Width - 1, Me.Width - Me.BorderPen.Width + 1, Me.Height - Me.BorderPen.Width + 1)
        Me.Container.Graphics.DrawImage(bmp, 0, 0)
        bmp.Dispose()
        Gr.Dispose()
    End Sub

    Public Overrides Sub Dispose(Optional ByVal Remove As Boolean = True)
        If Me._Disposed Then Throw New ObjectDisposedException("MagicGraphics.Rectangle")
        ' Remove true goes through RemoveShape, which calls Dispose(False) to finish the disposal
        ' before this call continues.
        If Remove Then Me.Container.RemoveShape(Me)
        MyBase.Dispose(True)
        _Disposed = True
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("MagicGraphics.Rectangle X = {0} , Y = {1} , Width = {2} , Height = {3}.", Me._Location.X.ToString, Me._Location.Y.ToString, Me._Width.ToString, Me._Height.ToString)
    End Function
End Class
