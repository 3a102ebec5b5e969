' Contract the container relies on: sizing, a rotation pivot, a location, accumulated rotation and
' scale, their resets, rendering, and attaching a container.
Imports System.Drawing

Public Interface IShape
    Property Width() As Integer
    Property Height() As Integer
    Property Center() As Point
    ReadOnly Property Location() As Point
    ReadOnly Property Container() As ShapeContainer
    Sub Move(ByVal X As Integer, ByVal Y As Integer)
    Sub Rotate(ByVal Angle As Single)
    Sub Scale(ByVal dx As Single, ByVal dy As Single)
    ReadOnly Property Rotation() As Single
    ReadOnly Property ScaleX() As Single
    ReadOnly Property ScaleY() As Single
    Sub ResetRotation()
    Sub ResetScale()
    Sub Render()
    Sub SetContainer(ByRef Container As ShapeContainer)
    Function ToString() As String
End Interface
