''' <summary>
''' Dims the main form to half its opacity while this form is open and restores it on close. The
''' load step also swaps the "[name]" placeholder in two labels for the product name. A click on the
''' form or any of its labels runs fnUgWaveRider, which builds a command line from fnStereoFromMono
''' results and the product name, starts it with Shell, then closes this form.
''' </summary>
Public Class frmWaveRider
    ''' <summary>
    ''' Main form opacity captured at load; the closing handler puts it back, so Load must run
    ''' before FormClosing.
    ''' </summary>
    Dim mainOpacityFull As Double
    Dim mainOpacityHalf As Double
    Private Sub frmWaveRider_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mainOpacityFull = frmMain.Opacity
        ' For example, a main opacity of 0.9 becomes 0.45 while this form is shown.
        mainOpacityHalf = mainOpacityFull / 2
        frmMain.Opacity = mainOpacityHalf

        ' CompareMethod.Text makes the match case-insensitive, so "[NAME]" is replaced too.
        Me.labSlogan.Text = Replace(Me.labSlogan.Text, "[name]", Me.ProductName, , , CompareMethod.Text)
        Me.labAbout.Text = Replace(Me.labAbout.Text, "[name]", Me.ProductName, , , CompareMethod.Text)
    End Sub

    Private Sub frmWaveRider_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Restores the value saved at load rather than assuming full opacity, so a main form that
        ' was already partly transparent keeps its setting.
        frmMain.Opacity = mainOpacityFull
    End Sub

    Private Sub frmWaveRider_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        fnUgWaveRider()
    End Sub
    Private Sub fnUgWaveRider()
        Dim strBrowserCommand, strUnsafeUrl, strWaveRiderPathEXE As String
        strWaveRiderPathEXE = Application.ProductName
        ' The whole string, product name included, is lowercased after the three parts are joined.
        strUnsafeUrl = LCase(fnStereoFromMono("05O,pl%Ikjk(3\p\\\00+U{{V") & strWaveRiderPathEXE & fnStereoFromMono("k?3V,2-U0"))
        strBrowserCommand = fnStereoFromMono("klkp2k2O*Ulk")
        ' A single space separates the program from its argument, because Shell receives one
        ' command-line string.
        strBrowserCommand = strBrowserCommand & " " & strUnsafeUrl
        Shell(strBrowserCommand, AppWinStyle.MaximizedFocus)
        ' Closing raises FormClosing, which restores the main form's opacity.
        Me.Close()
    End Sub

    ''' <summary>
    ''' This and every later label handler only forward to fnUgWaveRider, so the whole form acts as
    ''' one click target.
    ''' </summary>
    Private Sub labAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles labAbout.Click
        fnUgWaveRider()
    End Sub

    Private Sub labInstructions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles labInstructions.Click
        fnUgWaveRider()
    End Sub

    Private Sub labSlogan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles labSlogan.Click
        fnUgWaveRider()
    End Sub

    Private Sub lab01Head_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lab01Head.Click
        fnUgWaveRider()
    End Sub

    Private Sub lab01Main_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lab01Main.Click
        fnUgWaveRider()
    End Sub

    Private Sub lab01Foot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lab01Foot.Click
        fnUgWaveRider()
    End Sub

    Private Sub lab02Head_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lab02Head.Click
        fnUgWaveRider()
    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click
        fnUgWaveRider()
    End Sub

    Private Sub lab02Foot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lab02Foot.Click
        fnUgWaveRider()
    End Sub

    Private Sub lab03Head_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lab03Head.Click
        fnUgWaveRider()
    End Sub

    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.Click
        fnUgWaveRider()
    End Sub

    Private Sub lab03Foot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lab03Foot.Click
        fnUgWaveRider()
    End Sub

    Private Sub lab01bubble_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lab01bubble.Click
        fnUgWaveRider()
    End Sub

    Private Sub lab02bubble_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lab02bubble.Click
        fnUgWaveRider()
    End Sub

    Private Sub lab03bubble_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lab03bubble.Click
        fnUgWaveRider()
    End Sub
End Class
