''' <summary>
''' Starts the main window through the program's own start-up and checks that the reverb frame is
''' shown at the template frame's location, with its advice header set and the advice body no longer
''' reading "Label3".
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartShowsTheChosenEffectFrameAndItsAdvice()
        Dim form As Form = StartMainWindow()
        Try
            Dim frame As Control = Ctl(form, "fraIfaceReverb")
            Assert.True(frame.Visible)
            Assert.Equal(Ctl(form, "fraInterfaceTemplate").Location, frame.Location)
            Assert.Equal("Analogue reverb", Ctl(form, "labAdviceHeader1").Text)
            Assert.NotEqual("Label3", Ctl(form, "labAdviceBody").Text)
        Finally
            form.Close()
        End Try
    End Sub

End Class
