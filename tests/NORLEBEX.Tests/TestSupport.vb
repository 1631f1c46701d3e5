Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers the message boxes that the code under test shows, in order, and records their texts.
''' Beyond the given answers each box gets its default (OK, or the first button).
''' </summary>
Public Class MessageBoxAnswers
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly answers As Queue(Of DialogResult)
    Private WithEvents tmr As New Timer With {.Interval = 50}

    Public Sub New(ByVal ParamArray answers() As DialogResult)
        Me.answers = New Queue(Of DialogResult)(answers)
        tmr.Start()
    End Sub

    Private Sub tmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmr.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                Texts.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.DialogResult = If(answers.Count > 0, answers.Dequeue(), DialogResult.OK)
            End If
        Next
    End Sub

    ''' <summary>All the texts shown, one per line.</summary>
    Public Function AllText() As String
        Return String.Join(vbLf, Texts)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        tmr.Stop()
        tmr.Dispose()
    End Sub
End Class
