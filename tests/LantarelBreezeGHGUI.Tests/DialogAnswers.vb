''' <summary>
''' Answers the modal dialogs (message boxes, file dialogs, forms) that a shown window opens, in
''' turn, from a timer on the window's thread. A dialog with no answer left is noted in Unexpected
''' and closed.
''' </summary>
Public Class DialogAnswers
    Implements IDisposable

    Public ReadOnly Answers As New Queue(Of Action(Of Form))
    Public Unexpected As String
    Private ReadOnly mTimer As New System.Windows.Forms.Timer With {.Interval = 100}

    Public Sub New()
        AddHandler mTimer.Tick, AddressOf Answer
        mTimer.Start()
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        Dim dialog = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
        If dialog Is Nothing Then Return
        If Answers.Count = 0 Then
            Unexpected &= dialog.Text & ": " & String.Join(" ", AllControls(dialog).OfType(Of Label)().Select(Function(l) l.Text)) & vbNewLine
            dialog.Close()
        Else
            ' Answered after this tick, since a timer does not tick while its handler runs.
            Dim act = Answers.Dequeue()
            dialog.BeginInvoke(Sub() act(dialog))
        End If
    End Sub

    Public Sub AnswerButton(ByVal buttonText As String)
        Answers.Enqueue(Sub(d) Click(d, buttonText))
    End Sub

    ''' <summary>Types the path into a file dialog's name box and presses its Open/Save button.</summary>
    Public Sub AnswerFileDialog(ByVal path As String, ByVal buttonText As String)
        Answers.Enqueue(Sub(d)
                            AllControls(d).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                            Click(d, buttonText)
                        End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Stop()
    End Sub
End Class

Friend Module WindowControls

    Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True).Single(), T)
    End Function

    Sub Click(ByVal dialog As Form, ByVal buttonText As String)
        AllControls(dialog).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = buttonText).PerformClick()
    End Sub

End Module
