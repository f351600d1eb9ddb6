' A Border that clips its content to its own rounded corners.
Public Class ClippingBorder
    Inherits Border

    Protected Overrides Sub OnRenderSizeChanged(ByVal sizeInfo As SizeChangedInfo)
        MyBase.OnRenderSizeChanged(sizeInfo)
        Clip = New RectangleGeometry(New Rect(RenderSize), CornerRadius.TopLeft, CornerRadius.TopLeft)
    End Sub
End Class
