Imports System.Drawing
Imports Xunit

Public Class ColorTests
    <Fact>
    Public Sub ColorRGBPacksBlueGreenRedFromHighByteToLow()
        Using control As New ContourPlotControl.PlotFileViewControl()
            Assert.Equal(16744448, control.ColorRGB(Color.FromArgb(0, 128, 255)))
        End Using
    End Sub
End Class
