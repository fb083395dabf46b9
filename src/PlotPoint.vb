''' <summary>
''' One sampled location: X and Y coordinates and its concentration.
''' </summary>
Public Class PlotPoint
    Public X As Double
    Public Y As Double
    Public Concentration As Double
End Class
