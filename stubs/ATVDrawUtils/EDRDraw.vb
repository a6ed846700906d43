' Stand-in for the GDI-like drawing library: pens, brushes and fonts by handle, and lines,
' boxes, arcs and text in the logical coordinates of a DrawingBox's Scale. Each shape goes
' into the picture that the box keeps, or, while DXF is True, into a DXF file.
Public Class EDRDraw
    '--- GDI's stock objects
    Private Const WHITE_BRUSH As Short = 0
    Private Const BLACK_BRUSH As Short = 4
    Private Const NULL_BRUSH As Short = 5
    Private Const WHITE_PEN As Short = 6
    Private Const BLACK_PEN As Short = 7
    Private Const SYSTEM_FONT As Short = 13
    '--- Text alignment
    Private Const TA_RIGHT As Short = 2
    Private Const TA_CENTER As Short = 6
    Private Const TA_BOTTOM As Short = 8

    Public DXF As Boolean
    Public ReadOnly Property Draw As DrawingBox
    ' Pens, brushes and fonts (a font is its height in logical units, 0 the system's); a handle is an index + 1
    Private ReadOnly Objects As New List(Of Object)
    Private m_Pen As Pen
    Private m_Brush As Brush
    Private m_Font As Single
    Private DXFFile As StreamWriter

    Public Sub New(ByRef Box As DrawingBox)
        Draw = Box
    End Sub

    Private Function ObjectAdd(ByRef Item As Object) As Integer
        Objects.Add(Item)
        ObjectAdd = Objects.Count
    End Function

    Public Sub ObjectSelect(ByRef Handle As Integer)
        Dim Item As Object = Objects(Handle - 1)
        If TypeOf Item Is Pen Then
            m_Pen = Item
        ElseIf TypeOf Item Is Brush Then
            m_Brush = Item
        Else
            m_Font = Item
        End If
    End Sub

    Public Function StockObjectSelect(ByRef Index As Short) As Integer
        Select Case Index
            Case WHITE_BRUSH : StockObjectSelect = ObjectAdd(Brushes.White)
            Case BLACK_BRUSH : StockObjectSelect = ObjectAdd(Brushes.Black)
            Case NULL_BRUSH : StockObjectSelect = ObjectAdd(Brushes.Transparent)
            Case WHITE_PEN : StockObjectSelect = ObjectAdd(New Pen(Brushes.White, 1))
            Case BLACK_PEN : StockObjectSelect = ObjectAdd(New Pen(Brushes.Black, 1))
            Case SYSTEM_FONT : StockObjectSelect = ObjectAdd(0!)
        End Select
        ObjectSelect(StockObjectSelect)
    End Function

    ' A solid pen; Width in pixels (0 draws one pixel), Colour as RGB() gives it
    Public Function PenCreate(ByRef Style As Short, ByRef Width As Short, ByRef Colour As Integer) As Integer
        Dim Stroke As New SolidColorBrush(Color.FromRgb(Colour And &HFF, (Colour >> 8) And &HFF, (Colour >> 16) And &HFF))
        PenCreate = ObjectAdd(New Pen(Stroke, Math.Max(Width, 1S)))
    End Function

    ' A font Height logical units high
    Public Function FontCreate(ByRef Height As Single) As Integer
        FontCreate = ObjectAdd(Height)
    End Function

    ' The pixel on the box of a logical point
    Private Function Pixel(ByRef x As Single, ByRef y As Single) As Point
        With Draw
            Pixel = New Point((x - .ScaleLeft) * .DiagramWidth / .ScaleWidth, (y - .ScaleTop) * .DiagramHeight / .ScaleHeight)
        End With
    End Function

    Public Sub DrawLine(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single)
        If DXF Then
            DXFWrite(0, "LINE", 8, 0, 10, x1, 20, y1, 11, x2, 21, y2)
        Else
            Using dc As DrawingContext = Draw.Picture.Append()
                dc.DrawLine(m_Pen, Pixel(x1, y1), Pixel(x2, y2))
            End Using
        End If
    End Sub

    ' A box outlined with the pen and filled with the brush
    Public Sub DrawBox(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single)
        If DXF Then
            DrawLine(x1, y1, x2, y1)
            DrawLine(x2, y1, x2, y2)
            DrawLine(x2, y2, x1, y2)
            DrawLine(x1, y2, x1, y1)
        Else
            Using dc As DrawingContext = Draw.Picture.Append()
                dc.DrawRectangle(m_Brush, m_Pen, New Rect(Pixel(x1, y1), Pixel(x2, y2)))
            End Using
        End If
    End Sub

    ' An arc of the ellipse about (cx, cy) from StartAngle counter-clockwise to EndAngle, in degrees; 0 to 360 the whole ellipse
    Public Sub DrawEllipse(ByRef Style As Short, ByRef rx As Single, ByRef ry As Single, ByRef StartAngle As Single, ByRef EndAngle As Single, ByRef cx As Single, ByRef cy As Single)
        Dim Whole As Boolean = EndAngle - StartAngle >= 360
        If DXF And Whole Then
            DXFWrite(0, "CIRCLE", 8, 0, 10, cx, 20, cy, 40, rx)
        ElseIf DXF Then
            DXFWrite(0, "ARC", 8, 0, 10, cx, 20, cy, 40, rx, 50, StartAngle, 51, EndAngle)
        Else
            Dim Radii As New Size(Math.Abs(rx * Draw.DiagramWidth / Draw.ScaleWidth), Math.Abs(ry * Draw.DiagramHeight / Draw.ScaleHeight))
            Using dc As DrawingContext = Draw.Picture.Append()
                If Whole Then
                    dc.DrawEllipse(Nothing, m_Pen, Pixel(cx, cy), Radii.Width, Radii.Height)
                Else
                    Dim Arc As New PathFigure With {.StartPoint = Pixel(cx + rx * Math.Cos(StartAngle * Math.PI / 180), cy + ry * Math.Sin(StartAngle * Math.PI / 180))}
                    ' Angles grow clockwise on the screen while the scale keeps y down, else counter-clockwise
                    Arc.Segments.Add(New ArcSegment(Pixel(cx + rx * Math.Cos(EndAngle * Math.PI / 180), cy + ry * Math.Sin(EndAngle * Math.PI / 180)), Radii, 0, EndAngle - StartAngle > 180,
                        If(Draw.ScaleWidth * Draw.ScaleHeight > 0, SweepDirection.Clockwise, SweepDirection.Counterclockwise), True))
                    dc.DrawGeometry(Nothing, m_Pen, New PathGeometry({Arc}))
                End If
            End Using
        End If
    End Sub

    ' Text in the selected font at (x1, y1), aligned by GDI's flags
    Public Sub WriteTextAlign(ByRef hAlign As Short, ByRef vAlign As Short, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef Text As String)
        If DXF Then
            ' Justification: 0 left, 1 centre, 2 right; 1 bottom, 3 top
            DXFWrite(0, "TEXT", 8, 0, 10, x1, 20, y1, 40, m_Font, 1, Text, 72, If(hAlign = TA_CENTER, 1, hAlign), 11, x1, 21, y1, 73, If(vAlign = TA_BOTTOM, 1, 3))
            Return
        End If
        Dim Size As Double = If(m_Font = 0, SystemFonts.MessageFontSize, m_Font * Math.Abs(Draw.DiagramHeight / Draw.ScaleHeight))
        If Not Size > 0 Then Return ' a box or a scale of no size shows no text
        Dim Formatted As New FormattedText(Text, Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Typeface("Arial"), Size, Brushes.Black, VisualTreeHelper.GetDpi(Draw).PixelsPerDip)
        Dim Origin As Point = Pixel(x1, y1)
        If hAlign = TA_RIGHT Then Origin.X -= Formatted.Width
        If hAlign = TA_CENTER Then Origin.X -= Formatted.Width / 2
        If vAlign = TA_BOTTOM Then Origin.Y -= Formatted.Height
        Using dc As DrawingContext = Draw.Picture.Append()
            dc.DrawText(Formatted, Origin)
        End Using
    End Sub

    '--- DXF: an ASCII file of one ENTITIES section, in the logical coordinates
    Public Sub DXFOpen(ByRef FileName As String)
        DXFFile = New StreamWriter(FileName)
        DXFWrite(0, "SECTION", 2, "ENTITIES")
    End Sub

    Public Sub DXFClose()
        DXFWrite(0, "ENDSEC", 0, "EOF")
        DXFFile.Close()
    End Sub

    ' Writes group codes and their values, one a line
    Private Sub DXFWrite(ByVal ParamArray Pairs() As Object)
        For Each Item As Object In Pairs
            DXFFile.WriteLine(Convert.ToString(Item, Globalization.CultureInfo.InvariantCulture))
        Next
    End Sub

    '--- The kept picture for the clipboard, a printer and a metafile
    Public Function ClipboardCopyRectangularPicture(ByRef Box As DrawingBox, ByRef hmf As Integer, ByRef hWnd As Integer) As Integer
        Clipboard.SetImage(Box.RenderPicture())
        ClipboardCopyRectangularPicture = 0
    End Function

    ' Draws the picture into a rectangle of a Windows device context
    Public Function PrintToDeviceContext(ByRef hdc As Integer, ByRef x As Single, ByRef y As Single, ByRef xSize As Single, ByRef ySize As Single, ByRef hmf As Integer, ByRef Aspect As Double) As Integer
        Dim Stream As New MemoryStream
        Dim Encoder As New PngBitmapEncoder
        Encoder.Frames.Add(BitmapFrame.Create(Draw.RenderPicture()))
        Encoder.Save(Stream)
        Stream.Position = 0
        Using Graphics As System.Drawing.Graphics = System.Drawing.Graphics.FromHdc(New IntPtr(hdc)), Image As System.Drawing.Image = System.Drawing.Image.FromStream(Stream)
            Graphics.DrawImage(Image, x, y, xSize, ySize)
        End Using
        PrintToDeviceContext = 0
    End Function

    Public Sub PlayRectangularPicture(ByRef Box As DrawingBox, ByRef hmf As Integer, Optional ByRef Width As Single = 0, Optional ByRef Height As Single = 0, Optional ByRef Left As Single = 0, Optional ByRef Top As Single = 0)
        Box.RefreshDiagramOnSizeChanged()
    End Sub

    Public Sub DeleteFile(ByRef hmf As Integer)
        hmf = 0
    End Sub
End Class
