Imports System.Reflection

''' <summary>
''' Closes each message box that the code under test shows on this thread, and keeps its
''' caption and text. A message box runs its own loop, in which this timer ticks.
''' </summary>
Friend Class MessageBoxes
    Implements IDisposable

    Public ReadOnly Shown As New List(Of String)
    Private WithEvents Ticker As New Timer With {.Interval = 50}

    Public Sub New()
        Ticker.Start()
    End Sub

    Private Sub Ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Ticker.Tick
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToArray()
            Dim text As FieldInfo = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text Is Nothing Then Continue For
            Shown.Add(box.Text & ": " & CStr(text.GetValue(box)))
            box.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
    End Sub
End Class
