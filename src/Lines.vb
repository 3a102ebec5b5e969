' Draws a polyline, or a filled closed polygon, from a point array as a container-managed shape.
' The bitmap is exactly Width by Height, so the points are in shape-local coordinates and anything
' outside that box is clipped. As with the other shapes, the container sets the transform before
' Render, and the bitmap is copied at the origin.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class Lines
    Inherits MagicGraphics.Shape
    Private _Pen As Pen
    Private _Brush As Brush
    ''' <summary>
    ''' The array is stored as given rather than copied, so later changes to the caller's array
    ''' appear on the next render.
    ''' </summary>
    Private _Points() As Point
    ''' <summary>
    ''' Chooses between an open polyline and a filled, closed outline in Render.
    ''' </summary>
    Private _Fill As Boolean

    Public Sub New(ByVal Pen As Pen, ByVal FillingBrush As Brush, ByVal Points() As Point, ByVal Fill As Boolean, ByVal Width As Integer, ByVal Height As Integer, Optional ByVal X As Integer = 0, Optional ByVal Y As Integer = 0)
        MyBase.New(Width, Height, X, Y)
        _Pen = Pen
        _Brush = FillingBrush
        _Points = Points
        _Fill = Fill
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

    Public Property Pen() As Pen
        Get
            If _Disposed Then Throw New ObjectDisposedException("MagicGraphics.Lines")
            Return _Pen
        End Get
        Set(ByVal value As Pen)
            If _Disposed Then Throw New ObjectDisposedException("MagicGraphics.Lines")
            _Pen = value
        End Set
    End Property

    Public Overrides Sub Render()
        If _Disposed Then Throw New ObjectDisposedException("MagicGraphics.Lines")
        Dim bmp As New Bitmap(Me.Width, Me.Height)
        Dim Gr As Graphics = Graphics.FromImage(bmp)
        Gr.Clear(Color.Transparent)
        Gr.SmoothingMode = SmoothingMode.AntiAlias
        If _Fill Then
            Dim GP As New Drawing2D.GraphicsPath
            ' The points form a single figure; FillPath closes it implicitly for the fill.
            GP.AddLines(Me._Points)
            Gr.FillPath(Me.FillingBrush, GP)
            ' Closing the figure before DrawPath adds the edge from the last point back to the
            ' first, so the border matches the filled area.
            GP.CloseAllFigures()
            Gr.DrawPath(Me.Pen, GP)
            GP.Dispose()
        Else
            ' Unfilled, the points are joined in order with no closing segment back to the first
            ' point.
            Gr.DrawLines(Me.Pen, Me._Points)
        End If

        Me.Container.Graphics.DrawImage(bmp, 0, 0)
        bmp.Dispose()
        Gr.Dispose()
    End Sub

    Public Overrides Sub Dispose(Optional ByVal Remove As Boolean = True)
        If Me._Disposed Then
            Throw New ObjectDisposedException("MagicGraphics.Lines")
        End If
        If Remove Then
            ' RemoveShape calls back into Dispose(False), which finishes the disposal; the base
            ' Dispose then returns early here.
            Me.Container.RemoveShape(Me)
        End If
        MyBase.Dispose(True)
        Me._Disposed = True
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("MagicGraphics.Lines X = {0} , Y = {1} , Width = {2} , Height = {3}.", Me._Location.X.ToString, Me._Location.Y.ToString, Me._Width.ToString, Me._Height.ToString)
    End Function

End Class
