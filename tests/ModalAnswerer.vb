''' <summary>
''' Answers the modal message boxes that the code under test shows, from a timer on the test's own thread,
''' and records their captions and texts.
''' </summary>
Friend Class ModalAnswerer
    Implements IDisposable
    Private ReadOnly m_timer As New Timer With {.Interval = 30}
    Public ReadOnly Captions As New List(Of String)
    Public ReadOnly Texts As New List(Of String)
    Public Answer As DialogResult

    Public Sub New(Optional ByVal answer As DialogResult = DialogResult.OK)
        Me.Answer = answer
        AddHandler m_timer.Tick, AddressOf Tick
        m_timer.Start()
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.GetType().Name = "MessageBoxForm").ToList()
            Captions.Add(f.Text)
            Dim textField = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Texts.Add(If(textField Is Nothing, "", CStr(textField.GetValue(f))))
            f.DialogResult = Answer
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_timer.Dispose()
    End Sub
End Class
