' Keeps an ordered list of shapes and draws them into an off-screen bitmap, then copies that
' bitmap to a target Graphics. Render clears the bitmap, sets a transform for each shape on the
' bitmap's Graphics and lets the shape draw itself, so later shapes paint over earlier ones.
' Adding or removing shapes, and every shape mutation, re-renders without forcing a copy. The
' target is updated by Flush, by Render with Flush true, or by any render while AutoFlush is on.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class ShapeContainer
    Public ShapesL As New List(Of Shape)
    Private _Graphics As Graphics
    Private _TargetGraphics As Graphics
    Private _AutoFlush As Boolean = True
    Private _BackgroundColor As Color
    Public BMP As Bitmap

#Region "Container"

    Public Sub New(ByRef Graphics As Graphics, ByVal Width As Integer, ByVal Height As Integer, ByVal BackgroundColor As Color, Optional ByRef vBMP As Bitmap = Nothing)
        If vBMP Is Nothing Then
            BMP = New Bitmap(Width, Height)
        Else
            ' A supplied bitmap is used directly as the back buffer, and Width and Height are then
            ' ignored.
            BMP = vBMP
        End If
        Me._Graphics = Drawing.Graphics.FromImage(BMP)
        Me._TargetGraphics = Graphics
        Me._BackgroundColor = BackgroundColor
    End Sub

    Default Public ReadOnly Property Shape(ByVal Index As Integer) As Shape
        Get
            ' Negative indexes are not checked here and fall through to the list's own range
            ' check.
            If Index > Me.ShapesL.Count - 1 Then Throw New IndexOutOfRangeException
            Return Me.ShapesL(Index)
        End Get
    End Property

    Public Property AutoFlush() As Boolean
        Get
            Return Me._AutoFlush
        End Get
        Set(ByVal value As Boolean)
            Me._AutoFlush = value
        End Set
    End Property

#End Region

#Region "Render"

    Public ReadOnly Property Graphics() As Graphics
        Get
            Return Me._Graphics
        End Get
    End Property

    Public Sub Render(Optional ByVal Flush As Boolean = True)
        Me._Graphics.Clear(Me._BackgroundColor)
        Me._Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Dim M As Matrix
        For Each Shp As Shape In Me.ShapesL
            ' The matrix calls prepend, so points are scaled first, then rotated about the shape's
            ' Center, then translated by Location; at Location 10,20 with scale 2 and no rotation,
            ' local point 5,5 lands at 20,30.
            M = New Matrix()
            M.Translate(Shp.Location.X, Shp.Location.Y)
            M.RotateAt(Shp.Rotation, Shp.Center)
            M.Scale(Shp.ScaleX, Shp.ScaleY)
            Me.Graphics.Transform = M
            Shp.Render()
            ' Resetting keeps one shape's transform from carrying over into the next shape's
            ' drawing.
            Me.Graphics.ResetTransform()
            M.Dispose()
        Next
        ' With AutoFlush on, every render reaches the target, including the Render(False) calls
        ' made by shapes and by add and remove.
        If Flush = True Or Me.AutoFlush = True Then Me._TargetGraphics.DrawImage(Me.BMP, 0, 0, Me.BMP.Width, Me.BMP.Height)
    End Sub

#End Region

#Region "Draw"

    Public Sub AddShape(ByRef Shp As Shape)
        Me.ShapesL.Add(Shp)
        ' Attaching the container before rendering lets the shape's Render reach the container's
        ' Graphics.
        Shp.SetContainer(Me)
        Me.Render(False)
    End Sub

    Public Sub Flush()
        Me._TargetGraphics.DrawImage(Me.BMP, 0, 0, Me.BMP.Width, Me.BMP.Height)
    End Sub

#End Region

#Region "Erase"

    Public Sub RemoveShape(ByRef Shp As Shape)
        If Me.ShapesL.Contains(Shp) Then
            ' Dispose is called with False so the shape does not call back into RemoveShape; a
            ' shape that is not in this list raises an exception instead.
            Shp.Dispose(False)
            Me.ShapesL.Remove(Shp)
            Me.Render(False)
        Else
            Throw New Exception("The given shape wasn't found in this container.")
        End If
    End Sub

    Public Sub RemoveShape(ByVal Index As Integer)
        Me.ShapesL(Index).Dispose(False)
        ShapesL.RemoveAt(Index)
        Me.Render(False)
    End Sub

    Public Sub Clear()
        For Each Shp As Shape In Me.ShapesL
            ' Each shape is disposed without removal, and the list is emptied afterward, because
            ' removing items inside the loop would break the enumeration.
            Shp.Dispose(False)
        Next
        Me.ShapesL.Clear()
        Me.Render(False)
    End Sub

#End Region

End Class
