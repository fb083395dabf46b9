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
End Class
