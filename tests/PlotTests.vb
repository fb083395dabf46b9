Imports System.Windows.Forms
Imports Xunit

Public Class PlotTests
    <Fact>
    Public Sub DrawingGivesBackItsGraphicsSoAGarbageCollectionDoesNotEndTheProcess()
        Using host As New TestHost()
            host.Control.LoadPlotPoints(TestHost.Points(0, 0, 1, 10, 0, 2, 5, 8, 3), "a.txt")
            host.WaitForPlot()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Using
    End Sub

    <Fact>
    Public Sub CopyLeavesThePlotOnTheClipboard()
        Using host As New TestHost()
            host.Control.LoadPlotPoints(TestHost.Points(0, 0, 1, 10, 0, 2, 5, 8, 3), "a.txt")
            host.WaitForPlot()
            Clipboard.Clear()
            Assert.Contains("Plot successfully copied", TestHost.MessageOf(Sub() host.Click("copyButton")))
            Assert.True(Clipboard.ContainsImage())
        End Using
    End Sub
End Class
