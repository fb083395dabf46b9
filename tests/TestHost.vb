Imports System.Collections.Generic
Imports System.Reflection
Imports System.Windows.Forms

' Hosts the control on a shown form, as a host program does, and pumps its messages.
Public Class TestHost
    Implements IDisposable

    Public ReadOnly Form As New Form()
    Public ReadOnly Control As New PlotFileViewControl()

    Public Sub New()
        Control.Dock = DockStyle.Fill
        Form.ClientSize = Control.Size
        Form.Controls.Add(Control)
        Form.Show()
        Application.DoEvents()
    End Sub

    Public Shared Function Points(ParamArray xyz() As Double) As List(Of PlotPoint)
        Dim list As New List(Of PlotPoint)
        For i = 0 To xyz.Length - 1 Step 3
            list.Add(New PlotPoint With {.X = xyz(i), .Y = xyz(i + 1), .Concentration = xyz(i + 2)})
        Next
        Return list
    End Function

    Public Function Find(Of T As Control)(name As String) As T
        Return CType(Control.Controls.Find(name, True)(0), T)
    End Function

    Public Function Limits() As Decimal()
        Return {Find(Of NumericUpDown)("numMinZ").Value, Find(Of NumericUpDown)("numMaxZ").Value,
                Find(Of NumericUpDown)("numInterval").Value}
    End Function

    Public Sub SetLimits(min As Decimal, max As Decimal, interval As Decimal)
        Find(Of NumericUpDown)("numMinZ").Value = min
        Find(Of NumericUpDown)("numMaxZ").Value = max
        Find(Of NumericUpDown)("numInterval").Value = interval
    End Sub

    ' Pumps messages for the given time, or until the calculation is drawn when none is given.
    ' Returns the message boxes shown meanwhile, as MessageOf does.
    Public Function WaitForPlot(Optional milliseconds As Integer = 0) As String
        Return MessageOf(
            Sub()
                Dim deadline = DateTime.Now.AddMilliseconds(If(milliseconds > 0, milliseconds, 10000))
                While DateTime.Now < deadline AndAlso (milliseconds > 0 OrElse Control.IsInProgress())
                    Application.DoEvents()
                    Threading.Thread.Sleep(10)
                End While
            End Sub)
    End Function

    ' Runs an action, closing each modal message box it shows; returns their captions and
    ' messages (Mono draws the message itself and keeps it in the field msgbox_text), or Nothing.
    Public Shared Function MessageOf(action As Action) As String
        Dim texts As New List(Of String)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms
                        If f.Modal Then
                            Dim message = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                            texts.Add(f.Text & ": " & CStr(message?.GetValue(f)))
                            f.Close()
                            Exit For
                        End If
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Return If(texts.Count = 0, Nothing, String.Join(" | ", texts))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
    End Sub
End Class
