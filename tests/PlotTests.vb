Imports System.Drawing
Imports System.Linq
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' WaitForPlot returns Nothing when no message box appeared, so Assert.Null means the calculation
''' finished without one.
''' </summary>
Public Class PlotTests
    ''' <summary>
    ''' Concentrations run from 1 to 5 over X 0 to 98 and Y 0 to 40.
    ''' </summary>
    Private Shared ReadOnly Site As List(Of PlotPoint) =
        TestHost.Points(0, 0, 1, 98, 0, 2, 0, 40, 3, 98, 40, 5, 30, 20, 4)

    <Fact>
    Public Sub LoadKrigesContoursAndFillsTheComputedLimits()
        Using host As New TestHost()
            host.Control.LoadPlotPoints(Site, "/data/site.txt")
            ' LoadPlotPoints returns while the calculation is still running.
            Assert.True(host.Control.IsInProgress())
            Assert.Null(host.WaitForPlot())
            Assert.False(host.Control.IsInProgress())
            Dim limits = host.Limits()
            ' Each limit must lie within half a unit of the lowest and highest concentrations, 1
            ' and 5.
            Assert.InRange(limits(0), 0.5D, 1.5D)
            Assert.InRange(limits(1), 4.5D, 5.5D)
            ' The default interval is a tenth of the range: limits 1 and 5 give 0.4.
            Assert.Equal((limits(1) - limits(0)) / 10, limits(2), 6)
            ' 2500 is 50 by 50, matching the 50 grid columns from 0 to 98 in steps of 2.
            Assert.Equal(2500, host.Find(Of ProgressBar)("ProgressBar1").Maximum)
        End Using
    End Sub

    <Fact>
    Public Sub NegativeEstimatesAreFlooredAtZero()
        Using host As New TestHost()
            ' Two of the three concentrations are negative, yet the minimum limit must be exactly
            ' 0.
            host.Control.LoadPlotPoints(TestHost.Points(0, 0, -4, 10, 0, -2, 5, 8, 3), "a.txt")
            Assert.Null(host.WaitForPlot())
            Assert.Equal(0D, host.Limits()(0))
        End Using
    End Sub

    <Fact>
    Public Sub UpdateKeepsTheTypedLimitsAndDefaultRestoresTheComputedOnes()
        Using host As New TestHost()
            host.Control.LoadPlotPoints(Site, "site.txt")
            host.WaitForPlot()
            Dim computed = host.Limits()
            host.SetLimits(2, 4, 0.5D)
            host.Find(Of Button)("btnRefresh").PerformClick()
            Assert.True(host.Control.IsInProgress())
            Assert.Null(host.WaitForPlot())
            Assert.Equal({2D, 4D, 0.5D}, host.Limits())
            ' Defaults puts back the limits that the first plot computed.
            host.Find(Of Button)("btnDefaults").PerformClick()
            Assert.Null(host.WaitForPlot())
            Assert.Equal(computed, host.Limits())
        End Using
    End Sub

    <Fact>
    Public Sub CopyLeavesThePlotOnTheClipboard()
        Using host As New TestHost()
            host.Control.LoadPlotPoints(Site, "site.txt")
            host.WaitForPlot()
            Clipboard.Clear()
            ' MessageOf closes the confirmation box and returns its caption and text.
            Assert.Contains("Plot successfully copied", TestHost.MessageOf(Sub() host.Find(Of Button)("copyButton").PerformClick()))
            Assert.True(Clipboard.ContainsImage())
        End Using
    End Sub

    <Fact>
    Public Sub CloseDeletesTheNativeObjectsUntilInitCreatesThemAgain()
        Using host As New TestHost()
            host.Control.LoadPlotPoints(Site, "site.txt")
            host.WaitForPlot()
            ' After FClose a load never completes: no message appears within 1500 ms and the
            ' control stays busy until Init runs.
            host.Control.FClose()
            host.Control.LoadPlotPoints(Site, "site.txt")
            Assert.Null(host.WaitForPlot(1500))
            Assert.True(host.Control.IsInProgress())
            host.Control.Init()
            host.Control.LoadPlotPoints(Site, "site.txt")
            Assert.Null(host.WaitForPlot())
            Assert.False(host.Control.IsInProgress())
        End Using
    End Sub

    <Fact>
    Public Sub CancelTakesTheValuesWithoutWaiting()
        Using host As New TestHost()
            host.Control.LoadPlotPoints(Site, "site.txt")
            Assert.True(host.Control.IsInProgress())
            ' CancelThread ends the work at once, and the limits are already filled in.
            host.Control.CancelThread()
            Assert.False(host.Control.IsInProgress())
            Assert.True(host.Limits()(1) > 0)
        End Using
    End Sub

    <Fact>
    Public Sub GridHelpersMeasureTheLoadedPoints()
        Using host As New TestHost()
            Dim xMin, yMin, xMax, yMax, distance As Double
            host.Control.LoadPlotPoints(TestHost.Points(10, 5, 1, 40, 45, 2, 20, 30, 3), "a.txt")
            ' Here X spans 10 to 40 and Y spans 5 to 45.
            host.Control.CalculateMinMaxPointsCoordinates(xMin, yMin, xMax, yMax)
            Assert.Equal({10.0, 5, 40, 45}, {xMin, yMin, xMax, yMax})
            ' The corner-to-corner span of a 30 by 40 box is sqrt(900 + 1600) = 50.
            host.Control.CalculateMaxDistance(distance)
            Assert.Equal(50, distance)
            host.Control.LoadPlotPoints(Site, "site.txt")
            ' Site's columns start at 0 and step by 2, so index 49 is 98.
            host.Control.CreateGrid()
            Assert.Equal(2, host.Control.GldColumnCoord(1) - host.Control.GldColumnCoord(0), 9)
            Assert.Equal(98, host.Control.GldColumnCoord(49), 9)
            ' Red fills the low byte and blue the high byte: 0 + 128*256 + 255*65536 = 16744448.
            Assert.Equal(16744448, host.Control.ColorRGB(Color.FromArgb(0, 128, 255)))
        End Using
    End Sub

    <Fact>
    Public Sub RefusedPointListsAreReported()
        Using host As New TestHost()
            ' A list of one million points and an empty list are each refused with a message box.
            Dim tooMany = Enumerable.Range(0, 1000000).Select(Function(i) New PlotPoint()).ToList()
            Assert.Contains("Too many points (1000000",
                            TestHost.MessageOf(Sub() host.Control.LoadPlotPoints(tooMany, "a.txt")))
            Assert.Contains("Object Kriging can't set data",
                            TestHost.MessageOf(Sub() host.Control.LoadPlotPoints(New List(Of PlotPoint), "a.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub AZeroIntervalOnUpdateIsReported()
        Using host As New TestHost()
            host.Control.LoadPlotPoints(Site, "site.txt")
            host.WaitForPlot()
            ' An interval of 0 makes the refresh end in a message box instead of a silent plot.
            host.SetLimits(1, 4, 0)
            host.Find(Of Button)("btnRefresh").PerformClick()
            Assert.Contains("Function ContourCreate is missing", host.WaitForPlot())
        End Using
    End Sub

    <Fact>
    Public Sub DrawingGivesBackItsGraphicsSoAGarbageCollectionDoesNotEndTheProcess()
        Using host As New TestHost()
            host.Control.LoadPlotPoints(Site, "site.txt")
            host.WaitForPlot()
            ' There is no assertion: the test passes if a forced collection and its finalizers
            ' after a plot leave the process running.
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Using
    End Sub
End Class
