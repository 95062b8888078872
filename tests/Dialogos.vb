Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Answers the modal windows the code opens while a test runs on this thread: a message box is
''' closed with the given answer and its text kept; any other modal form goes to Ao, if given,
''' and is then closed.
''' </summary>
Public Class Dialogos
    Implements IDisposable

    Public ReadOnly Textos As New List(Of String)
    Public Property Ao As Action(Of Form)
    Private ReadOnly Resposta As DialogResult
    Private WithEvents Relogio As New Timer With {.Interval = 50}

    Public Sub New(Optional resposta As DialogResult = DialogResult.OK)
        Me.Resposta = resposta
        Relogio.Start()
    End Sub

    Private Sub Relogio_Tick(sender As Object, e As EventArgs) Handles Relogio.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Modal OrElse Not f.Visible Then Continue For
            If f.GetType().Name = "MessageBoxForm" Then
                Textos.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.DialogResult = Resposta
            Else
                Ao?.Invoke(f)
                f.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Relogio.Dispose()
    End Sub
End Class
