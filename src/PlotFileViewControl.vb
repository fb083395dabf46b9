' A Windows Forms control that interpolates scattered plot points onto a regular grid through a
' native library named "Kriging", then draws the result through a native library named "Contour"
' onto PictureBox1 as filled bands, labelled contour lines, axes and a color scale. LoadPlotPoints
' creates both native objects once, copies the points into the GlardX, GlardY and GlardZ arrays,
' and calls KrigingInThread, which builds the grid, starts the calculation and enables Timer1.
' Each tick polls the library; when it reports completion, FinishKrigingThread pulls the grid
' values into GlardV, CreateContours builds levels and colors, and DrawContours paints. The
' Refresh and Defaults buttons rerun the same path with levels taken from the numeric boxes or
' computed from the grid.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Math
Imports System.Drawing
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Drawing.Drawing2D
Imports System.Threading
Imports System.Collections.Generic

Public Class PlotFileViewControl
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Guards Init so the native Kriging and Contour objects are created only on the first
    ''' LoadPlotPoints call.
    ''' </summary>
    Private m_isInitialized As Boolean
    ''' <summary>
    ''' False makes CreateContours and FinishKrigingThread derive 11 levels from the grid's own min
    ''' and max. True makes CreateContours read min, max and interval from numMinZ, numMaxZ and
    ''' numInterval.
    ''' </summary>
    Private m_useUpdatedLimits As Boolean
    ''' <summary>
    ''' Kept so btnRefresh and btnDefaults can rerun the whole pipeline on the same data.
    ''' </summary>
    Private m_plotPoints As List(Of PlotPoint)
    ''' <summary>
    ''' Only the file-name part of this string is shown, as the top axis title in DrawContours.
    ''' </summary>
    Private m_title As String

    ''' <summary>
    ''' Init must run before ProcessPlotPoints, because GlMaxCount is 0 until InitGridding sets it,
    ''' and any count is &gt;= 0. ProcessPlotPoints must also run before KrigingInThread, which
    ''' reads GlnCount and the point arrays.
    ''' </summary>
    Public Sub LoadPlotPoints(ByVal plotPoints As List(Of PlotPoint), ByVal title As String)
        If m_isInitialized = False Then
            Init()
            m_isInitialized = True
        End If

        m_useUpdatedLimits = False
        Me.m_plotPoints = plotPoints
        Me.m_title = title
        ProcessPlotPoints(m_plotPoints)
        KrigingInThread()
    End Sub

    ''' <summary>
    ''' Native entry points resolved by name from the library "Kriging". Integer results are
    ''' compared with the KRIGING_RC values assigned in InitGridding.
    ''' </summary>
    Public Declare Function KrigingCreate Lib "Kriging" () As Integer

    Public Declare Function KrigingDelete Lib "Kriging" () As Integer

    ''' <summary>
    ''' Takes a count and the first element of each coordinate array ByRef, which hands the native
    ''' side the start of each array.
    ''' </summary>
    Public Declare Function KrigingSetData Lib "Kriging" (ByVal n As Integer, ByRef pX As Double, ByRef pY As Double, ByRef pZ As Double) As Integer

    Public Declare Function KrigingSetRange Lib "Kriging" (ByVal d As Double) As Double

    Public Declare Function KrigingGetRange Lib "Kriging" () As Double

    Public Declare Function KrigingSetModel Lib "Kriging" (ByVal n As Integer) As Integer

    Public Declare Function KrigingGetModel Lib "Kriging" () As Integer

    Public Declare Function KrigingSetSill Lib "Kriging" (ByVal dC0 As Double, ByVal dC1 As Double) As Double

    Public Declare Function KrigingGetSill Lib "Kriging" (ByRef dC0 As Double, ByRef dC1 As Double) As Double

    Public Declare Function KrigingCalculate Lib "Kriging" () As Integer

    Public Declare Function KrigingGetEstimation Lib "Kriging" (ByVal dX As Double, ByVal dY As Double) As Double

    Public Declare Function KrigingCalculateInThread Lib "Kriging" () As Integer

    Public Declare Function KrigingSetGridCoordinate Lib "Kriging" (ByVal nX As Integer, ByRef pX As Double, ByVal nY As Integer, ByRef pY As Double) As Integer

    Public Declare Function KrigingGetCurrentProgress Lib "Kriging" () As Integer

    Public Declare Function KrigingCancel Lib "Kriging" () As Integer

    Public Declare Function KrigingIsFinish Lib "Kriging" () As Integer

    Public Declare Function KrigingGetValues Lib "Kriging" (ByRef aV As Double) As Integer

    Public Declare Function KrigingSetBlockKriging Lib "Kriging" (ByVal n As Integer) As Integer

    Public Declare Function KrigingGetMaxProgressBar Lib "Kriging" () As Integer


    '
    '
    'API Kriging
    '
    '
    Private KRIGING_RC_OK As Integer
    ''' <summary>
    ''' These codes are ordinary fields, not constants. InitGridding fills them, so before that call
    ''' every one of them reads 0.
    ''' </summary>
    Private KRIGING_RC_ERROR As Integer
    Private KRIGING_RC_NO_MEMORY As Integer
    Private KRIGING_RC_EXIST As Integer
    Private KRIGING_RC_NO_EXIST As Integer
    Private KRIGING_MODEL_LINEAR As Integer
    Private KRIGING_MODEL_SPHER As Integer
    Private KRIGING_MODEL_EXPON As Integer
    Private KRIGING_MODEL_GAUSS As Integer
    ''' <summary>
    ''' Set to 1,000,000 by InitGridding. ProcessPlotPoints rejects any list whose count reaches
    ''' this value.
    ''' </summary>
    Private GlMaxCount As Integer
    Private GlnPoints As Integer
    ''' <summary>
    ''' Scratch buffers of 10,001 slots. DrawContours reuses them for the vertices of each polygon
    ''' and each polyline in turn.
    ''' </summary>
    Private GldLineCoordX(10000) As Double
    Private GldLineCoordY(10000) As Double
    ''' <summary>
    ''' Grid axis coordinates, 1,501 slots each. CreateGrid or KrigingInThread fills them, and
    ''' CreateContours and DrawContours read them. InitGridding sets both counts to 50.
    ''' </summary>
    Public GldColumnCoord(1500) As Double
    Public GldRowCoord(1500) As Double
    Public GlnRowCount As Integer
    Public GlnColumnCount As Integer
    ''' <summary>
    ''' GlardV receives column × row grid values, 2,500 for the default 50 by 50 grid.
    ''' GdaContourValues holds the contour levels that CreateContours builds.
    ''' </summary>
    Public GlardV(1000000) As Double
    Public GdaContourValues(1000000) As Double
    ''' <summary>
    ''' Input coordinates and concentration copied from the PlotPoint list. Only the first GlnCount
    ''' entries are meaningful.
    ''' </summary>
    Private GlardX(1000000) As Double
    Private GlardY(1000000) As Double
    Private GlardZ(1000000) As Double
    Private GlnCount As Integer
    ''' <summary>
    ''' The progress bar maximum: the native maximum divided by 100.
    ''' </summary>
    Private GlnMaxProgress As Integer
    ''' <summary>
    ''' Takes a bitmap the size of the parent control from the screen at the parent's Location and
    ''' places it on the clipboard.
    ''' </summary>
    Private Sub copyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles copyButton.Click

        Dim bm As New Bitmap(Parent.Width, Parent.Height)
        Dim gr As Graphics = Graphics.FromImage(bm)
        gr.CopyFromScreen(Parent.Location, New Point(0, 0), Parent.Size)
        Clipboard.SetImage(bm)
        gr.Dispose()

        Call MessageBox.Show("Plot successfully copied", "pDsAUSMOD", _
            MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Copies the points into the fixed arrays. When the list is too large, the method only shows a
    ''' message and leaves both GlnCount and the arrays unchanged, so the KrigingInThread call that
    ''' follows runs on the previous data.
    ''' </summary>
    Private Sub ProcessPlotPoints(ByVal plotList As List(Of PlotPoint))

        Dim x As Integer
        ' With GlMaxCount at 1,000,000, a list of exactly 1,000,000 points is rejected, even
        ' though the arrays have 1,000,001 slots.
        If plotList.Count >= GlMaxCount Then

            MsgBox("Too many points (" & Trim(Str(GlMaxCount)) & _
                "is max)")

        Else
            For x = 0 To plotList.Count - 1
                GlardX(x) = plotList(x).X
                GlardY(x) = plotList(x).Y
                GlardZ(x) = plotList(x).Concentration
            Next

            GlnCount = plotList.Count
        End If
    End Sub


    ''' <summary>
    ''' Assigns the return codes, model numbers, point capacity and default 50 by 50 grid size, then
    ''' creates the native Kriging object. Only KRIGING_RC_ERROR produces a message; OK and EXIST
    ''' are both accepted.
    ''' </summary>
    Public Sub InitGridding()
        '
        ' Const errors
        '
        KRIGING_RC_OK = 0
        KRIGING_RC_ERROR = -1
        KRIGING_RC_NO_MEMORY = -2
        KRIGING_RC_EXIST = 1
        KRIGING_RC_NO_EXIST = 2
        KRIGING_MODEL_LINEAR = 0
        KRIGING_MODEL_SPHER = 1
        KRIGING_MODEL_EXPON = 2
        KRIGING_MODEL_GAUSS = 3
        '
        ' Max point count
        '
        GlMaxCount = 1000000
        GlnCount = 0
        '
        ' Default data for grid
        '
        GlnRowCount = 50
        GlnColumnCount = 50

        ' A missing DLL or entry point raises an exception that On Error routes to ErrorHandler.
        On Error GoTo ErrorHandler
        Dim r As Integer = KrigingCreate()
        If r = KRIGING_RC_OK Then
        ElseIf r = KRIGING_RC_EXIST Then
        ElseIf r = KRIGING_RC_ERROR Then
            MsgBox("Can't create object Kriging")
        End If
        Exit Sub
ErrorHandler:
        MsgBox("Function KrigingCreate is missing")

    End Sub


    ''' <summary>
    ''' Finds the bounding box of the first GlnCount points. It seeds from element 0 and scans from
    ''' 1, so points (2,5) and (7,1) give x 2 to 7 and y 1 to 5. With GlnCount 0 the loop does not
    ''' run, and slot 0 alone defines the box.
    ''' </summary>
    Public Sub CalculateMinMaxPointsCoordinates(ByRef dXmin As Double, ByRef dYmin As Double, ByRef dXmax As Double, ByRef dYmax As Double)

        Dim i As Integer
        '
        ' Min-Max of data
        '
        dXmin = GlardX(0)
        dXmax = GlardX(0)
        dYmin = GlardY(0)
        dYmax = GlardY(0)
        For i = 1 To GlnCount - 1

            If dXmin > GlardX(i) Then
                dXmin = GlardX(i)
            End If

            If dXmax < GlardX(i) Then
                dXmax = GlardX(i)
            End If

            If dYmin > GlardY(i) Then
                dYmin = GlardY(i)
            End If

            If dYmax < GlardY(i) Then
                dYmax = GlardY(i)
            End If

        Next
        '
        ' End
        '
    End Sub


    ''' <summary>
    ''' Returns the diagonal of the points' bounding box. For example, a box 3 wide and 4 high gives
    ''' 5. KrigingInThread uses this value as the kriging range.
    ''' </summary>
    Public Sub CalculateMaxDistance(ByRef dD As Double)

        Dim dXmin, dYmin As Double
        Dim dXmax, dYmax As Double

        CalculateMinMaxPointsCoordinates(dXmin, dYmin, dXmax, dYmax)
        dD = Math.Sqrt((dXmax - dXmin) * (dXmax - dXmin) + (dYmax - dYmin) * (dYmax - dYmin))
        '
        ' End
        '
    End Sub


    ''' <summary>
    ''' Spaces the coordinates evenly so the last one lands on the maximum. For x from 0 to 49 with
    ''' 50 columns the step is 1, giving 0, 1, …, 49. KrigingInThread fills the same arrays with
    ''' equivalent arithmetic inline.
    ''' </summary>
    Public Sub CreateGrid()

        Dim i As Integer
        Dim dXmin, dYmin As Double, dXmax, dYmax As Double
        Dim dStepX, dStepY As Double

        CalculateMinMaxPointsCoordinates(dXmin, dYmin, dXmax, dYmax)

        dStepX = (dXmax - dXmin) / (GlnColumnCount - 1)
        dStepY = (dYmax - dYmin) / (GlnRowCount - 1)
        GldColumnCoord(0) = dXmin
        For i = 1 To GlnColumnCount - 1
            GldColumnCoord(i) = GldColumnCoord(i - 1) + dStepX
        Next
        GldRowCoord(0) = dYmin
        For i = 1 To GlnRowCount - 1
            GldRowCoord(i) = GldRowCoord(i - 1) + dStepY
        Next
        '
        ' End
        '

    End Sub


    '
    'Thread
    '
    <ThreadStaticAttribute()> Private Shared s_inProgress As Boolean

    ''' <summary>
    ''' s_inProgress is set by KrigingInThread and cleared only at the normal end of
    ''' FinishKrigingThread. Because the field is Shared and ThreadStatic, its value is per thread
    ''' and common to every instance on that thread.
    ''' </summary>
    Public Function IsInProgress() As Boolean
        Return s_inProgress
    End Function


    ''' <summary>
    ''' Called from Timer1_Tick on each poll.
    ''' </summary>
    Public Sub CheckThread()

        CheckKrigingThread()

    End Sub


    ''' <summary>
    ''' Values must be collected and contours built before drawing, because DrawContours renders the
    ''' polygons and polylines that CreateContours produced.
    ''' </summary>
    Public Sub FinishThread()
        FinishKrigingThread()
        DrawContours()

    End Sub


    ''' <summary>
    ''' Collects the results and rebuilds the contours, but does not repaint PictureBox1.
    ''' </summary>
    Public Sub CancelThread()

        FinishKrigingThread()

    End Sub

    '
    'End thread
    '
    Public Sub KrigingInThread()

        ' Enables block kriging, passes the data, sets the range to the points' diagonal,
        ' reapplies the library's current model and sill, builds the grid, starts the calculation
        ' and enables the 500 ms Timer1 poll.
        Dim dVarDist As Double
        Dim dC0, dC1 As Double
        Dim dXmin, dYmin As Double
        Dim dXmax, dYmax As Double

        On Error GoTo ErrorHandler
        s_inProgress = True
        '
        ' Block Kriging
        '
        Dim i As Integer

        Dim r As Integer
        KrigingSetBlockKriging(1)
        ' Error codes exit before Timer1 is enabled, so no completion handling follows and
        ' s_inProgress stays True.
        r = KrigingSetData(GlnCount, GlardX(0), GlardY(0), GlardZ(0))
        If r = KRIGING_RC_OK Then
        ElseIf r = KRIGING_RC_ERROR Or r = KRIGING_RC_NO_MEMORY Then
            MsgBox("Object Kriging can't set data")
            Exit Sub
        End If


        r = KRIGING_RC_ERROR
        CalculateMaxDistance(dVarDist)
        ' For points spanning 30 by 40 units, the range becomes 50.
        KrigingSetRange(dVarDist)
        KrigingGetRange()

        ' The model is read and then written back unchanged, so the library keeps whatever model
        ' it currently holds. The sill is treated the same way below.
        r = KrigingGetModel()
        r = KrigingSetModel(r)

        KrigingGetSill(dC0, dC1)
        KrigingSetSill(dC0, dC1)
        '
        ' Set Grid
        '
        Dim dStepX, dStepY, dX, dY As Double
        CalculateMinMaxPointsCoordinates(dXmin, dYmin, dXmax, dYmax)
        ' The step is span / (count − 1). For y from 10 to 59 with 50 rows it is 1.
        dStepX = (dXmax - dXmin) / (GlnColumnCount - 1)
        dStepY = (dYmax - dYmin) / (GlnRowCount - 1)
        dX = dXmin
        ' The loop counter is 1-based, so each coordinate is written to index i − 1.
        For i = 1 To GlnColumnCount
            GldColumnCoord(i - 1) = dX
            dX = dX + dStepX
        Next
        dY = dYmin
        For i = 1 To GlnRowCount
            GldRowCoord(i - 1) = dY
            dY = dY + dStepY
        Next
        r = KrigingSetGridCoordinate(GlnColumnCount, GldColumnCoord(0), GlnRowCount, GldRowCoord(0))
        ' With Option Strict Off, "/" yields a Double that is rounded into the Integer field. For
        ' example, 12,345 becomes 123.45 and is stored as 123.
        GlnMaxProgress = KrigingGetMaxProgressBar / 100
        ProgressBar1.Maximum = GlnMaxProgress
        r = KrigingCalculateInThread()
        ' From here on, each Timer1 tick calls CheckThread until the library reports completion.
        Timer1.Enabled = True
        Timer1.Interval = 500
        ProgressBar1.Minimum = 0
        ProgressBar1.Value = ProgressBar1.Minimum
        ProgressBar1.Visible = True
        Exit Sub
ErrorHandler:
        MsgBox("Function KrigingSetData is missing")

    End Sub


    ''' <summary>
    ''' A result of 1 from KrigingIsFinish means done. Timer1 is disabled before FinishThread, so
    ''' later ticks do not start a second collection.
    ''' </summary>
    Public Sub CheckKrigingThread()

        Dim r As Integer
        r = KrigingIsFinish()
        If r = 1 Then
            Timer1.Enabled = False
            FinishThread()
        Else
            r = KrigingGetCurrentProgress()
            ' The clamp keeps the value within the bar's Maximum when the native progress exceeds
            ' it.
            ProgressBar1.Value = Math.Min(ProgressBar1.Maximum, r)
        End If

    End Sub
    '
    'End thread
    '
    Public Sub FinishKrigingThread()

        ' Reads the grid values, clamps negatives, builds the contours and, in default-limits
        ' mode, fills the numeric boxes from the grid range.
        Dim dMin, dMax As Double
        On Error GoTo ErrorHandler
        KrigingGetValues(GlardV(0))
        Dim i As Integer
        ' The loop reads column × row entries; for example, an estimate of −0.3 becomes 0.
        For i = 0 To GlnColumnCount * GlnRowCount - 1
            If GlardV(i) < 0 Then
                GlardV(i) = 0
            End If
        Next

        ' This must run before ContourGridGetMinMax below, because CreateContours is what loads
        ' the grid into the Contour object.
        CreateContours()

        If (Not m_useUpdatedLimits) Then
            ' Default limits use 11 levels, that is 10 equal intervals. For example, a range of 0
            ' to 5 gives an interval of 0.5. A grid maximum above 10000 exceeds numMaxZ.Maximum.
            ' The assignment then throws and control jumps to ErrorHandler, which leaves
            ' s_inProgress set.
            ContourGridGetMinMax(dMin, dMax)
            numMinZ.Value = dMin
            numMaxZ.Value = dMax
            Dim dDiff As Double = dMax - dMin
            numInterval.Value = dDiff / 10
        End If


        s_inProgress = False
        Exit Sub
ErrorHandler:
        MsgBox("Function KrigingGetValues is invalid")
    End Sub

    ''' <summary>
    ''' Packs a color into a blue-green-red integer. For example, white gives 16,777,215, and
    ''' FromArgb(255, 0, 128, 255) gives 255·65,536 + 128·256 = 16,744,448.
    ''' </summary>
    Public Function ColorRGB(ByVal c As Color) As Integer
        ColorRGB = c.B * 256 * 256 + c.G * 256 + c.R
    End Function


    '
    '
    'API Contour
    '
    '
    Private CONTOUR_RC_OK As Integer
    ''' <summary>
    ''' Assigned at the start of each CreateContours call, not at declaration.
    ''' </summary>
    Private CONTOUR_RC_ERROR As Integer
    Private CONTOUR_RC_NO_MEMORY As Integer
    Private CONTOUR_RC_EXIST As Integer
    Private CONTOUR_RC_NO_EXIST As Integer

    ''' <summary>
    ''' Native entry points resolved by name from the library "Contour". Grid arrays are passed by
    ''' their first element, in the same way as the Kriging calls.
    ''' </summary>
    Public Declare Function ContourSetGrid Lib "Contour" (ByVal nX As Integer, ByVal nY As Integer, ByRef aX As Double, ByRef aY As Double, ByRef aV As Double) As Integer

    Public Declare Function ContourSetGridEx Lib "Contour" (ByVal nX As Integer, ByVal nY As Integer, ByRef aX As Double, ByRef aY As Double, ByRef aV As Double, ByRef aT As Integer) As Integer

    Public Declare Function ContourDelete Lib "Contour" () As Integer

    Public Declare Function ContourCreate Lib "Contour" () As Integer

    Public Declare Function ContourGridGetMinMax Lib "Contour" (ByRef dMin As Double, ByRef dMax As Double) As Integer

    Public Declare Function ContourCalculateContours Lib "Contour" (ByVal nCount As Integer, ByRef aElevations As Double) As Integer

    Public Declare Function ContourGetPolylinesCount Lib "Contour" () As Integer

    Public Declare Function ContourGetPolylineParameters Lib "Contour" (ByVal idx As Integer, ByRef nCount As Integer, ByRef dValue As Double) As Integer

    Public Declare Function ContourGetPolylineVertices Lib "Contour" (ByVal idx As Integer, ByRef nCount As Integer, ByRef aCoordX As Double, ByRef aCoordY As Double) As Integer

    Public Declare Function ContourGetPolygonsCount Lib "Contour" () As Integer

    Public Declare Function ContourGetPolygonsParameters Lib "Contour" (ByVal idx As Integer, ByRef nCount As Integer, ByRef dValue As Double) As Integer

    Public Declare Function ContourGetPolygonColorIndex Lib "Contour" (ByVal idx As Integer) As Integer

    Public Declare Function ContourGetPolygonVertices Lib "Contour" (ByVal idx As Integer, ByRef nCount As Integer, ByRef aCoordX As Double, ByRef aCoordY As Double) As Integer

    Public Declare Function ContourCanvasSetPolygonColorIndex Lib "Contour" (ByVal idxColor As Integer) As Integer

    Public Declare Function ContourCanvasDrawPolygonContour Lib "Contour" (ByVal nCount As Integer, ByRef aCoordX As Double, ByRef aCoordY As Double) As Integer

    Public Declare Function ContourCanvasSetLineColor Lib "Contour" (ByVal color As Integer) As Integer

    Public Declare Function ContourCanvasSetTextColor Lib "Contour" (ByVal color As Integer) As Integer

    Public Declare Function ContourCanvasSetLineWidth Lib "Contour" (ByVal nWidth As Integer) As Integer

    Public Declare Function ContourCanvasSetLabelDistances Lib "Contour" (ByVal nDistaceFromBegin As Integer, ByVal nDistaceBetween As Integer) As Integer

    Public Declare Function ContourCanvasSetHDC Lib "Contour" (ByVal hDC As Integer) As Integer

    Public Declare Function ContourCanvasSetLimits Lib "Contour" (ByVal dXmin As Double, ByVal dYmin As Double, ByVal dXmax As Double, ByVal dYmax As Double) As Integer

    Public Declare Function ContourCanvasSetLabelValue Lib "Contour" (ByVal dValue As Double) As Integer

    Public Declare Function ContourCanvasDrawContour Lib "Contour" (ByVal nCount As Integer, ByRef dX As Double, ByRef dY As Double) As Integer

    Public Declare Function ContourCanvasSetSize Lib "Contour" (ByVal nWidth As Integer, ByVal nHeight As Integer) As Integer

    Public Declare Function ContourCanvasAddMargins Lib "Contour" (ByVal nX1 As Integer, ByVal nY1 As Integer, ByVal nX2 As Integer, ByVal nY2 As Integer) As Integer

    Public Declare Function ContourCanvasSetFontHeight Lib "Contour" (ByVal nHeight As Integer) As Integer

    Public Declare Function ContourCanvasSetFontFaceName Lib "Contour" (ByVal sName As String) As Integer

    Public Declare Function ContourCanvasSetXYRate Lib "Contour" (ByVal nXYRate As Integer) As Integer

    Public Declare Function ContourCanvasCoordinateX Lib "Contour" (ByVal lPixelX As Integer) As Double

    Public Declare Function ContourCanvasCoordinateY Lib "Contour" (ByVal lPixelY As Integer) As Double

    Public Declare Function ContourCanvasPixelX Lib "Contour" (ByVal dX As Double) As Integer

    Public Declare Function ContourCanvasPixelY Lib "Contour" (ByVal dY As Double) As Integer

    Public Declare Function ContourLabelSetTransparent Lib "Contour" (ByVal nCode As Integer) As Integer

    Public Declare Function ContourCanvasSetLabelSuffix Lib "Contour" (ByVal sSuffix As String) As Integer

    Public Declare Function ContourLabelSetDecimalPlace Lib "Contour" (ByVal nDecimalPlace As Integer) As Integer

    Public Declare Function ContourCreateClipRegion Lib "Contour" () As Integer

    Public Declare Function ContourDeleteClipRegion Lib "Contour" () As Integer

    Public Declare Function ContourAxisAdd Lib "Contour" (ByVal sAxeType As String) As Integer

    Public Declare Function ContourAxisDraw Lib "Contour" () As Integer

    Public Declare Function ContourAxisSetTitle Lib "Contour" (ByVal nAxe As Integer, ByVal sAxeType As String) As Integer

    Public Declare Function ContourAxisSetFontFaceName Lib "Contour" (ByVal nAxe As Integer, ByVal sFontName As String) As Integer

    Public Declare Function ContourAxisSetFontHeight Lib "Contour" (ByVal nAxe As Integer, ByVal nFontHeight As Integer) As Integer

    Public Declare Function ContourAxisSetLongTick Lib "Contour" (ByVal nAxe As Integer, ByVal nYes As Integer) As Integer

    Public Declare Function ContourAxisSetAutoTicks Lib "Contour" (ByVal nAxe As Integer, ByVal nYes As Integer) As Integer

    Public Declare Function ContourAxisSetTicks Lib "Contour" (ByVal nAxe As Integer, ByVal dFirst As Double, ByVal dStep As Double, ByVal nCount As Integer) As Integer

    Public Declare Function ContourAxisSetAutoDecimalPlace Lib "Contour" (ByVal nAxe As Integer, ByVal nYes As Integer) As Integer

    Public Declare Function ContourAxisSetDecimalPlace Lib "Contour" (ByVal nAxe As Integer, ByVal nPlace As Integer) As Integer

    Public Declare Function ContourAxisCalculate Lib "Contour" () As Integer

    Public Declare Function ContourAxisSimpleDraw Lib "Contour" () As Integer

    Public Declare Function ContourAxisSetTitleFontFaceName Lib "Contour" (ByVal nAxe As Integer, ByVal sFontName As String) As Integer

    Public Declare Function ContourAxisSetTitleFontHeight Lib "Contour" (ByVal nAxe As Integer, ByVal nFontHeight As Integer) As Integer

    Public Declare Function ContourAxisSetTitleColor Lib "Contour" (ByVal nAxe As Integer, ByVal color As Integer) As Integer

    Public Declare Function ContourColorScaleCreate Lib "Contour" () As Integer

    Public Declare Function ContourColorScaleSetColorCount Lib "Contour" (ByVal nCount As Integer) As Integer

    Public Declare Function ContourColorScaleSetLimits Lib "Contour" (ByVal dMin As Double, ByVal dMax As Double) As Integer

    Public Declare Function ContourColorScaleSetFontFaceName Lib "Contour" (ByVal sFontName As String) As Integer

    Public Declare Function ContourColorScaleSetFontHeight Lib "Contour" (ByVal nFontHeight As Integer) As Integer

    Public Declare Function ContourColorScaleDraw Lib "Contour" () As Integer

    Public Declare Function ContourColorScaleSetLabelSuffix Lib "Contour" (ByVal sSuffix As String) As Integer

    Public Declare Function ContourColorScaleSetColor Lib "Contour" (ByVal idx As Integer, ByVal color As Integer) As Integer

    Public Declare Function ContourColorScaleSetMinMaxColors Lib "Contour" (ByVal colorMin As Integer, ByVal colorMax As Integer) As Integer

    Public Declare Function ContourColorScaleSetColorValue Lib "Contour" (ByVal idx As Integer, ByVal dValue As Double) As Integer

    Public Declare Function ContourColorScaleSetDecimalPlace Lib "Contour" (ByVal n As Integer) As Integer

    Public Declare Function ContourColorScaleSetShowItemBoundaries Lib "Contour" (ByVal nYes As Integer) As Integer


    ''' <summary>
    ''' Creates the Kriging object through InitGridding, then the Contour object. The RC values here
    ''' are locals, separate from the CONTOUR_RC fields.
    ''' </summary>
    Public Sub Init()

        InitGridding()
        Dim RC_OK As Integer
        RC_OK = 0
        Dim RC_ERROR As Integer
        RC_ERROR = -1
        Dim r As Integer
        On Error GoTo ErrorHandler
        r = ContourCreate()
        If r = RC_OK Then
        ElseIf r = RC_ERROR Then
            MsgBox("Can't create object Contour")
        End If
        Exit Sub

ErrorHandler:
        MsgBox("Function ContourCreate is missing")
    End Sub


    Public Sub FClose()

        ' m_isInitialized stays True, so a later LoadPlotPoints will not recreate the native
        ' objects.
        KrigingDelete()
        ContourDelete()
    End Sub


    ''' <summary>
    ''' Loads the kriged grid into the Contour object, chooses the levels, computes the contours,
    ''' and builds a color scale of n − 1 bands running from white through shades of blue.
    ''' </summary>
    Public Sub CreateContours()

        Dim dMin, dMax As Double

        CONTOUR_RC_OK = 0
        CONTOUR_RC_ERROR = -1
        CONTOUR_RC_NO_MEMORY = -2
        CONTOUR_RC_EXIST = 1
        CONTOUR_RC_NO_EXIST = 2
        On Error GoTo ErrorHandler
        Dim r, n, i, k As Integer
        Dim dStep As Double
        ' Uses the same column and row counts and coordinates that KrigingInThread passed to the
        ' Kriging library.
        r = ContourSetGrid(GlnColumnCount, GlnRowCount, GldColumnCoord(0), GldRowCoord(0), GlardV(0))
        If r = CONTOUR_RC_OK Then
        ElseIf r = CONTOUR_RC_ERROR Or r = CONTOUR_RC_NO_MEMORY Then
            MsgBox("Object Contour can't create a grid")
            Exit Sub
        ElseIf r = CONTOUR_RC_EXIST Then
        End If

        r = CONTOUR_RC_ERROR

        If (Not m_useUpdatedLimits) Then
            r = ContourGridGetMinMax(dMin, dMax)

            Dim dDiff As Double = dMax - dMin
            n = 11
            ' For a grid from 2 to 7, the step is 0.5 and the levels are 2, 2.5, …, 7.
            dStep = dDiff / (n - 1)
        Else
            dMax = CType(numMaxZ.Value, Double)
            dMin = CType(numMinZ.Value, Double)
            dStep = CType(numInterval.Value, Double)
            ' The level count is rounded to Integer. For example, min 0, max 10 and interval 1
            ' give 11 levels. An interval of 0 makes the quotient infinite, the conversion fails,
            ' and control jumps to ErrorHandler. n must stay within the 1,000,001 slots of
            ' GdaContourValues.
            n = ((dMax - dMin) / (dStep)) + 1
        End If


        ' Level i is dMin + i·dStep. For example, min 0 with interval 2 gives 0, 2, 4, ….
        For i = 0 To n - 1
            GdaContourValues(i) = dMin + i * dStep
        Next
        r = ContourCalculateContours(n, GdaContourValues(0))
        ContourColorScaleCreate()
        ' n levels bound n − 1 bands.
        ContourColorScaleSetColorCount(n - 1)
        ContourColorScaleSetLimits(dMin, dMax)
        ContourColorScaleSetMinMaxColors(&H9999FF, 0)
        Dim increment As Integer
        ' 255 / n is rounded into an Integer. For n = 11 this gives 23, so k runs 255, 232, …, 25
        ' and the green component fades while blue stays at 255.
        increment = 255 / n
        For i = 0 To n - 1

            k = Math.Max(0, 255 - (i * increment))

            ContourColorScaleSetColor(i, ColorRGB(Color.FromArgb(255, 0, k, 255)))

        Next i

        ' Slot 0 is overwritten after the loop, so the lowest band is drawn white.
        ContourColorScaleSetColor(0, ColorRGB(Color.White))
        ContourColorScaleSetDecimalPlace(GetDecimals(dMax))

        Exit Sub

ErrorHandler:
        MsgBox("Function ContourCreate is missing")
    End Sub

    ''' <summary>
    ''' Picks label decimals from the magnitude of the value, for example 0.42 → 3, 7 → 2, 56 → 1
    ''' and 340 → 0.
    ''' </summary>
    Private Function GetDecimals(ByVal dMax As Double) As Integer
        If (Math.Abs(dMax) < 1) Then
            Return 3
        ElseIf (Math.Abs(dMax) < 10) Then
            Return 2
        ElseIf (Math.Abs(dMax) < 100) Then
            Return 1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Paints straight onto PictureBox1 through a Graphics object from CreateGraphics. Such drawing
    ''' is not kept by the control, so a repaint of PictureBox1 can erase it until DrawContours runs
    ''' again.
    ''' </summary>
    Public Sub DrawContours()

        Dim k As Integer

        Dim nCount As Long
        Dim dValue As Double
        Dim axisRight, axisTop, axisBottom, axisLeft As Integer
        ' The default 50 by 50 grid passes; a larger count in either direction skips drawing
        ' entirely.
        If GlnRowCount > 50 Or GlnColumnCount > 50 Then
            Exit Sub
        End If
        Dim g As Graphics = Me.PictureBox1.CreateGraphics
        g.Clear(Color.White)

        ' The handles returned here identify each axis in the font and title calls that follow.
        axisBottom = ContourAxisAdd("bottom")
        axisTop = ContourAxisAdd("top")
        axisLeft = ContourAxisAdd("left")
        axisRight = ContourAxisAdd("right")

        ContourAxisSetFontHeight(axisBottom, 12)
        ContourAxisSetFontHeight(axisTop, 12)
        ContourAxisSetFontHeight(axisLeft, 12)
        ContourAxisSetFontHeight(axisRight, 12)

        ContourAxisSetTitle(axisBottom, "X (metres)")
        ContourAxisSetTitle(axisLeft, "Y (metres)")
        ContourAxisSetTitle(axisTop, Path.GetFileName(m_title))

        ' The native canvas draws through this device context. ReleaseHdc at the end must run
        ' before Dispose.
        ContourCanvasSetHDC(g.GetHdc())
        ContourCanvasSetXYRate(0)
        ContourCanvasSetSize(PictureBox1.Width, PictureBox1.Height)
        ' With r1 at 0, the canvas limits equal the grid extents. A value of 0.1 would trim 10% of
        ' the width and height from each side.
        Dim w1 As Double = GldColumnCoord(GlnColumnCount - 1) - GldColumnCoord(0)
        Dim h1 As Double = GldRowCoord(GlnRowCount - 1) - GldRowCoord(0)
        Dim r1 As Double = 0
        ContourCanvasSetLimits(GldColumnCoord(0) + w1 * r1, GldRowCoord(0) + h1 * r1, GldColumnCoord(GlnColumnCount - 1) - w1 * r1, GldRowCoord(GlnRowCount - 1) - h1 * r1)
        ContourCanvasSetFontFaceName("Times New Roman")
        ContourCanvasSetFontHeight(15)

        ContourCanvasSetLineWidth(0)
        ContourCanvasSetTextColor(ColorRGB(Color.Black))
        ContourCanvasSetLineColor(ColorRGB(Color.Gray))
        ContourColorScaleSetShowItemBoundaries(1)
        ContourColorScaleDraw()
        ContourAxisCalculate()
        ' Uses numMaxZ rather than a computed maximum. In default mode, FinishKrigingThread has
        ' already set numMaxZ to the grid maximum before this runs.
        ContourLabelSetDecimalPlace(GetDecimals(Convert.ToDouble(numMaxZ.Value)))
        ContourCanvasSetTextColor(ColorRGB(Color.Gray))
        ContourCanvasSetLineColor(ColorRGB(Color.Gray))
        '
        ContourCreateClipRegion()
        '
        For k = 0 To ContourGetPolygonsCount() - 1
            GlnPoints = ContourGetPolygonsParameters(k, nCount, dValue)
            Dim colorIndex As Long = ContourGetPolygonColorIndex(k)
            ' Each polygon's vertices overwrite the shared scratch buffers before being drawn.
            ContourGetPolygonVertices(k, nCount, GldLineCoordX(0), GldLineCoordY(0))
            ContourCanvasSetPolygonColorIndex(colorIndex)
            ContourCanvasDrawPolygonContour(nCount, GldLineCoordX(0), GldLineCoordY(0))

        Next
        '
        For k = 0 To ContourGetPolylinesCount() - 1
            GlnPoints = ContourGetPolylineParameters(k, nCount, dValue)
            ContourCanvasSetLabelValue(dValue)
            ' The label value set above applies to the polyline drawn next.
            ContourGetPolylineVertices(k, nCount, GldLineCoordX(0), GldLineCoordY(0))
            ContourCanvasDrawContour(nCount, GldLineCoordX(0), GldLineCoordY(0))

        Next

        ContourDeleteClipRegion()
        ContourCanvasSetLineWidth(0)

        ContourAxisSimpleDraw()
        g.ReleaseHdc()
        g.Dispose()

    End Sub



    ''' <summary>
    ''' Fires every 500 ms once KrigingInThread enables the timer.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        CheckThread()
    End Sub

    ''' <summary>
    ''' Reruns the full pipeline, including a new kriging pass on the same points, with levels taken
    ''' from the numeric boxes.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        If (Not Me.m_plotPoints Is Nothing) Then
            Me.m_useUpdatedLimits = True
            Me.ProcessPlotPoints(Me.m_plotPoints)
            Me.KrigingInThread()
        End If
    End Sub

    ''' <summary>
    ''' Reruns the full pipeline with levels recomputed from the grid, which also overwrites the
    ''' numeric boxes.
    ''' </summary>
    Private Sub btnDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefaults.Click
        If (Not Me.m_plotPoints Is Nothing) Then
            Me.m_useUpdatedLimits = False
            Me.ProcessPlotPoints(Me.m_plotPoints)
            Me.KrigingInThread()
        End If
    End Sub
End Class
