' Base class for the geometry and transform state every drawable shape shares: size, rotation
' pivot, location, rotation angle and per-axis scale. Derived classes supply only Render and
' ToString. The container reads Location, Center, Rotation and ScaleX/Y to build the transform it
' applies before calling Render. Each mutating method re-renders its container without forcing a
' flush, so SetContainer must have run, via ShapeContainer.AddShape, before Move, Rotate, Scale or
' the resets. Once disposed, the geometry getters return zero values and the setters and methods
' do nothing.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Public MustInherit Class Shape
    Implements MagicGraphics.IShape

    Friend _Width As Integer
    Friend _Height As Integer
    Friend _Center As Point
    Friend _Rotation As Single
    Friend _Location As Point
    Friend _Container As ShapeContainer
    Friend _ScaleX As Single
    Friend _ScaleY As Single
    Friend _Disposed As Boolean
    ''' <summary>
    ''' Passed as the inner exception of the width and height validation errors.
    ''' </summary>
    Public InvalidValue As Exception

#Region "Base"

    Public Sub New(ByVal Width As Integer, ByVal Height As Integer, Optional ByVal X As Integer = 0, Optional ByVal Y As Integer = 0)
        ' Assigning through the properties applies the negative-size check, so a negative Width or
        ' Height throws from the constructor.
        Me.Width = Width
        Me.Height = Height
        Me._Location = New Point(X, Y)
        ' The default pivot is the middle of the shape box; the halves are rounded to the nearest
        ' even integer on conversion, so a 5 by 7 shape gets center 2,4.
        Me.Center = New Point(Me.Width / 2, Me.Height / 2)
        Me._ScaleX = 1
        Me._ScaleY = 1
    End Sub

    Public MustOverride Sub Render() Implements MagicGraphics.IShape.Render

    Public MustOverride Overrides Function ToString() As String Implements MagicGraphics.IShape.ToString
#End Region

#Region "Shape Properties"

    Public Property Width() As Integer Implements MagicGraphics.IShape.Width
        Get
            ' Nothing becomes 0 for an Integer, so a disposed shape reports zero size instead of
            ' failing.
            If _Disposed Then Return Nothing
            Return _Width
        End Get
        Set(ByVal value As Integer)
            If _Disposed Then Return
            ' Zero is accepted; only negative values are rejected.
            If value < 0 Then Throw New Exception("The width you entered is invalid, please try again.", InvalidValue) Else _Width = value
        End Set
    End Property

    Public Property Height() As Integer Implements MagicGraphics.IShape.Height
        Get
            If _Disposed Then Return Nothing
            Return _Height
        End Get
        Set(ByVal value As Integer)
            If _Disposed Then Return
            If value < 0 Then Throw New Exception("The height you entered is invalid, please try again.", InvalidValue) Else _Height = value
        End Set
    End Property

    Public Property Center() As Point Implements MagicGraphics.IShape.Center
        Get
            If _Disposed Then Return Nothing
            Return _Center
        End Get
        Set(ByVal value As Point)
            If _Disposed Then Return
            ' Center is in shape-local coordinates; it is the pivot passed to RotateAt, not the
            ' shape's position on the canvas.
            _Center.X = value.X
            _Center.Y = value.Y
        End Set
    End Property

    Public ReadOnly Property Location() As Point Implements MagicGraphics.IShape.Location
        Get
            If _Disposed Then Return Nothing
            Return _Location
        End Get
    End Property

    Public ReadOnly Property Container() As ShapeContainer Implements MagicGraphics.IShape.Container
        Get
            If _Disposed Then Throw New ObjectDisposedException("MagicGraphics.Ellipse")
            Return _Container
        End Get
    End Property

#End Region

#Region "Methods"

    Public Sub Move(ByVal X As Integer, ByVal Y As Integer) Implements MagicGraphics.IShape.Move
        If _Disposed Then Return
        ' Sets an absolute position rather than an offset; the container applies it as the
        ' translation.
        _Location.X = X
        _Location.Y = Y
        ' Redraws the back buffer only; the result reaches the target when the container's
        ' AutoFlush is on.
        _Container.Render(False)
    End Sub

    Public Sub Rotate(ByVal Angle As Single) Implements MagicGraphics.IShape.Rotate
        If _Disposed Then Return
        ' Angles accumulate in degrees, so two calls of Rotate(30) give 60.
        _Rotation += Angle
        _Container.Render(False)
    End Sub

    Public Sub Scale(ByVal dx As Single, ByVal dy As Single) Implements MagicGraphics.IShape.Scale
        If _Disposed Then Return
        ' Scaling is additive, not multiplicative: from the initial 1, Scale(0.5, -0.25) gives 1.5
        ' and 0.75.
        _ScaleX += dx
        _ScaleY += dy
        _Container.Render(False)
    End Sub

    Public ReadOnly Property Rotation() As Single Implements MagicGraphics.IShape.Rotation
        Get
            If _Disposed Then Return Nothing
            Return _Rotation
        End Get
    End Property

    Public ReadOnly Property ScaleX() As Single Implements MagicGraphics.IShape.ScaleX
        Get
            If _Disposed Then Return Nothing
            Return _ScaleX
        End Get
    End Property

    Public ReadOnly Property ScaleY() As Single Implements MagicGraphics.IShape.ScaleY
        Get
            If _Disposed Then Return Nothing
            Return _ScaleY
        End Get
    End Property

    Public Sub ResetRotation() Implements MagicGraphics.IShape.ResetRotation
        If _Disposed Then Return
        _Rotation = 0
        _Container.Render(False)
    End Sub

    Public Sub ResetScale() Implements MagicGraphics.IShape.ResetScale
        If _Disposed Then Return
        _ScaleX = 1
        _ScaleY = 1
        _Container.Render(False)
    End Sub
#End Region

#Region "Container"

    Public Overridable Sub Dispose(Optional ByVal Remove As Boolean = True)
        If Me._Disposed Then Return
        ' Location and Center become 0,0. The derived overrides throw on a second Dispose, while
        ' this base version simply returns.
        Me._Location = Nothing
        Me._Center = Nothing
        Me._Disposed = True
    End Sub

    Public Sub SetContainer(ByRef Container As ShapeContainer) Implements MagicGraphics.IShape.SetContainer
        ' Only stores the reference; adding the shape to the container's list is done by AddShape.
        Me._Container = Container
    End Sub

#End Region

End Class
