' Stand-in for the drawing assembly's zoomable diagram: a scroll viewer that holds a DrawingBox,
' zooms it with Ctrl + mouse wheel and pans the zoomed picture with its scroll bars.
Public Class ZoomableDiagram
    Inherits ScrollViewer

    Public Event ZoomChangedEvent(oldZoomFactor As Double, newZoomFactor As Double)

    Public ReadOnly Property Drawing_Box As New DrawingBox

    Public Sub New()
        HorizontalScrollBarVisibility = ScrollBarVisibility.Auto
        VerticalScrollBarVisibility = ScrollBarVisibility.Auto
        Content = Drawing_Box
    End Sub

    Protected Overrides Sub OnPreviewMouseWheel(e As MouseWheelEventArgs)
        If Keyboard.Modifiers <> ModifierKeys.Control Then
            MyBase.OnPreviewMouseWheel(e)
            Return
        End If
        With Drawing_Box
            .PreviousZoomFactor = .CurrentZoomFactor
            .CurrentZoomFactor = .CurrentZoomFactor * If(e.Delta > 0, 1.25, 0.8)
            .Zoom(.CurrentZoomFactor, e.GetPosition(Drawing_Box))
            .UpdateHorizontalScrollbarInfo()
            .UpdateVerticalScrollbarInfo()
            RaiseEvent ZoomChangedEvent(.PreviousZoomFactor, .CurrentZoomFactor)
        End With
        e.Handled = True
    End Sub
End Class
