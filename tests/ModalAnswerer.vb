''' <summary>
''' Answers the modal message boxes and the save dialog that the code under test shows, from a timer on the test's
''' own thread, and records the message boxes' captions and texts and the file name the save dialog proposed.
''' </summary>
Friend Class ModalAnswerer
    Implements IDisposable
    Private ReadOnly m_timer As New Timer With {.Interval = 30}
    Public ReadOnly Captions As New List(Of String)
    Public ReadOnly Texts As New List(Of String)
    ''' <summary>Replies by the start of a message's text; other messages get the default answer.</summary>
    Public ReadOnly Replies As New Dictionary(Of String, DialogResult)
    Public Answer As DialogResult
    ''' <summary>The path the save dialog is answered with; Nothing cancels it.</summary>
    Public SaveAs As String
    Public ProposedFileName As String

    Public Sub New(Optional ByVal answer As DialogResult = DialogResult.OK)
        Me.Answer = answer
        AddHandler m_timer.Tick, AddressOf Tick
        m_timer.Start()
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.Visible).ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                Captions.Add(f.Text)
                Dim textField = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Dim text = If(textField Is Nothing, "", CStr(textField.GetValue(f)))
                Texts.Add(text)
                Dim reply = Replies.FirstOrDefault(Function(r) text.StartsWith(r.Key))
                f.DialogResult = If(reply.Key Is Nothing, Answer, reply.Value)
            ElseIf f.Text = "Save As" OrElse f.Text.StartsWith("Save ") Then
                Dim nameBox = f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                ProposedFileName = nameBox.Text
                If SaveAs Is Nothing Then
                    f.DialogResult = DialogResult.Cancel
                Else
                    nameBox.Text = SaveAs
                    f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save").PerformClick()
                End If
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_timer.Dispose()
    End Sub
End Class
