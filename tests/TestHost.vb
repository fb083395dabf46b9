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

    Public Function Box(name As String) As NumericUpDown
        Return CType(Control.Controls.Find(name, True)(0), NumericUpDown)
    End Function

    Public Sub Click(name As String)
        CType(Control.Controls.Find(name, True)(0), Button).PerformClick()
    End Sub

    ' Pumps messages until the calculation is drawn, or fails after ten seconds.
    Public Sub WaitForPlot()
        Dim deadline = DateTime.Now.AddSeconds(10)
        While Control.IsInProgress()
            If DateTime.Now > deadline Then Throw New TimeoutException("the plot was not drawn")
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ' Runs an action that shows a modal message box; closes the box and returns its caption and
    ' message (Mono draws the message itself and keeps it in the field msgbox_text).
    Public Shared Function MessageOf(action As Action) As String
        Dim text As String = Nothing
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    If f.Modal Then
                        Dim message = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        text = f.Text & ": " & CStr(message?.GetValue(f))
                        f.Close()
                        timer.Stop()
                        Exit For
                    End If
                Next
            End Sub
        timer.Start()
        action()
        timer.Dispose()
        Return text
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
    End Sub
End Class
