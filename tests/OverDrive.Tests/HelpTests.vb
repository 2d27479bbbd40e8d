Imports System.Linq

Public Class HelpTests

    ''' <summary>The text the help tip shows now, or Nothing while it is hidden.</summary>
    Private Shared Function ShownHelp(form As Form) As String
        ' ShownHelp checks visibility on the tip's own window rather than on the ToolTip. It joins
        ' title and body with "|" so that a single Assert.Equal covers both.
        Dim tip As ToolTip = CType(GetField(form, "toolTipMain"), ToolTip)
        Dim tipWindow As Control = CType(GetField(tip, "tooltip_window"), Control)
        ' Queued messages are pumped first, so Visible reflects the click that just happened.
        Application.DoEvents()
        If Not tipWindow.Visible Then Return Nothing
        Return tip.ToolTipTitle & "|" & tipWindow.Text
    End Function

    <Fact>
    Public Sub RightButtonHoldsHelpOnAControlAndLeftButtonShowsNone()
        Dim form As Form = StartMainWindow()
        Try
            ' A left press never brings up help. A right press holds the help while the button is
            ' down, and releasing it (down:=False) hides the help again.
            Click(form, MouseButtons.Left, "cmdProcess")
            Assert.Null(ShownHelp(form))
            Click(form, MouseButtons.Right, "cmdProcess")
            Assert.Equal("Process and save...|Click here to process your audio with the chosen effect and save the result to your destination.", ShownHelp(form))
            Click(form, MouseButtons.Right, "cmdProcess", down:=False)
            Assert.Null(ShownHelp(form))
            ' Controls whose help is still to be written pass no text, and show nothing.
            Click(form, MouseButtons.Right, "fraHelpPanel")
            Assert.Null(ShownHelp(form))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EachEffectFrameFillsTheAdvicePanelWithItsOwnAdvice()
        Dim form As Form = StartMainWindow()
        Try
            Dim advice As New List(Of String)
            For Each radioName As String In {"radInterfaceLimiter", "radInterfaceAmp", "radInterfaceRMS", "radInterfaceExpander", "radInterfaceTapeSim", "radInterfaceWidth", "radInterfaceReverb", "radInterfaceClipper", "radInterfaceDither"}
                CType(Ctl(form, radioName), RadioButton).Checked = True
                advice.Add(Ctl(form, "labAdviceHeader1").Text & "|" & Ctl(form, "labAdviceHeader2").Text & "|" & Ctl(form, "labAdviceBody").Text)
            Next
            ' Nine distinct strings means no two of the nine frames share the same headers and
            ' body.
            Assert.Equal(9, advice.Distinct().Count())
            ' Any text containing "Label" would be a label still showing its placeholder wording.
            Assert.DoesNotContain(advice, Function(text) text.Contains("Label"))
        Finally
            form.Close()
        End Try
    End Sub

End Class
