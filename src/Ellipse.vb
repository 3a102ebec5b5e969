' Draws a filled, outlined ellipse as a shape managed by a ShapeContainer. Render paints the
' ellipse onto a temporary transparent bitmap and copies it to the origin of the container's
' Graphics. By then the container has set that Graphics' transform from the shape's location,
' rotation and scale. Dispose detaches the shape from its container before marking it disposed.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class Ellipse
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
            If _Disposed Then Throw New ObjectDisposedException("MagicGraphics.Ellipse")
            Return _Brush
        End Get
        Set(ByVal value As Brush)
            If _Disposed Then Throw New ObjectDisposedException("MagicGraphics.Ellipse")
            _Brush = value
        End Set
    End Property

    Public Property BorderPen() As Pen
        Get
            If _Disposed Then Throw New ObjectDisposedException("MagicGraphics.Ellipse")
            Return _Pen
        End Get
        Set(ByVal value As Pen)
            If _Disposed Then Throw New ObjectDisposedException("MagicGraphics.Ellipse")
            _Pen = value
        End Set
    End Property

    Public Overrides Sub Render()
        If _Disposed Then Throw New ObjectDisposedException("MagicGraphics.Ellipse")
        ' The bitmap is enlarged by the pen width so the outline stroke, which straddles the
        ' ellipse edge, is not clipped; for example, Width 100 with a 4-pixel pen gives a
        ' 104-pixel-wide bitmap.
        Dim bmp As New Bitmap(CInt(Me.Width + Me.BorderPen.Width), CInt(Me.Height + Me.BorderPen.Width))
        Dim Gr As Graphics = Graphics.FromImage(bmp)
        Gr.Clear(Color.Transparent)
        Gr.SmoothingMode = SmoothingMode.AntiAlias
        ' With that 4-pixel pen the fill is offset by 2 and spans the full 100, while the outline
        ' below starts at 3 and spans 97.
        Gr.FillEllipse(Me.FillingBrush, Me.BorderPen.Width / 2, Me.BorderPen.Width / 2, Me.Width, Me.Height)
        Gr.DrawEllipse(Me.BorderPen, Me.BorderPen.Width - 1, Me.BorderPen.Width - 1, Me.Width - Me.BorderPen.Width + 1, Me.Height - Me.BorderPen.Width + 1)
        ' Drawing at 0,0 is enough because placement comes entirely from the transform the
        ' container set before calling Render.
        Me.Container.Graphics.DrawImage(bmp, 0, 0)
        bmp.Dispose()
        Gr.Dispose()
    End Sub

    Public Overrides Sub Dispose(Optional ByVal Remove As Boolean = True)
        If Me._Disposed Then Throw New ObjectDisposedException("MagicGraphics.Ellipse")
        ' With Remove true, RemoveShape calls back into Dispose(False), which completes the
        ' disposal; this call then finishes without error because the base Dispose returns early
        ' once the shape is disposed.
        If Remove Then Me.Container.RemoveShape(Me)
        MyBase.Dispose(True)
        _Disposed = True
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("MagicGraphics.Ellipse X = {0} , Y = {1} , Width = {2} , Height = {3}.", Me._Location.X.ToString, Me._Location.Y.ToString, Me._Width.ToString, Me._Height.ToString)
    End Function
End Class
