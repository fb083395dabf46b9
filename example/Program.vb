Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms
Imports ContourPlotControl

' The host program: shows PlotFileViewControl on a form and plots the points of the file named on
' the command line, a line a point: X, Y and concentration, separated by spaces or commas.
Module Program
    Sub Main(args As String())
        Dim points As New List(Of PlotPoint)
        For Each line In File.ReadAllLines(args(0))
            Dim fields = line.Split({" "c, ","c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If fields.Length >= 3 Then
                points.Add(New PlotPoint With {
                    .X = Double.Parse(fields(0), CultureInfo.InvariantCulture),
                    .Y = Double.Parse(fields(1), CultureInfo.InvariantCulture),
                    .Concentration = Double.Parse(fields(2), CultureInfo.InvariantCulture)})
            End If
        Next

        Dim plot As New PlotFileViewControl With {.Dock = DockStyle.Fill}
        Dim form As New Form With {.Text = "Contour plot", .ClientSize = plot.Size}
        form.Controls.Add(plot)
        AddHandler form.Shown, Sub() plot.LoadPlotPoints(points, args(0))
        AddHandler form.FormClosed, Sub() plot.FClose()
        Application.Run(form)
    End Sub
End Module
