Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Ink
Imports System.Windows.Media.Media3D
Imports System.Windows.Controls.Primitives
Imports System.Windows.Resources
Imports System.Threading.Thread
Imports ATVDrawUtils
Imports ATVApleExchangerDiagram.EDRDrawHelper
Imports ATVApleExchangerDiagram.DrawExchanger
Imports AspenTech.EDR.Infrastructure.Interfaces
Imports System.ComponentModel
Imports AspenTech.EDR.Drawing
Imports AspenTech.EDR.Drawing.DrawingExceptions

Partial Public Class ApleExchangerDiagram ' MASTER (shared code), do NOT edit files in Exchanger_Diagram project directory
    Implements IShellZoomable
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event MouseClick As MouseClickEventHandler
    Public Event ConvertLength As ConvertLengthEventHandler
    Public Event ExcelEnabled As ExcelEnabledEventHandler
    Public Event ShellZoomChanged As ShellZoomChangedEventHandler

    Public Enum eDrawingType
        <Obsolete("MetaFile not supported yet. ", False)>
        dtMetaFile
        dtDXF
        <Obsolete("SVG not supported yet. ", False)>
        dtSVG
        <Obsolete("VML not supported yet. ", False)>
        dtVML
        dtBMP
        <Obsolete("MetaFile not supported yet. ", False)>
        dtPlaceableMetafile
        dtPNG
        dtJPEG
        dtGIF
        dtTIFF
        dtWMP
    End Enum

    Private Const MouseLeftButton As Short = 1
    Private Const MouseRightButton As Short = 2
    Private bExcel As Boolean

    Private OldAspectRatio As Single

    Private ghmf As Integer ' Handle to MetaFile
    Private m_DrawingType As eDrawingType
    Private m_FileName As String
    Private sInputFile As String
    Private gsMetaFileName As String
    Private gsFileName As String
    Private gsDXFFilename As String
    Private gsWeightsFilename As String
    Private m_BlackBrush As Integer
    Private m_WhiteBrush As Integer

    Private m_ThickPen As Integer
    Private m_NewPen As Integer
    Private m_ThickWhitePen As Integer
    Private m_DotPen As Integer
    Private m_AnyFont As Integer
    Private m_WhitePen As Integer
    Private m_InhibitDrawing As Boolean
    Private Zoomed As Boolean
    Private X_Scale As Single
    Private lPos As Single
    Private tPos As Single

    Private Y_Scale As Single
    Private SavedlPos As Single
    Private SavedtPos As Single
    Private Drawing As EDRDraw
    Private m_GeomUnits As Short
    Private m_ProcUnits As Short
    Private ZoomedRight As Single
    Private ZoomedLeft As Single
    Private ZoomedTop As Single
    Private ZoomedBottom As Single

    Private XL As Single
    Private XS As Single
    Private YS As Single
    Private YL As Single

    '--- Constants used by the API Graphics device contexts
    Private Const BLACK_BRUSH As Short = 4
    Private Const BLACK_PEN As Short = 7
    Private Const SYSTEM_FONT As Short = 13
    Private Const WHITE_BRUSH As Short = 0
    Private Const NULL_BRUSH As Short = 5
    Private Const WHITE_PEN As Short = 6
    Private Const AREA As Short = 1
    Private Const Length As Short = 10
    Private Const TEMPERATURE As Short = 16
    Private bBox As Boolean
    Private gsXSize As Single
    Private gsLeft As Single
    Private gsTop As Single
    Private gsYSize As Single

    '--- P&AID property variables
    Private m_Title As String
    Private m_HorizontalPortCentreDistance As Single
    Private m_VerticalPortCentreDistance As Single
    Private m_PortDiameter As Single
    Private m_PlateWidth As Single
    Private m_PlateThickness As Single
    Private m_PlateArea As String
    Private m_CompressedPlatePitch As Single
    Private m_ExchangerOnly As Boolean
    Private m_NumberOfWarningMessages As Short

    Public WriteOnly Property IsPrinting() As Boolean
        Set(value As Boolean)
            m_bPrinting = value
            If Me.Diagram IsNot Nothing Then
                Me.Diagram.IsPrinting = value
            End If
        End Set
    End Property

    Private moved As Boolean
    Private firstPosition As Point
    Private panFirstPosition As Point
    Private Const def_Margin As Double = 30.0
    Private zoomRectangle As Rectangle
    Private zoomRectangleStrokeDashArray As Double() = {1.0, 1.0}

    Private m_bEnableScrollBar As Boolean = True

    Public Property EnableScrollBar() As Boolean
        Get
            Return m_bEnableScrollBar
        End Get
        Set(value As Boolean)
            m_bEnableScrollBar = value
            ' Notify the change to binding to the flag to know to show the zoom btn or not
            OnPropertyChanged("EnableScrollBar")
            If m_bPrinting Then
                ' hide ZOOM scroll bar for printing
                Me.Diagram.EnableScrollBar(False)
            End If
        End Set
    End Property

    Public ReadOnly Property Diagram() As DrawingBox
        Get
            Return ZDiagram.Drawing_Box
        End Get
    End Property

    '    m_InputData = Ignored
    ' use DrawMetaFile to create metafile of exchanger
    Public Function DisplayExchangerDiagram(Optional ByRef m_InputData As Boolean = True) As Integer
        Dim hMetaFile As Integer
        Dim Result As Integer

        If gsMetaFileName = vbNullString Then
            If m_DrawingType = eDrawingType.dtMetaFile Then
                If ghmf Then Drawing.DeleteFile(ghmf)
            End If
        End If

        Result = DrawExchangerDiagram(Drawing, gsMetaFileName, Me, gsLeft, gsTop, gsXSize, gsYSize)
        If Result Then
            DisplayExchangerDiagram = Result
            ghmf = 0
        Else
            ghmf = hMetaFile
            'Add the following statement to force the metafile to be displayed
            ApleExchangerDiagram_Paint(Me, New EventArgs)
            Diagram.AutoRedraw = True
            DisplayExchangerDiagram = 0

        End If
        RestoreDiagram()

    End Function
    Private Sub UserControl_Initialize()
        OldAspectRatio = 1.0F
        Zoomed = False
        m_InhibitDrawing = False
        Drawing = New EDRDraw(Diagram)

        Diagram.BackColor = Colors.White

        m_BlackBrush = Drawing.StockObjectSelect(BLACK_BRUSH)
        m_WhiteBrush = Drawing.StockObjectSelect(WHITE_BRUSH)
        m_NewPen = Drawing.StockObjectSelect(BLACK_PEN)
        m_WhitePen = Drawing.StockObjectSelect(WHITE_PEN)
        m_ThickPen = m_NewPen
        m_AnyFont = Drawing.StockObjectSelect(SYSTEM_FONT)
        Drawing.DXF = False
        m_Title = ""
        m_Materials(0) = "Stainless Steel"
        m_Materials(1) = "Stainless Steel"
        m_Materials(2) = "Titanium"
        m_DrawPlateOnly = False
    End Sub
    Private Sub ApleExchangerDiagram_Paint(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Diagram.Cls()
        If ghmf Then
            If Not m_InhibitDrawing Then
                If Zoomed Then
                    Diagram.ScaleMode = 5
                    lPos = SavedlPos
                    tPos = SavedtPos
                    Drawing.PlayRectangularPicture(Diagram, ghmf, X_Scale * Diagram.ClientRectangle.Width, X_Scale * Diagram.ClientRectangle.Height, lPos, tPos)
                    Diagram.Scale(ZoomedLeft, ZoomedTop, ZoomedRight, ZoomedBottom)
                Else
                    Drawing.PlayRectangularPicture(Diagram, ghmf)
                    If (System.Math.Abs(gsXSize) > 0.0001) Or (System.Math.Abs(gsYSize) > 0.0001) Then Diagram.Scale(gsLeft, gsTop, gsLeft + gsXSize, gsTop + gsYSize)
                End If
            End If
        End If

    End Sub
    Private Sub ApleExchangerDiagram_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.SizeChanged

        If True Then
            Diagram.AutoRedraw = False
            Diagram.AutoRedraw = True
        End If
    End Sub
    Private Sub RestoreDiagram()
        If Diagram IsNot Nothing Then
            Diagram.RefreshDiagramOnSizeChanged()
        End If

    End Sub

    Private Sub ZDiagram_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles ZDiagram.SizeChanged
        Dim aspectRatioInverse As Single
        Dim aspectRatio As Single

        aspectRatio = PreferredAspectRatio
        aspectRatioInverse = 1.0 / aspectRatio
        If Diagram.ActualHeight < aspectRatio * Diagram.ActualWidth Then
            Diagram.DiagramWidth = aspectRatioInverse * Diagram.ActualHeight
            Diagram.DiagramHeight = Diagram.ActualHeight
        Else
            Diagram.DiagramHeight = aspectRatio * Diagram.ActualWidth
            Diagram.DiagramWidth = Diagram.ActualWidth
        End If
        Diagram.PreferredAspectRatio = PreferredAspectRatio

        Diagram.Cls()
        DisplayExchangerDiagram()
    End Sub

    Private Sub UserControl_Terminate()
        Drawing = Nothing
    End Sub

    ' --- The following properties are normally visible (available) to other projects using this object
    Public Property Title As String
        Get
            Title = m_Title
        End Get
        Set(ByVal value As String)
            m_Title = value
        End Set
    End Property
    Public Property HorizontalPortCentreDistance() As Single
        Get
            HorizontalPortCentreDistance = m_HorizontalPortCentreDistance
        End Get
        Set(ByVal Value As Single)
            m_HorizontalPortCentreDistance = Value
        End Set
    End Property
    Public Property VerticalPortCentreDistance() As Single
        Get
            VerticalPortCentreDistance = m_VerticalPortCentreDistance
        End Get
        Set(ByVal Value As Single)
            m_VerticalPortCentreDistance = Value
        End Set
    End Property
    Public Property PortDiameter() As Single
        Get
            PortDiameter = m_PortDiameter
        End Get
        Set(ByVal Value As Single)
            m_PortDiameter = Value
        End Set
    End Property
    Public Property PlateWidth() As Single
        Get
            PlateWidth = m_PlateWidth
        End Get
        Set(ByVal Value As Single)
            m_PlateWidth = Value
        End Set
    End Property

    Public Property CompressedPlatePitch() As Single
        Get
            CompressedPlatePitch = m_CompressedPlatePitch
        End Get
        Set(ByVal Value As Single)
            m_CompressedPlatePitch = Value
        End Set
    End Property
    Friend ReadOnly Property AnyFont() As Integer
        Get
            AnyFont = m_AnyFont
        End Get
    End Property
    Public Property ExchangerOnly() As Boolean
        Get
            ExchangerOnly = m_ExchangerOnly
        End Get
        Set(ByVal Value As Boolean)
            m_ExchangerOnly = Value
        End Set
    End Property

    Public Property NumberOfWarningMessages() As Short
        Get
            NumberOfWarningMessages = m_NumberOfWarningMessages
        End Get
        Set(ByVal Value As Short)
            m_NumberOfWarningMessages = Value
        End Set
    End Property


    Private m_Materials(2) As String
    Private m_NumberOfChannels(2) As Short
    Private m_InletNozzle(2) As Short
    Private m_OutletNozzle(2) As Short
    Private m_OutputUnits As Short
    Private m_SurfaceArea As String
    Private m_NumberOfPasses(2) As Short
    Private m_NumberOfExchangers As Short
    Private m_ChevronAngle As Single
    Private m_Material As String
    Private m_InletTemperature(2) As String
    Private m_OutletTemperature(2) As String
    Private m_CalculationMode As Short

    Private m_DrawPlateOnly As Boolean
    Private m_bPrinting As Boolean = False

    Default Public Property NumberOfChannels(ByVal Index As Short) As Short
        Get
            NumberOfChannels = m_NumberOfChannels(Index)
        End Get
        Set(ByVal Value As Short)
            m_NumberOfChannels(Index) = Value
        End Set
    End Property

    Public Property InletNozzle(ByVal Index As Short) As Short
        Get
            InletNozzle = m_InletNozzle(Index)
        End Get
        Set(ByVal Value As Short)
            m_InletNozzle(Index) = Value
        End Set
    End Property

    Public Property OutletNozzle(ByVal Index As Short) As Short
        Get
            OutletNozzle = m_OutletNozzle(Index)
        End Get
        Set(ByVal Value As Short)
            m_OutletNozzle(Index) = Value
        End Set
    End Property

    Public Property OutputUnits() As Short
        Get
            OutputUnits = m_OutputUnits
        End Get
        Set(ByVal Value As Short)
            m_OutputUnits = Value
        End Set
    End Property

    Public Property SurfaceArea() As String
        Get
            SurfaceArea = m_SurfaceArea
        End Get
        Set(ByVal Value As String)
            m_SurfaceArea = Value
        End Set
    End Property

    Public Property NumberOfPasses(ByVal Index As Short) As Short
        Get
            NumberOfPasses = m_NumberOfPasses(Index)
        End Get
        Set(ByVal Value As Short)
            m_NumberOfPasses(Index) = Value
        End Set
    End Property

    Public Property NumberOfExchangers() As Short
        Get
            NumberOfExchangers = m_NumberOfExchangers
        End Get
        Set(ByVal Value As Short)
            m_NumberOfExchangers = Value
        End Set
    End Property


    Public Property PlateThickness() As Single
        Get
            PlateThickness = m_PlateThickness
        End Get
        Set(ByVal Value As Single)
            m_PlateThickness = Value
        End Set
    End Property

    Public Property PlateArea() As String
        Get
            PlateArea = m_PlateArea
        End Get
        Set(ByVal Value As String)
            m_PlateArea = Value
        End Set
    End Property

    Public Property ChevronAngle() As Single
        Get
            ChevronAngle = m_ChevronAngle
        End Get
        Set(ByVal Value As Single)
            m_ChevronAngle = Value
        End Set
    End Property


    Public Property Material() As String
        Get
            Material = m_Material
        End Get
        Set(ByVal Value As String)
            m_Material = Value
        End Set
    End Property
    Friend ReadOnly Property NewPen() As Integer
        Get
            NewPen = m_NewPen
        End Get
    End Property

    Public Property InletTemperature(ByVal Index As Short) As String
        Get
            InletTemperature = m_InletTemperature(Index)
        End Get
        Set(ByVal Value As String)
            m_InletTemperature(Index) = Value
        End Set
    End Property
    Public Property OutletTemperature(ByVal Index As Short) As String
        Get
            OutletTemperature = m_OutletTemperature(Index)
        End Get
        Set(ByVal Value As String)
            m_OutletTemperature(Index) = Value
        End Set
    End Property

    ' --- The following properties/methods are used internally by the control
    Public Property InhibitDrawing() As Boolean

        Get
            InhibitDrawing = m_InhibitDrawing
        End Get
        Set(ByVal Value As Boolean)
            m_InhibitDrawing = Value
        End Set
    End Property
    Public ReadOnly Property hMf() As Integer '  The handle to the exchanger drawing metafile
        Get
            hMf = ghmf
        End Get
    End Property


    Public ReadOnly Property PreferredAspectRatio As Single
        Get
            If DrawPlateOnly = True Then
                PreferredAspectRatio = 4.0F / 3.0F
            Else
                PreferredAspectRatio = 1.0F
            End If
        End Get
    End Property

    Public Property CalculationMode() As Short
        Get
            CalculationMode = m_CalculationMode
        End Get
        Set(ByVal Value As Short)
            m_CalculationMode = Value
        End Set
    End Property

    Public Property DrawPlateOnly() As Boolean
        Get
            DrawPlateOnly = m_DrawPlateOnly
        End Get
        Set(ByVal Value As Boolean)
            m_DrawPlateOnly = Value
        End Set
    End Property


    Public Function Copy(ByRef hWnd As Integer) As Integer

        Copy = Drawing.ClipboardCopyRectangularPicture(Diagram, ghmf, hWnd)

    End Function

    Public Function PrintPicture(Optional ByRef LMarg As Object = Nothing, Optional ByRef RMarg As Object = Nothing, Optional ByRef TMarg As Object = Nothing, Optional ByRef BMarg As Object = Nothing) As Integer
        Diagram.Print()
    End Function
    Public Function SavePictureAs(ByRef iPictureType As eDrawingType, ByRef sFilename As String) As Integer

        Select Case iPictureType
            Case eDrawingType.dtDXF
                SavePictureAs = SaveAsDXF(sFilename)
            Case eDrawingType.dtBMP
                Diagram.Save(sFilename, 0)
            Case eDrawingType.dtPNG
                Diagram.Save(sFilename, 3)
            Case eDrawingType.dtJPEG
                Diagram.Save(sFilename, 2)
            Case eDrawingType.dtGIF
                Diagram.Save(sFilename, 1)
            Case eDrawingType.dtTIFF
                Diagram.Save(sFilename, 4)
            Case eDrawingType.dtWMP
                Diagram.Save(sFilename, 5)
        End Select
    End Function

    Private Function SaveAsDXF(ByRef sDXFFilename As String) As Integer
        Dim sTempMetaFileName As String


        'Save the current value of the metafile filename
        sTempMetaFileName = gsMetaFileName
        gsMetaFileName = sDXFFilename 'output DXF filename


        Drawing.DXF = True
        SaveAsDXF = DrawExchangerDiagram(Drawing, sDXFFilename, Me, gsLeft, gsTop, gsXSize, gsYSize)
        Drawing.DXF = False

        'Restore the original value of the metafile filename
        gsMetaFileName = sTempMetaFileName
    End Function
    Private Function Save() As Integer
    End Function


    Public Function PrintToDeviceContext(ByRef hdcPrint As Integer, ByRef XStart As Single, ByRef yStart As Single, ByRef XSize As Single, ByRef YSize As Single) As Integer
        Drawing.PrintToDeviceContext(hdcPrint, XStart, yStart, XSize, YSize, hMf, 1.0 / OldAspectRatio)
    End Function

    Friend Function ConvertLengthToText(ByRef Length As Single, ByRef OutputUnits As Short) As String
        Dim sValue As String
        Dim e As New ConvertLengthEventArgs(Length, OutputUnits, sValue)
        RaiseEvent ConvertLength(Me, e)
        ConvertLengthToText = e.sValue
    End Function


    Public Sub New()
        MyBase.New()
        InitializeComponent()
        UserControl_Initialize()
        m_bIgnoreShellZoom = False
    End Sub


    Public Function Clear()

        Diagram.Cls()
        Clear = Nothing

    End Function
    Public Sub Refresh()
        Call Clear()
        DisplayExchangerDiagram()

    End Sub

    Private m_bIgnoreShellZoom As Boolean = False

    Private Sub drawingBox_MouseRightButtonDown(sender As Object, e As MouseButtonEventArgs) Handles ZDiagram.MouseRightButtonDown
        If m_bPrinting Then
            Return
        End If
        bExcel = False
        RaiseEvent ExcelEnabled(Me, New ExcelEnabledEventArgs(bExcel))
        If e.RightButton = MouseButtonState.Pressed Then
            RaiseEvent MouseClick(Me, New MouseClickEventArgs(MouseRightButton))
        End If
    End Sub

    Private Sub DrawingBox_OnZoomChangedEvent(oldZoomFactor As Double, newZoomFactor As Double) Handles ZDiagram.ZoomChangedEvent
        ' the zoom is triggered from inside a Drawing user control (does not come from shell /FrameWorkShell)
        ' we first raise a ShellZoomChanged event to the ParentShell (Framework) with the new ZoomFactor
        ' then the shell will change the ZoomFactor in the UC properties => function Zoom(ZoomFactor) is automatically called
        m_bIgnoreShellZoom = True ' just to avoid calling the function Zoom(ZoomFactor) twice
        RaiseEvent ShellZoomChanged(Me, New AspenTech.EDR.Infrastructure.Events.ShellZoomChangedEventArgs(newZoomFactor))
        m_bIgnoreShellZoom = False
    End Sub

    Public ReadOnly Property SupportsZoom As Boolean Implements IShellZoomable.SupportsZoom
        Get
            Return True
        End Get
    End Property

    Public Sub Zoom(oldValue As Double, newValue As Double) Implements IShellZoomable.Zoom
        If m_bIgnoreShellZoom Then
            Return
        End If
        ' the zoom is triggered from the shell (standalone, FrameWorkShell)
        ' we just need to modify the zoomFactor of the diagram here
        Diagram.PreviousZoomFactor = Diagram.CurrentZoomFactor
        Diagram.CurrentZoomFactor = newValue
        Diagram.Zoom(newValue, Diagram.ScreenCenter)
        Diagram.UpdateHorizontalScrollbarInfo()
        Diagram.UpdateVerticalScrollbarInfo()
    End Sub
    Public Sub ZoomToFit() Implements IShellZoomable.ZoomToFit
        Diagram.ResetZoom()
    End Sub
    Public Function GetCurrentZoomFactor() As Double Implements IShellZoomable.GetCurrentZoomFactor
        Return Diagram.CurrentZoomFactor
    End Function

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
