' Draws a plate heat exchanger from an ApleExchangerDiagram onto an EDRDraw surface. It draws
' either a single plate (ports, gasket, chevrons and dimensions) or a side view of the frame
' (plate pack, four nozzles, stream arrows and a text block). DrawExchangerDiagram is the one
' public entry. It lays out all geometry in millimetres and sets the logical rectangle, either by
' scaling the screen surface or by opening a DXF file. It then selects the diagram pen, creates
' Font50 and hands off to DrawPlate, or to DrawFrame and DrawNozzle. Font50 and the fTop, fLeft
' and fSize fields are module state written during that call, and the text-writing helpers only
' select Font50, so they depend on that order. DrawArrow is the shared primitive for dimension and
' flow arrows, and DrawFlowDirectionArrow adds the temperature and stream labels to a flow arrow.
Option Strict Off
Option Explicit On
Imports AspenTech.EDR.Infrastructure
Module DrawExchanger
    ''' <summary>
    ''' Font handle created by each DrawExchangerDiagram call with a height of 0.8 Spacing;
    ''' DrawPlate, DrawFrame, DrawNozzle and the text block only select it.
    ''' </summary>
    Private Font50 As Integer
    Private Font20 As Integer
    Private Font40 As Integer
    Private Font6 As Integer
    ''' <summary>
    ''' Pen handle created afresh by each DrawPlate call for the gasket lines, after which
    ''' Diagram.NewPen is selected again.
    ''' </summary>
    Private BoldPen As Integer
    'Text alignment constants
    Private Const TA_CENTER As Short = 6
    Private Const TA_BOTTOM As Short = 8
    Private Const TA_LEFT As Short = 0
    Private Const TA_TOP As Short = 0
    Private Const TA_RIGHT As Short = 2
    ''' <summary>
    ''' Logical rectangle of the last drawing: fLeft and fTop are its upper-left corner and fSize is
    ''' its width, all computed by DrawExchangerDiagram and copied to its Left, Top and XSize
    ''' outputs.
    ''' </summary>
    Private fTop As Single
    Private fLeft As Single
    Private fSize As Single
    Private Const G_UNITS_AREA As Short = 1
    Private Const G_UNITS_LENGTH1 As Short = 10
    Private Const G_UNITS_TEMP As Short = 16
    ''' <summary>
    ''' Formats a length through the diagram's own unit conversion; it is used only for the
    ''' plate-thickness line of the text block.
    ''' </summary>
    Private Function WriteLength(ByRef Diagram As ApleExchangerDiagram, ByRef fValuein As Single, ByRef iUnitsOut As Short) As String
        WriteLength = Diagram.ConvertLengthToText(fValuein, iUnitsOut)
    End Function
    ''' <summary>
    ''' Draws one plate in the box x(1)..x(2) by y(1)..y(2), with y up and element 0 unused, plus
    ''' three dimension callouts. Ports sit GasketLineOffset in from each corner, and
    ''' GasketLineOffset minus GasketRadius equals FramePortOffset, so the straight gasket lines
    ''' meet the gasket arcs. Font50 must already exist, and the routine leaves Diagram.NewPen and
    ''' Font50 selected.
    ''' </summary>
    Private Sub DrawPlate(ByRef Drawing As ATVDrawUtils.EDRDraw, ByRef Diagram As ApleExchangerDiagram, ByRef x() As Single, ByRef y() As Single, ByRef Spacing As Single, ByRef GasketToEdgeOfPlate As Single, ByRef GasketThickness As Short, ByRef GasketRadius As Single)
        Dim InterX As Single
        Dim XX(2) As Single
        Dim YY(2) As Single
        Dim ToInterX As Single
        Dim ToInterY As Single
        Dim FromInterX As Single
        Dim FromInterY As Single
        Dim PortRadius As Single
        Dim i As Short
        Dim IncTemp As Single
        Dim YStart As Single
        Dim GasketLineOffset As Single
        ' PortRadius receives the port diameter in the diagram's units, so 500 times it is the
        ' port radius in the same millimetres as PDiameter = 1000 * PortDiameter in
        ' DrawExchangerDiagram.
        PortRadius = Diagram.PortDiameter
        With Drawing
            'draw an inner rectangle representing the plate infill.
            .DrawLine((x(1) + 500 * PortRadius), y(1), (x(2) - 500 * PortRadius), y(1))
            .DrawLine(x(2), (y(1) + 500 * PortRadius), x(2), (y(2) - 500 * PortRadius))
            .DrawLine((x(1) + 500 * PortRadius), y(2), (x(2) - 500 * PortRadius), y(2))
            .DrawLine(x(1), (y(1) + 500 * PortRadius), x(1), (y(2) - 500 * PortRadius))

            'round the corners of the plate infill
            .DrawEllipse(0S, 500 * PortRadius, 500 * PortRadius, 180.0!, 270.0!, x(1) + 500 * PortRadius, y(1) + 500 * PortRadius)
            .DrawEllipse(0S, 500 * PortRadius, 500 * PortRadius, 270.0!, 360.0!, x(2) - 500 * PortRadius, y(1) + 500 * PortRadius)
            .DrawEllipse(0S, 500 * PortRadius, 500 * PortRadius, 0.0!, 90.0!, x(2) - 500 * PortRadius, y(2) - 500 * PortRadius)
            .DrawEllipse(0S, 500 * PortRadius, 500 * PortRadius, 90.0!, 180.0!, x(1) + 500 * PortRadius, y(2) - 500 * PortRadius)

            'draw the two rectangles at the ends of the plate denoting the nozzle locations
            InterX = (x(2) - x(1)) / 2 + x(1)
            .DrawBox(InterX - 250 * PortRadius, y(2) - 500 * PortRadius, InterX + 250 * PortRadius, y(2) + 500 * PortRadius)
            .DrawBox(InterX - 250 * PortRadius, y(1) - 500 * PortRadius, InterX + 250 * PortRadius, y(1) + 500 * PortRadius)

            'Plot the plate ports
            GasketLineOffset = GasketToEdgeOfPlate + 0.5 * GasketThickness + GasketRadius
            .DrawEllipse(0S, 500 * PortRadius, 500 * PortRadius, 0.0!, 360.0!, x(1) + GasketLineOffset, y(1) + GasketLineOffset)
            .DrawEllipse(0S, 500 * PortRadius, 500 * PortRadius, 0.0!, 360.0!, x(1) + GasketLineOffset, y(2) - GasketLineOffset)
            .DrawEllipse(0S, 500 * PortRadius, 500 * PortRadius, 0.0!, 360.0!, x(2) - GasketLineOffset, y(1) + GasketLineOffset)
            .DrawEllipse(0S, 500 * PortRadius, 500 * PortRadius, 0.0!, 360.0!, x(2) - GasketLineOffset, y(2) - GasketLineOffset)

            'Plot the chevron lines on the outer rectangle if the chevron angle is greater than 0.0001 degrees
            If Diagram.ChevronAngle > 0.0001 Then
                IncTemp = (y(2) - y(1)) / 20
                YStart = 2 * (y(2) - y(1)) / 3 + y(1)
                For i = 0 To 4
                    ToInterY = YStart - (i - 2) * IncTemp
                    ToInterX = InterX
                    FromInterX = x(1) + 500 * PortRadius
                    FromInterY = ToInterY - Math.Abs(ToInterX - FromInterX) * Math.Tan((Diagram.ChevronAngle * 3.14159265) / 180)
                    ' A pair is drawn only if its low end stays above the top of the lower ports,
                    ' so steeper angles drop more pairs.
                    If (FromInterY > y(1) + GasketLineOffset + 500 * PortRadius) Then
                        .DrawLine(ToInterX, ToInterY, FromInterX, FromInterY)
                        FromInterX = x(2) - 500 * PortRadius
                        .DrawLine(ToInterX, ToInterY, FromInterX, FromInterY)
                    End If
                Next i
            End If
            ' Pen width is GasketThickness/8000 of the drawing surface's ActualHeight.
            BoldPen = .PenCreate(0S, (GasketThickness / 8000) * .Draw.ActualHeight, RGB(0, 0, 0))
            .ObjectSelect(BoldPen)
            'Draw the gasket lines
            Dim FramePortOffset As Single
            ' Centre of the gasket band from each side edge; it is the outermost point of each
            ' gasket arc, so the vertical lines between port-centre heights join the arcs.
            FramePortOffset = GasketToEdgeOfPlate + 0.5 * GasketThickness
            .DrawLine(x(1) + FramePortOffset, (y(1) + GasketLineOffset), x(1) + FramePortOffset, (y(2) - GasketLineOffset))
            .DrawLine(x(2) - FramePortOffset, y(1) + GasketLineOffset, x(2) - FramePortOffset, y(2) - GasketLineOffset)
            ' Each arc wraps the outer side of its port and ends on a 45 degree diagonal facing
            ' the plate's middle: 45-180 top-left, 180-315 bottom-left, 0-135 top-right, 225-360
            ' bottom-right.
            .DrawEllipse(0, GasketRadius, GasketRadius, 45.0#, 180.0#, x(1) + GasketLineOffset, y(2) - GasketLineOffset)
            .DrawEllipse(0, GasketRadius, GasketRadius, 180.0#, 315.0#, x(1) + GasketLineOffset, y(1) + GasketLineOffset)
            .DrawEllipse(0, GasketRadius, GasketRadius, 0.0#, 135.0#, x(2) - GasketLineOffset, y(2) - GasketLineOffset)
            .DrawEllipse(0, GasketRadius, GasketRadius, 225.0#, 360.0#, x(2) - GasketLineOffset, y(1) + GasketLineOffset)

            'Draw the gasket connection lines
            FromInterX = x(1) + GasketLineOffset + GasketRadius * Math.Cos(3.14159265 / 4)
            FromInterY = y(2) - GasketLineOffset + GasketRadius * Math.Sin(3.14159265 / 4)
            ToInterX = x(2) - FramePortOffset
            ToInterY = FromInterY - (ToInterX - FromInterX) * Math.Tan(3.14159265 / 4)
            .DrawLine(FromInterX, FromInterY, ToInterX, ToInterY)
            FromInterX = x(1) + GasketLineOffset + GasketRadius * Math.Cos(3.14159265 / 4)
            FromInterY = y(1) + GasketLineOffset - GasketRadius * Math.Sin(3.14159265 / 4)
            ToInterX = x(2) - FramePortOffset
            ToInterY = FromInterY + (ToInterX - FromInterX) * Math.Tan(3.14159265 / 4)
            .DrawLine(FromInterX, FromInterY, ToInterX, ToInterY)
            FromInterX = x(2) - GasketLineOffset - GasketRadius * Math.Cos(3.14159265 / 4)
            FromInterY = y(2) - GasketLineOffset + GasketRadius * Math.Sin(3.14159265 / 4)
            ToInterX = InterX
            ToInterY = FromInterY - (FromInterX - ToInterX) * Math.Tan(3.14159265 / 4)
            .DrawLine(FromInterX, FromInterY, ToInterX, ToInterY)
            FromInterX = x(2) - GasketLineOffset - GasketRadius * Math.Cos(3.14159265 / 4)
            FromInterY = y(1) + GasketLineOffset - GasketRadius * Math.Sin(3.14159265 / 4)
            ToInterX = InterX
            ToInterY = FromInterY + (FromInterX - ToInterX) * Math.Tan(3.14159265 / 4)
            .DrawLine(FromInterX, FromInterY, ToInterX, ToInterY)

            ' Return to the diagram's normal pen after the bold gasket, with Font50 for the
            ' dimension text.
            .ObjectSelect(Diagram.NewPen)
            .ObjectSelect(Font50)

            'Draw the Horizontal Port Center rectangle
            XX(1) = x(1) + GasketLineOffset
            XX(2) = x(2) - GasketLineOffset
            YY(1) = y(2) + 1.5 * Spacing
            YY(2) = YY(1)
            DrawArrow(Drawing, XX, YY, "both", 0.25 * Spacing, 0.25 * Spacing)
            ' OutputUnits 2 gives inches, metres times 39.37007874015748 to three decimals, so
            ' 0.25 prints as 9.843 in; any other value gives millimetres to one decimal, 250.0 mm.
            If Diagram.OutputUnits <> 2 Then
                .WriteTextAlign(TA_CENTER, TA_BOTTOM, InterX, y(2) + (2 * Spacing), InterX, y(2) + (2 * Spacing),
                String.Format("{0:F1} mm", (1000 * Diagram.HorizontalPortCentreDistance)))
            Else
                .WriteTextAlign(TA_CENTER, TA_BOTTOM, InterX, y(2) + (2 * Spacing), InterX, y(2) + (2 * Spacing),
            String.Format("{0:F3} in", 39.37007874015748 * Diagram.HorizontalPortCentreDistance))
            End If
            .WriteTextAlign(TA_CENTER, TA_BOTTOM, InterX, y(2) + (3 * Spacing), InterX, y(2) + (3 * Spacing), "Port Centres")
            .WriteTextAlign(TA_CENTER, TA_BOTTOM, InterX, y(2) + (4 * Spacing), InterX, y(2) + (4 * Spacing), "Horizontal")

            '                   Draw the Vertical Port Center rectangle
            XX(1) = x(2) + Spacing
            XX(2) = XX(1)
            YY(1) = y(1) + GasketLineOffset
            YY(2) = y(2) - GasketLineOffset
            DrawArrow(Drawing, XX, YY, "vertical", 0.25 * Spacing, 0.25 * Spacing)
            .WriteTextAlign(TA_CENTER, TA_BOTTOM, x(2) + (4 * Spacing), y(2) - y(1) + Spacing, x(2) + (4 * Spacing), y(2) - y(1) + Spacing, "Vertical")
            .WriteTextAlign(TA_CENTER, TA_BOTTOM, x(2) + (4 * Spacing), y(2) - y(1), x(2) + (4 * Spacing), y(2) - y(1), "Port")
            .WriteTextAlign(TA_CENTER, TA_BOTTOM, x(2) + (4 * Spacing), y(2) - y(1) - Spacing, x(2) + (4 * Spacing), y(2) - y(1) - Spacing, "Centres")
            If Diagram.OutputUnits <> 2 Then
                .WriteTextAlign(TA_CENTER, TA_BOTTOM, x(2) + (4 * Spacing), y(2) - y(1) - (2 * Spacing), x(2) + (4 * Spacing), y(2) - y(1) - (2 * Spacing), String.Format("{0:F1} mm", (1000 * Diagram.VerticalPortCentreDistance)))
            Else
                .WriteTextAlign(TA_CENTER, TA_BOTTOM, x(2) + (4 * Spacing), y(2) - y(1) - (2 * Spacing), x(2) + (4 * Spacing), y(2) - y(1) - (2 * Spacing), String.Format("{0:F3} in", (39.37007874015748 * Diagram.VerticalPortCentreDistance)))
            End If

            'Draw the Plate width rectangle
            XX(1) = x(1) + GasketToEdgeOfPlate + GasketThickness
            XX(2) = x(2) - GasketToEdgeOfPlate - GasketThickness
            YY(1) = y(1) - 1.5 * Spacing
            YY(2) = YY(1)
            DrawArrow(Drawing, XX, YY, "both", 0.25 * Spacing, 0.25 * Spacing)
            If Diagram.OutputUnits <> 2 Then
                .WriteTextAlign(TA_CENTER, TA_TOP, InterX, y(1) - 2 * Spacing, InterX, y(1) - 2 * Spacing, String.Format("{0:F1} mm", (1000 * Diagram.PlateWidth)))
            Else
                .WriteTextAlign(TA_CENTER, TA_TOP, InterX, y(1) - 2 * Spacing, InterX, y(1) - 2 * Spacing, String.Format("{0:F3} in", (39.37007874015748 * Diagram.PlateWidth)))
            End If
            .WriteTextAlign(TA_CENTER, TA_TOP, InterX, y(1) - 3 * Spacing, InterX, y(1) - 3 * Spacing, "Plate Flow Width")
        End With
    End Sub

    ''' <summary>
    ''' Draws the shaft from point 1 to point 2, then barbs XInc along and YInc across. left and
    ''' both put a head at point 1 pointing toward smaller x, and right and both put one at point 2
    ''' pointing toward larger x. vertical puts a downward head at point 1 and an upward one at
    ''' point 2 (y up), so with x(1) &lt; x(2) or y(1) &lt; y(2) the heads point outward. The type
    ''' is compared case-insensitively, and any other word draws the shaft alone.
    ''' </summary>
    Private Sub DrawArrow(ByRef Drawing As ATVDrawUtils.EDRDraw, ByRef x() As Single, ByRef y() As Single, ByRef ArrowType As String, ByRef XInc As Single, ByRef YInc As Single)
        'draws a flow direction arrow.
        Drawing.DrawLine(x(1), y(1), x(2), y(2))
        If LCase(ArrowType) = "left" Or LCase(ArrowType) = "both" Then
            Drawing.DrawLine(x(1), y(1), x(1) + XInc, y(1) + YInc)
            Drawing.DrawLine(x(1), y(1), x(1) + XInc, y(1) - YInc)
        End If
        If LCase(ArrowType) = "right" Or LCase(ArrowType) = "both" Then
            Drawing.DrawLine(x(2), y(2), x(2) - XInc, y(2) + YInc)
            Drawing.DrawLine(x(2), y(2), x(2) - XInc, y(2) - YInc)
        End If
        If LCase(ArrowType) = "vertical" Then
            Drawing.DrawLine(x(1), y(1), x(1) - XInc, y(1) + YInc)
            Drawing.DrawLine(x(1), y(1), x(1) + XInc, y(1) + YInc)
            Drawing.DrawLine(x(2), y(2), x(2) - XInc, y(2) - YInc)
            Drawing.DrawLine(x(2), y(2), x(2) + XInc, y(2) - YInc)
        End If
    End Sub

    ''' <summary>
    ''' Draws one nozzle's pipe box (xx and YY entries 1 and 2) and flange box (entries 3 and 4). It
    ''' then draws an arrow with labels for each stream whose inlet or outlet is this nozzle, using
    ''' the arrow end points x and y from the caller's loop.
    ''' </summary>
    Private Sub DrawNozzle(ByRef Drawing As ATVDrawUtils.EDRDraw, ByRef Diagram As ApleExchangerDiagram, ByRef NozzleNumber As Short, ByRef Spacing As Single, ByRef xx() As Single, ByRef YY() As Single, ByRef x() As Single, ByRef y() As Single)
        'Draws the nozzle.
        Dim ArrowType As String
        Dim NewY(4) As Single

        With Drawing
            .DrawBox(xx(1), YY(1), xx(2), YY(2))
            .DrawBox(xx(3), YY(3), xx(4), YY(4))
            .ObjectSelect(Font50)

            ' Nozzles 2 and 3 are on the right, so a left head, at the arrow end nearest the
            ' flange, shows flow into the exchanger; nozzles 1 and 4 get a right head for the same
            ' reason.
            If NozzleNumber = 2 Or NozzleNumber = 3 Then ArrowType = "left" Else ArrowType = "right"
            If Diagram.InletNozzle(1) = NozzleNumber Then
                DrawFlowDirectionArrow(Drawing, NozzleNumber, x, y, 0.25 * Spacing, 0.25 * Spacing, ArrowType, "Stream 1", Diagram.InletTemperature(1), Spacing, Diagram.OutputUnits)   'inlet temp
            End If
            If Diagram.InletNozzle(2) = NozzleNumber Then
                NewY(CONNECTION_EDGE_START) = y(NOZZLE_TYPE_INLET)
                NewY(CONNECTION_EDGE_END) = NewY(CONNECTION_EDGE_START)
                DrawFlowDirectionArrow(Drawing, NozzleNumber, x, NewY, 0.25 * Spacing, 0.25 * Spacing, ArrowType, "Stream 2", Diagram.InletTemperature(2), Spacing, Diagram.OutputUnits)
            End If

            ' Outlet arrows point away from the exchanger, the reverse of the inlet choice.
            If NozzleNumber = 2 Or NozzleNumber = 3 Then ArrowType = "right" Else ArrowType = "left"

            NewY(CONNECTION_EDGE_START) = y(NOZZLE_TYPE_OUTLET)
            NewY(CONNECTION_EDGE_END) = NewY(CONNECTION_EDGE_START)

            If Diagram.OutletNozzle(1) = NozzleNumber Then
                DrawFlowDirectionArrow(Drawing, NozzleNumber, x, NewY, 0.25 * Spacing, 0.25 * Spacing, ArrowType, "Stream 1", Diagram.OutletTemperature(1), Spacing, Diagram.OutputUnits)
            End If

            If Diagram.OutletNozzle(2) = NozzleNumber Then
                NewY(CONNECTION_EDGE_START) = y(NOZZLE_TYPE_INLET)
                NewY(CONNECTION_EDGE_END) = NewY(CONNECTION_EDGE_START)
                DrawFlowDirectionArrow(Drawing, NozzleNumber, x, NewY, 0.25 * Spacing, 0.25 * Spacing, ArrowType, "Stream 2", Diagram.OutletTemperature(2), Spacing, Diagram.OutputUnits)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Draws the arrow, then writes the temperature 0.8 Spacing and the stream name 1.8 Spacing
    ''' from y(1): above the line for Stream 1, below it for any other name. Text is anchored at the
    ''' arrow end nearer the exchanger, left-aligned at x(1) for nozzles 2 and 3 and right-aligned
    ''' at x(2) otherwise, so it runs away from the frame.
    ''' </summary>
    Private Sub DrawFlowDirectionArrow(ByRef Drawing As ATVDrawUtils.EDRDraw, ByRef NozzleNumber As Short, ByRef x() As Single, ByRef y() As Single,
                                       ByRef XInc As Single, ByRef YInc As Single, ByRef ArrowType As String, ByRef StreamName As String,
                                       ByRef TEMPERATURE As String, ByRef Spacing As Single, ByRef iUnits As Short)

        'draws a flow direction arrow.
        DrawArrow(Drawing, x, y, ArrowType, XInc, YInc)

        Dim inOut As Short
        ' Only the exact, case-sensitive text Stream 1 puts the labels above the line.
        If StreamName = "Stream 1" Then
            inOut = 1
        Else
            inOut = -1
        End If

        Dim xAlign As Short
        Dim xText As Single
        If NozzleNumber = 2 Or NozzleNumber = 3 Then
            xText = x(1)
            xAlign = TA_LEFT
        Else
            xText = x(2)
            xAlign = TA_RIGHT
        End If
        Dim tTop As Short
        If inOut = 1 Then
            ' Each label is anchored on the edge facing the arrow.
            tTop = TA_BOTTOM
        Else
            tTop = TA_TOP
        End If
        Dim yTemp As Single
        yTemp = y(1) + inOut * 0.8 * Spacing
        Drawing.WriteTextAlign(xAlign, tTop, xText, yTemp, xText, yTemp, TEMPERATURE)
        yTemp = y(1) + inOut * 1.8 * Spacing
        Drawing.WriteTextAlign(xAlign, tTop, xText, yTemp, xText, yTemp, StreamName)
    End Sub

    ''' <summary>
    ''' Side view of the frame with y up. A support on the left stands beside the plate pack, which
    ''' is PlWidth wide. Bars run along the pack's bottom and top to an end support half as wide,
    ''' FrameWidth further on. A width dimension and plate count sit above. TInc is XYScale/40,
    ''' which equals Spacing when called with fSize.
    ''' </summary>
    Private Sub DrawFrame(ByRef Drawing As ATVDrawUtils.EDRDraw, ByRef Diagram As ApleExchangerDiagram, ByRef XYScale As Single, ByRef PlateHeight As Single, ByRef PlWidth As Single, ByRef NumberOfPlates As Short, ByRef SupportWidth As Single, ByRef FrameWidth As Single, ByRef Nozzles() As Short, ByRef PDiameter As Single, ByRef Square As Boolean)

        Dim LeftEdge As Single
        Dim TopEdge As Single
        Dim TInc As Single
        Dim x(2) As Single
        Dim y(2) As Single

        With Drawing

            'Plot the plate
            TopEdge = 0.3 * PlateHeight
            ' Square picks 0.6 or 0.5 of XYScale minus PlWidth for the support's left edge. The
            ' nozzle loop in DrawExchangerDiagram repeats the 0.5 form, so the two agree only
            ' while Square is passed as False.
            If Square Then
                LeftEdge = 0.6 * XYScale - PlWidth
            Else
                LeftEdge = 0.5 * XYScale - PlWidth
            End If
            TInc = XYScale / 40
            ' Supports stand from 0.3 to 1.55 PlateHeight, beyond the pack's 0.5 to 1.5; the three
            ' lines after the box form a foot TInc below the support, flaring TInc past each side.
            .DrawBox(LeftEdge, TopEdge, LeftEdge + SupportWidth, TopEdge + 1.25 * PlateHeight)
            .DrawLine(LeftEdge - TInc, TopEdge - TInc, LeftEdge + TInc + SupportWidth, TopEdge - TInc)
            .DrawLine(LeftEdge - TInc, TopEdge - TInc, LeftEdge, TopEdge)
            .DrawLine(LeftEdge + SupportWidth, TopEdge, LeftEdge + TInc + SupportWidth, TopEdge - TInc)

            'Plot the frame
            TopEdge = 0.5 * PlateHeight
            .DrawBox(LeftEdge + SupportWidth, TopEdge, LeftEdge + PlWidth + SupportWidth, TopEdge + PlateHeight)
            ' Bars half a port diameter thick run along the pack's lower and upper edges to the
            ' end support at LeftEdge + PlWidth + FrameWidth + SupportWidth / 2. Their inner lines
            ' start at the pack's right edge because the pack box already draws the stretch before
            ' it.
            .DrawLine(LeftEdge + SupportWidth, 0.5 * (PlateHeight - PDiameter), LeftEdge + PlWidth + FrameWidth + SupportWidth / 2, 0.5 * (PlateHeight - PDiameter))
            .DrawLine(LeftEdge + PlWidth + SupportWidth, 0.5 * PlateHeight, LeftEdge + PlWidth + FrameWidth + SupportWidth / 2, 0.5 * PlateHeight)
            .DrawLine(LeftEdge + SupportWidth, 1.5 * PlateHeight + 0.5 * PDiameter, LeftEdge + PlWidth + FrameWidth + SupportWidth / 2, 1.5 * PlateHeight + 0.5 * PDiameter)
            .DrawLine(LeftEdge + PlWidth + SupportWidth, 1.5 * PlateHeight, LeftEdge + PlWidth + FrameWidth + SupportWidth / 2, 1.5 * PlateHeight)
            ' Back to the support height for the end support, whose box is SupportWidth / 2 wide.
            TopEdge = 0.3 * PlateHeight

            'Plot another plate
            .DrawBox(LeftEdge + PlWidth + FrameWidth + SupportWidth / 2, TopEdge, LeftEdge + PlWidth + FrameWidth + 2 * SupportWidth / 2, TopEdge + 1.25 * PlateHeight)
            .DrawLine(LeftEdge + PlWidth + FrameWidth + SupportWidth / 2 - TInc, TopEdge - TInc, LeftEdge + PlWidth + FrameWidth + 2 * SupportWidth / 2 + TInc, TopEdge - TInc)
            .DrawLine(LeftEdge + PlWidth + FrameWidth + SupportWidth / 2 - TInc, TopEdge - TInc, LeftEdge + PlWidth + FrameWidth + SupportWidth / 2, TopEdge)
            .DrawLine(LeftEdge + PlWidth + FrameWidth + 2 * SupportWidth / 2, TopEdge, LeftEdge + PlWidth + FrameWidth + 2 * SupportWidth / 2 + TInc, TopEdge - TInc)


            ' Width dimension four TInc above the pack, with the value two TInc higher and the
            ' plate count four TInc higher.
            x(1) = LeftEdge + SupportWidth
            y(1) = 1.5 * PlateHeight + 4 * TInc

            x(2) = LeftEdge + PlWidth + SupportWidth
            y(2) = 1.5 * PlateHeight + 4 * TInc

            DrawArrow(Drawing, x, y, "both", 0.5 * TInc, 0.5 * TInc)
            .ObjectSelect(Font50)
            ' PlWidth is already in millimetres here, so inches use 0.03937007874015748 per mm,
            ' and 123 mm prints as 4.843 in.
            If Diagram.OutputUnits <> 2 Then
                .WriteTextAlign(TA_CENTER, TA_BOTTOM, x(1) + 0.5 * PlWidth, y(1) + 2 * TInc, x(1) + 0.5 * PlWidth, y(1) + 2 * TInc, String.Format("{0:F1} mm", PlWidth))
            Else
                .WriteTextAlign(TA_CENTER, TA_BOTTOM, x(1) + 0.5 * PlWidth, y(1) + 2 * TInc, x(1) + 0.5 * PlWidth, y(1) + 2 * TInc, String.Format("{0:F3} in", (0.03937007874015748 * PlWidth)))
            End If
            .WriteTextAlign(TA_CENTER, TA_BOTTOM, x(1) + 0.5 * PlWidth, y(1) + 4 * TInc, x(1) + 0.5 * PlWidth, y(1) + 4 * TInc, NumberOfPlates & " Plates")

        End With
    End Sub

    ''' <summary>
    ''' Draws the exchanger's frame with its nozzles and streams, or one plate when DrawPlateOnly, in
    ''' millimetres with y up: on the box, or into the DXF file FileName while Drawing.DXF. Left, Top,
    ''' XSize and YSize give back the logical rectangle that holds the picture. Returns 0 when drawn.
    ''' </summary>
    Public Function DrawExchangerDiagram(ByRef Drawing As ATVDrawUtils.EDRDraw, ByRef FileName As String, ByRef Diagram As ApleExchangerDiagram, ByRef Left As Single, ByRef Top As Single, ByRef XSize As Single, ByRef YSize As Single) As Integer
        Dim x(2) As Single
        Dim y(2) As Single
        Dim xx(4) As Single
        Dim YY(4) As Single
        Dim Nozzles(4) As Short
        Dim Spacing As Single
        Dim GasketToEdgeOfPlate As Single
        Dim GasketThickness As Short
        Dim GasketRadius As Single
        Dim GasketLineOffset As Single
        Dim NumberOfPlates As Short
        Dim PlWidth As Single
        Dim PlateHeight As Single
        Dim PDiameter As Single
        Dim SupportWidth As Single
        Dim FrameWidth As Single
        Dim LeftEdge As Single
        Dim Side As Single
        Dim i As Short
        Dim Lines() As String

        ' The factor 1000 turns the diagram's metre values into the millimetres the picture is
        ' laid out in.
        PDiameter = 1000 * Diagram.PortDiameter
        If Diagram.DrawPlateOnly Then
            'The plate: ports HorizontalPortCentreDistance and VerticalPortCentreDistance apart,
            'the gasket's inner edges PlateWidth apart, so GasketRadius follows from the other two.
            GasketToEdgeOfPlate = 0.25 * PDiameter
            ' GasketThickness is a Short, so 0.1 * PDiameter is rounded to a whole number with
            ' halves going to even: 45 mm ports give 4.
            GasketThickness = 0.1 * PDiameter
            GasketRadius = 500 * (Diagram.PlateWidth - Diagram.HorizontalPortCentreDistance) + 0.5 * GasketThickness
            GasketLineOffset = GasketToEdgeOfPlate + 0.5 * GasketThickness + GasketRadius
            x(1) = 0
            x(2) = 1000 * Diagram.HorizontalPortCentreDistance + 2 * GasketLineOffset
            y(1) = 0
            y(2) = 1000 * Diagram.VerticalPortCentreDistance + 2 * GasketLineOffset
            ' Spacing, the label line step, is a twentieth of the plate height, which is 53.5 in
            ' the example.
            Spacing = y(2) / 20
            'The labels reach 4 Spacing above the plate, 3 below and 6 to its right
            fSize = Math.Max(x(2) + 8 * Spacing, (y(2) + 10 * Spacing) / Diagram.PreferredAspectRatio)
            fLeft = 0.5 * (x(2) + 6 * Spacing - fSize)
            fTop = 0.5 * (y(2) + Spacing + fSize * Diagram.PreferredAspectRatio)
        Else
            'The frame: the compressed plate pack between the fixed frame plate and the end support.
            'The nozzles and their labels take 9.5 fortieths of the width on each side of the pack
            'and its end support; the text block lies under the frame.
            NumberOfPlates = Diagram.NumberOfChannels(1) + Diagram.NumberOfChannels(2) + 1
            PlWidth = NumberOfPlates * Diagram.CompressedPlatePitch * 1000
            ' PlateHeight leaves one port diameter beyond each port centre.
            PlateHeight = 1000 * Diagram.VerticalPortCentreDistance + 2 * PDiameter
            SupportWidth = 0.1 * PlateHeight
            FrameWidth = 0.3 * PlateHeight
            ' fSize is at least four times the larger of the pack width and the frame-plus-support
            ' width, and at least 2.5 PlateHeight. With PlateHeight 1000 and a 123 mm pack, fSize
            ' is 2500, Spacing 62.5 and fTop 2118.75.
            fSize = Math.Max(4 * Math.Max(PlWidth, FrameWidth + SupportWidth), 2.5 * PlateHeight)
            Spacing = fSize / 40
            fLeft = 0
            fTop = 0.9 * PlateHeight - 0.5 * Spacing + 0.5 * fSize
        End If
        Left = fLeft
        Top = fTop
        XSize = fSize
        ' YSize is negative, so Top + YSize lies below Top and y increases upward in every helper;
        ' the height is fSize times PreferredAspectRatio.
        YSize = -fSize * Diagram.PreferredAspectRatio

        ' In DXF mode the drawing calls go to the file opened here and closed at the end;
        ' otherwise the surface is first scaled to the logical rectangle.
        If Drawing.DXF Then
            Drawing.DXFOpen(FileName)
        Else
            Drawing.Draw.Scale(Left, Top, Left + XSize, Top + YSize)
        End If
        Drawing.ObjectSelect(Diagram.NewPen)
        ' This must precede the helpers, which select Font50 but never create it.
        Font50 = Drawing.FontCreate(0.8 * Spacing)

        If Diagram.DrawPlateOnly Then
            DrawPlate(Drawing, Diagram, x, y, Spacing, GasketToEdgeOfPlate, GasketThickness, GasketRadius)
        Else
            ' fSize goes in as XYScale, making DrawFrame's TInc equal to Spacing, and Square False
            ' keeps its LeftEdge equal to the one recomputed below.
            DrawFrame(Drawing, Diagram, fSize, PlateHeight, PlWidth, NumberOfPlates, SupportWidth, FrameWidth, Nozzles, PDiameter, False)
            If Not Diagram.ExchangerOnly Then
                LeftEdge = 0.5 * fSize - PlWidth
                For i = 1 To 4
                    'Nozzles 1 and 4 leave the fixed frame plate to the left, 2 and 3 the pack's
                    'right end past the end support; 1 and 2 at the upper port, 3 and 4 at the lower.
                    If i = 1 Or i = 4 Then
                        Side = -1
                        xx(1) = LeftEdge
                        xx(2) = LeftEdge - 2 * Spacing
                    Else
                        Side = 1
                        xx(1) = LeftEdge + PlWidth + SupportWidth
                        xx(2) = LeftEdge + PlWidth + FrameWidth + SupportWidth + 2 * Spacing
                    End If
                    ' Upper and lower nozzle heights are 1.5 PlateHeight - PDiameter and 0.5
                    ' PlateHeight + PDiameter, exactly 1000 * VerticalPortCentreDistance apart and
                    ' centred on the pack.
                    y(1) = If(i <= 2, 1.5 * PlateHeight - PDiameter, 0.5 * PlateHeight + PDiameter)
                    y(2) = y(1)
                    YY(1) = y(1) - 0.5 * PDiameter
                    YY(2) = y(1) + 0.5 * PDiameter
                    'the flange at the pipe's end, then the stream's arrow
                    xx(3) = xx(2)
                    xx(4) = xx(2) + Side * 0.5 * Spacing
                    YY(3) = y(1) - 0.8 * PDiameter
                    YY(4) = y(1) + 0.8 * PDiameter
                    ' The 6 Spacing arrow starts one Spacing clear of the flange. In the frame
                    ' example, nozzle 1 has LeftEdge 1127, pipe end 1002, flange face 970.75 and
                    ' an arrow from 533.25 to 908.25.
                    x(1) = If(Side < 0, xx(4) - 7 * Spacing, xx(4) + Spacing)
                    x(2) = x(1) + 6 * Spacing
                    DrawNozzle(Drawing, Diagram, i, Spacing, xx, YY, x, y)
                Next i

                ' Eight lines, matching the 0 To 7 loop below; adding a line here needs that bound
                ' raised.
                Lines = {Diagram.Title,
                    "Number of exchangers: " & Diagram.NumberOfExchangers,
                    "Passes, stream 1: " & Diagram.NumberOfPasses(1),
                    "Passes, stream 2: " & Diagram.NumberOfPasses(2),
                    "Surface area: " & Diagram.SurfaceArea,
                    "Plate area: " & Diagram.PlateArea,
                    "Material: " & Diagram.Material,
                    "Plate thickness: " & WriteLength(Diagram, Diagram.PlateThickness, Diagram.OutputUnits)}
                Drawing.ObjectSelect(Font50)
                For i = 0 To 7
                    ' Lines start 2 Spacing below the supports' 0.3 PlateHeight base, one Spacing
                    ' under their feet, and step down one Spacing each, half a Spacing in from x =
                    ' 0.
                    Drawing.WriteTextAlign(TA_LEFT, TA_TOP, 0.5 * Spacing, 0.3 * PlateHeight - (2 + i) * Spacing, 0.5 * Spacing, 0.3 * PlateHeight - (2 + i) * Spacing, Lines(i))
                Next i
            End If
        End If

        ' Closes the DXF file opened above; the function returns 0 whenever it completes.
        If Drawing.DXF Then Drawing.DXFClose()
        DrawExchangerDiagram = 0
    End Function
End Module
