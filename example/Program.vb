' The example: a window that shows the control drawing a small two-stream plate exchanger.
' A right click saves the picture as exchanger.png and exchanger.dxf.
Module Program
    Private WithEvents Diagram As ApleExchangerDiagram

    <STAThread>
    Sub Main()
        Diagram = New ApleExchangerDiagram
        With Diagram
            .Title = "Example plate exchanger"
            .NumberOfChannels(1) = 10
            .NumberOfChannels(2) = 10
            .NumberOfPasses(1) = 1
            .NumberOfPasses(2) = 1
            .NumberOfExchangers = 1
            'Stream 1 in at the top left, out at the bottom left; stream 2 in at the bottom right, out at the top right
            .InletNozzle(1) = 1
            .OutletNozzle(1) = 4
            .InletNozzle(2) = 3
            .OutletNozzle(2) = 2
            .InletTemperature(1) = "90.0 C"
            .OutletTemperature(1) = "45.0 C"
            .InletTemperature(2) = "20.0 C"
            .OutletTemperature(2) = "60.0 C"
            'Lengths in metres
            .CompressedPlatePitch = 0.003
            .PortDiameter = 0.1
            .HorizontalPortCentreDistance = 0.25
            .VerticalPortCentreDistance = 0.8
            .PlateWidth = 0.36
            .PlateThickness = 0.0006
            .ChevronAngle = 30
            .SurfaceArea = "10.2 m2"
            .PlateArea = "0.51 m2"
            .Material = "Stainless Steel"
        End With
        Call New Application().Run(New Window With {.Title = "Exchanger diagram", .Content = Diagram, .Width = 800, .Height = 800})
    End Sub

    Private Sub Diagram_ConvertLength(ByVal Sender As Object, ByVal e As ApleExchangerDiagram.ConvertLengthEventArgs) Handles Diagram.ConvertLength
        e.sValue = String.Format("{0:F1} mm", 1000 * e.Length)
    End Sub

    Private Sub Diagram_MouseClick(ByVal Sender As Object, ByVal e As ApleExchangerDiagram.MouseClickEventArgs) Handles Diagram.MouseClick
        Diagram.SavePictureAs(ApleExchangerDiagram.eDrawingType.dtPNG, "exchanger.png")
        Diagram.SavePictureAs(ApleExchangerDiagram.eDrawingType.dtDXF, "exchanger.dxf")
    End Sub
End Module
