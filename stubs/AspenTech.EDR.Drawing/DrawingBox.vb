' Stand-in for the drawing assembly's picture box: a canvas that keeps the picture drawn on it
' in logical coordinates set by Scale (as VB6's picture box), shows, hides, saves, prints and
' zooms it.
Public Class DrawingBox
    Inherits Canvas

    ' The picture that EDRDraw draws, in pixels of DiagramWidth by DiagramHeight
    Public ReadOnly Property Picture As New DrawingGroup
    Private m_Shown As Boolean
    Private m_AutoRedraw As Boolean
    Private m_BackColor As Color
    Private ReadOnly Zoomer As New ScaleTransform
    Private ZoomCentre As Point
    Private ZoomCentreOnScreen As Point

    Public Property DiagramWidth As Double
    Public Property DiagramHeight As Double
    Public Property PreferredAspectRatio As Double
    Public Property ScaleMode As Short
    Public Property IsPrinting As Boolean
    Public Property CurrentZoomFactor As Double = 1
    Public Property PreviousZoomFactor As Double = 1
    ' The logical coordinates set by Scale
    Public ReadOnly Property ScaleLeft As Single
    Public ReadOnly Property ScaleTop As Single
    Public ReadOnly Property ScaleWidth As Single = 1
    Public ReadOnly Property ScaleHeight As Single = 1

    Public Sub New()
        LayoutTransform = Zoomer
    End Sub

    Public Property BackColor As Color
        Get
            BackColor = m_BackColor
        End Get
        Set(ByVal Value As Color)
            m_BackColor = Value
            Background = New SolidColorBrush(Value)
        End Set
    End Property

    Public ReadOnly Property ClientRectangle As Rect
        Get
            ClientRectangle = New Rect(0, 0, ActualWidth, ActualHeight)
        End Get
    End Property

    ' Sets the logical coordinates of the picture's corners and begins a new picture
    Public Sub Scale(ByRef Left As Single, ByRef Top As Single, ByRef Right As Single, ByRef Bottom As Single)
        _ScaleLeft = Left
        _ScaleTop = Top
        _ScaleWidth = Right - Left
        _ScaleHeight = Bottom - Top
        Picture.Children.Clear()
        RefreshDiagramOnSizeChanged()
    End Sub

    ' Takes the picture off the screen and keeps it
    Public Sub Cls()
        m_Shown = False
        InvalidateVisual()
    End Sub

    ' Puts the kept picture back on the screen
    Public Sub RefreshDiagramOnSizeChanged()
        m_Shown = True
        InvalidateVisual()
    End Sub

    Public Property AutoRedraw As Boolean
        Get
            AutoRedraw = m_AutoRedraw
        End Get
        Set(ByVal Value As Boolean)
            m_AutoRedraw = Value
            If Value Then RefreshDiagramOnSizeChanged()
        End Set
    End Property

    Protected Overrides Sub OnRender(dc As DrawingContext)
        MyBase.OnRender(dc)
        If m_Shown Then dc.DrawDrawing(Picture)
    End Sub

    ' The picture's size, so that the scroll bars pan it when it is zoomed
    Protected Overrides Function MeasureOverride(constraint As Size) As Size
        MeasureOverride = New Size(DiagramWidth, DiagramHeight)
    End Function

    ' The picture on its background
    Private Function PictureVisual() As DrawingVisual
        PictureVisual = New DrawingVisual
        Using dc As DrawingContext = PictureVisual.RenderOpen()
            dc.DrawRectangle(Background, Nothing, New Rect(0, 0, DiagramWidth, DiagramHeight))
            dc.DrawDrawing(Picture)
        End Using
    End Function

    Public Function RenderPicture() As RenderTargetBitmap
        RenderPicture = New RenderTargetBitmap(CInt(DiagramWidth), CInt(DiagramHeight), 96, 96, PixelFormats.Pbgra32)
        RenderPicture.Render(PictureVisual())
    End Function

    ' Saves the picture; Format 0 BMP, 1 GIF, 2 JPEG, 3 PNG, 4 TIFF, 5 WMP
    Public Sub Save(ByRef FileName As String, ByRef Format As Short)
        Dim Encoder As BitmapEncoder
        Select Case Format
            Case 0 : Encoder = New BmpBitmapEncoder
            Case 1 : Encoder = New GifBitmapEncoder
            Case 2 : Encoder = New JpegBitmapEncoder
            Case 4 : Encoder = New TiffBitmapEncoder
            Case 5 : Encoder = New WmpBitmapEncoder
            Case Else : Encoder = New PngBitmapEncoder
        End Select
        Encoder.Frames.Add(BitmapFrame.Create(RenderPicture()))
        Using Stream As FileStream = File.Create(FileName)
            Encoder.Save(Stream)
        End Using
    End Sub

    Public Sub Print()
        Dim Dialog As New PrintDialog
        If Dialog.ShowDialog() = True Then Dialog.PrintVisual(PictureVisual(), "Diagram")
    End Sub

    Private ReadOnly Property Viewer As ScrollViewer
        Get
            Viewer = Parent
        End Get
    End Property

    ' The centre of the visible area, in the picture's pixels
    Public ReadOnly Property ScreenCenter As Point
        Get
            With Viewer
                ScreenCenter = New Point((.HorizontalOffset + .ViewportWidth / 2) / Zoomer.ScaleX, (.VerticalOffset + .ViewportHeight / 2) / Zoomer.ScaleY)
            End With
        End Get
    End Property

    ' Scales the picture by Factor, keeping Centre where it is on the screen
    Public Sub Zoom(ByRef Factor As Double, ByRef Centre As Point)
        ZoomCentre = Centre
        ZoomCentreOnScreen = New Point(Centre.X * Zoomer.ScaleX - Viewer.HorizontalOffset, Centre.Y * Zoomer.ScaleY - Viewer.VerticalOffset)
        Zoomer.ScaleX = Factor
        Zoomer.ScaleY = Factor
    End Sub

    Public Sub ResetZoom()
        PreviousZoomFactor = CurrentZoomFactor
        CurrentZoomFactor = 1
        Zoom(1, New Point)
    End Sub

    Public Sub UpdateHorizontalScrollbarInfo()
        Viewer.UpdateLayout()
        Viewer.ScrollToHorizontalOffset(ZoomCentre.X * Zoomer.ScaleX - ZoomCentreOnScreen.X)
    End Sub

    Public Sub UpdateVerticalScrollbarInfo()
        Viewer.UpdateLayout()
        Viewer.ScrollToVerticalOffset(ZoomCentre.Y * Zoomer.ScaleY - ZoomCentreOnScreen.Y)
    End Sub

    Public Sub EnableScrollBar(ByRef Enable As Boolean)
        Viewer.HorizontalScrollBarVisibility = If(Enable, ScrollBarVisibility.Auto, ScrollBarVisibility.Hidden)
        Viewer.VerticalScrollBarVisibility = Viewer.HorizontalScrollBarVisibility
    End Sub
End Class
