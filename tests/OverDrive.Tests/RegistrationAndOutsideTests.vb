Imports System.IO
Imports System.Linq

Public Class RegistrationAndOutsideTests

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "overdrive-tests", Guid.NewGuid().ToString("N"))

    Private Shared Function StartsUnregistered() As Boolean
        Dim form As Form = StartMainWindow()
        Try
            ' Both signs must hold to count as unregistered: the title ends in " - unregistered"
            ' and IsLoudestAmplitude is false.
            Return form.Text.EndsWith(" - unregistered") AndAlso Not CBool(GetField(form, "IsLoudestAmplitude"))
        Finally
            form.Close()
        End Try
    End Function

    <Fact>
    Public Sub StartStaysUnregisteredWithNoStoredKeyAndWithAWrongOne()
        ' The cut-off is two seconds back, so files written during start-up are not missed through
        ' coarse file times.
        Dim before As DateTime = DateTime.UtcNow.AddSeconds(-2)
        Assert.True(StartsUnregistered())
        ' The start-up check keeps its state in a file beside the program.
        Dim stored() As String = Directory.GetFiles(Application.StartupPath).Where(Function(file) IO.File.GetLastWriteTimeUtc(file) >= before).ToArray()
        Assert.NotEmpty(stored)
        For Each file As String In stored
            ' Each stored file is overwritten with a wrong key, and start-up must still come up
            ' unregistered.
            IO.File.WriteAllText(file, "1234#ABCDEFGH")
        Next
        Assert.True(StartsUnregistered())
        For Each file As String In stored
            ' With the files gone, start-up again stays unregistered, so a missing state file is
            ' handled too.
            IO.File.Delete(file)
        Next
        Assert.True(StartsUnregistered())
    End Sub

    ''' <summary>
    ''' Puts a recording explorer.exe first on PATH, runs the action and returns what it was asked
    ''' to open.
    ''' </summary>
    Private Function ExplorerOpens(action As Action) As String
        ' ExplorerOpens writes a shell script named explorer.exe that saves its arguments to a
        ' record file, and makes it executable with chmod. It then puts that folder first on PATH,
        ' so the program's launch of explorer reaches the script.
        Dim bin As String = Path.Combine(folder, "bin")
        Directory.CreateDirectory(bin)
        Dim record As String = Path.Combine(folder, "explorer.txt")
        IO.File.WriteAllText(Path.Combine(bin, "explorer.exe"), "#!/bin/sh" & vbLf & "echo ""$*"" > '" & record & "'" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(bin, "explorer.exe")).WaitForExit()
        Dim searchPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", bin & IO.Path.PathSeparator & searchPath)
        Try
            action()
            ' The launch is not awaited, so the record is polled up to 50 times at 100 ms, five
            ' seconds in all. Only a non-empty record counts, and Nothing means no call arrived.
            For attempt As Integer = 1 To 50
                If IO.File.Exists(record) AndAlso IO.File.ReadAllText(record) <> "" Then Return IO.File.ReadAllText(record).Trim()
                Threading.Thread.Sleep(100)
            Next
            Return Nothing
        Finally
            ' PATH and the record are reset in Finally, so the next call starts without an old
            ' record to read.
            Environment.SetEnvironmentVariable("PATH", searchPath)
            IO.File.Delete(record)
        End Try
    End Function

    <Fact>
    Public Sub PlayingAFileAndOpeningAFolderHandTheirPathsToTheShell()
        Dim source As String = WavFile.Write(Path.Combine(folder, "take.wav"), 1, 0.5, 0.5)
        Dim form As Form = StartMainWindow()
        Try
            CallMember(form, "AssignOpenFile", source)
            Assert.Equal(source, ExplorerOpens(Sub() CallMember(form, "picSpkOpen_Click", Nothing, EventArgs.Empty)))
            ' The extension may be written in capitals.
            Dim capitals As String = Path.Combine(folder, "TAKE.WAV")
            ' The path reaches the shell lower-cased, and the file need not exist for that.
            Assert.Equal(capitals.ToLower(), ExplorerOpens(Sub() _OverDrive.modWavePlay7.fnSoundPlay(capitals)))

            CType(Ctl(form, "radFileBatch"), RadioButton).Checked = True
            ' What cmdSaveFolder_Click does once its dialog returns the folder.
            SetField(form, "folPathSave", folder)
            ' The label shows the folder after two spaces, as the folder dialog leaves it. The
            ' shell must still get the folder without them.
            Ctl(form, "labSaveFolder").Text = "  " & folder
            Assert.Equal(folder, ExplorerOpens(Sub() CallMember(form, "labSaveFolder_DoubleClick", Nothing, EventArgs.Empty)))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PurchaseAndAboutWindowsDimTheMainWindowUntilTheyClose()
        Dim form As Form = StartMainWindow()
        Try
            Assert.Equal(1.0, form.Opacity, 2)
            CallMember(form, "picClickablePre_MouseUp", Nothing, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
            Dim purchase As Form = Application.OpenForms.Cast(Of Form)().Single(Function(open) open.Name = "frmWaveRider")
            ' Opening the purchase window halves the main window's opacity.
            Assert.Equal(0.5, form.Opacity, 2)
            ' A left click on the purchase window hands an http address to the shell. It also
            ' hides that window and brings the main window back to full opacity.
            Dim page As String = ExplorerOpens(Sub() CallMember(purchase, "frmWaveRider_MouseClick", Nothing, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)))
            Assert.StartsWith("http", page)
            Assert.False(purchase.Visible)
            Assert.Equal(1.0, form.Opacity, 2)

            ' The about window dims the main window the same way, and its OK button restores full
            ' opacity.
            CallMember(form, "labClickablePost_LinkClicked", Nothing, New LinkLabelLinkClickedEventArgs(New LinkLabel.Link(), MouseButtons.Left))
            Dim about As Form = Application.OpenForms.Cast(Of Form)().Single(Function(open) open.Name = "frmAbout")
            Assert.Equal(0.5, form.Opacity, 2)
            Assert.Equal("OverDrive", Ctl(about, "LabelProductName").Text)
            Assert.StartsWith("Version ", Ctl(about, "LabelVersion").Text)
            CallMember(about, "OKButton_Click", Nothing, EventArgs.Empty)
            Assert.Equal(1.0, form.Opacity, 2)
        Finally
            form.Close()
        End Try
    End Sub

End Class
