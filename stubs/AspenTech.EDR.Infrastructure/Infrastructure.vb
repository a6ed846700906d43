' Stand-in for the shell's infrastructure assembly: the zoom interface that the shell calls
' on a diagram, and the event arguments that a diagram hands the shell when the user zooms.
Namespace Interfaces
    Public Interface IShellZoomable
        ReadOnly Property SupportsZoom As Boolean
        Sub Zoom(oldValue As Double, newValue As Double)
        Sub ZoomToFit()
        Function GetCurrentZoomFactor() As Double
    End Interface
End Namespace

Namespace Events
    Public Class ShellZoomChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property NewZoomFactor As Double
        Public Sub New(newZoomFactor As Double)
            Me.NewZoomFactor = newZoomFactor
        End Sub
    End Class
End Namespace
