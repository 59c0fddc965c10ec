''' <summary>ValidateString's branches, its message boxes answered by the test.</summary>
Public Class ValidateStringTests
    <Fact>
    Public Sub EmptyInvalidAndInputNamesAreRefusedWithTheirMessages()
        ' The answerer records each message box raised inside this block, in the order raised, so
        ' the test reads captions and texts instead of a user answering.
        Using answerer As New ModalAnswerer()
            Assert.False(ValidateString("", "Output name", "Craters"))
            Assert.False(ValidateString("a.b", "Output name", "Craters"))
            Assert.False(ValidateString("my name", "Output name", "Craters"))
            ' Differs from the input name only in letter case yet is still refused, so that
            ' comparison ignores case.
            Assert.False(ValidateString("CRATERS", "Output name", "Craters"))
            ' Four refused calls leave four captions. Texts(2), from "a.b", is not checked.
            Assert.Equal(4, answerer.Captions.Count)
            Assert.All(answerer.Captions, Sub(c) Assert.Equal("Invalid Parameter", c))
            Assert.Contains("No parameter 'Output name' entered.", answerer.Texts(0))
            Assert.Contains("Avoid using spaces", answerer.Texts(1))
            Assert.Contains("cannot be the same as input file name", answerer.Texts(3))
        End Using
    End Sub

    <Fact>
    Public Sub AValidNameIsAcceptedWithoutAMessage()
        Using answerer As New ModalAnswerer()
            Assert.True(ValidateString("Craters_E1", "Output name", "Craters"))
            ' An empty input name does not block an otherwise valid name.
            Assert.True(ValidateString("Craters_E1", "Output name", ""))
            Assert.Empty(answerer.Captions)
        End Using
    End Sub
End Class
