Public NotInheritable Class frmAbout

    ' Module level variables
    Private mainOpacityFull As Double
    Private mainOpacityHalf As Double

    ' Restore opacity for main form
    Private Sub frmAbout_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Restore the main form's original opacity
        frmMain.Opacity = mainOpacityFull

    End Sub

    Private Sub AboutBox1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set mainOpacityFull to the current value, set mainOpacityHalf to half
        ' of mainOpacityFull and set the main form to show reduced opacity
        mainOpacityFull = frmMain.Opacity
        ' Half of the value read, not a fixed level: a main form at 0.8 is dimmed to 0.4, and
        ' closing puts back 0.8.
        mainOpacityHalf = mainOpacityFull / 2
        frmMain.Opacity = mainOpacityHalf
        '  Access the assembly info for this application
        '  to determine what data to display in the dialog
        Dim myTitle As String
        '  Title
        If My.Application.Info.Title <> "" Then
            myTitle = My.Application.Info.Title
        Else
            ' With no Title set, the assembly name is used in the caption.
            myTitle = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        Me.Text = String.Format("About {0}", myTitle)
        LabelProductName.Text = My.Application.Info.ProductName
        LabelVersion.Text = String.Format("Version {0}", My.Application.Info.Version.ToString)
        LabelCopyright.Text = My.Application.Info.Copyright
        LabelCompanyName.Text = My.Application.Info.CompanyName
        TextBoxDescription.Text = My.Application.Info.Description
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' Every way of closing raises FormClosing, so the main form's opacity is restored here as
        ' well as on Escape.
        Me.Close()
    End Sub

End Class
