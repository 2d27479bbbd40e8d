Imports System.IO
Imports System.Linq

Public Class PreviewTests

    ''' <summary>
    ''' Every test gets its own folder under the temp path, named by a new GUID, so files from
    ''' different tests and runs never meet.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "overdrive-tests", Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' The mixer held in wgMixer is asked for the volume of the track whose index the named form
    ''' field holds.
    ''' </summary>
    Private Shared Function Volume(form As Form, trackField As String) As Double
        Dim player As Object = GetField(form, "wgMixer")
        Return CDbl(CallMember(player, "AudioSettingsVolumeGet", GetField(form, trackField)))
    End Function

    Private Shared Function Volumes(form As Form) As Double()
        ' The order is the dry bypass track, then the lowest, middle and highest render. Every
        ' expected array below follows this order.
        Return {Volume(form, "wgMixTrackIndexBypass"), Volume(form, "wgMixTrackIndexEffMin"), Volume(form, "wgMixTrackIndexEffMed"), Volume(form, "wgMixTrackIndexEffMax")}
    End Function

    Private Shared Function PreviewFiles(form As Form) As String()
        ' This uses the same order as Volumes: the dry source segment first, then the three
        ' renders.
        Return {CStr(GetField(form, "tmpWavSrcSegment")), CStr(GetField(form, "tmpWavDst1")), CStr(GetField(form, "tmpWavDst2")), CStr(GetField(form, "tmpWavDst3"))}
    End Function

    <Fact>
    Public Sub PlayRendersThreeStrengthsAndTheSliderCrossfadesThemUntilClosing()
        Dim source As String = WavFile.Write(Path.Combine(folder, "source.wav"), 2, 0.9, 0.7)
        Dim form As Form = StartMainWindow()
        Dim files() As String
        Try
            CallMember(form, "AssignOpenFile", source)
            CType(Ctl(form, "radInterfaceClipper"), RadioButton).Checked = True
            CallMember(form, "cmdGimblePlay_Click", Nothing, EventArgs.Empty)
            ' The files are read after play, since play is what renders them.
            files = PreviewFiles(form)
            Dim dry As WavFile = WavFile.Read(files(0))
            Assert.Equal(2.0, dry.Seconds, 1)
            Dim renders = files.Skip(1).Select(Function(file) WavFile.Read(file)).ToArray()
            For Each render As WavFile In renders
                ' Each render must differ from the dry segment on a good share of its left
                ' samples. The lowest and highest renders must also differ from each other, so the
                ' three strengths are really distinct.
                Assert.True(WavFile.ChangedShare(dry.Samples(0), render.Samples(0), 16) > 0.3)
            Next
            Assert.True(WavFile.ChangedShare(renders(0).Samples(0), renders(2).Samples(0), 16) > 0.3)

            ' The weights of the dry track and the lowest, middle and highest render.
            Dim slider As TrackBar = CType(Ctl(form, "trkParam"), TrackBar)
            ' The minimum gives the lowest render alone and the midpoint gives the middle render
            ' alone. Three quarters sits halfway from the middle to the highest, so each of those
            ' gets 0.5. The maximum gives the highest alone, and the dry track stays at zero
            ' throughout.
            slider.Value = slider.Minimum
            Assert.Equal({0.0, 1.0, 0.0, 0.0}, Volumes(form))
            slider.Value = (slider.Minimum + slider.Maximum) \ 2
            Assert.Equal({0.0, 0.0, 1.0, 0.0}, Volumes(form))
            slider.Value = slider.Minimum + (slider.Maximum - slider.Minimum) * 3 \ 4
            Assert.Equal({0.0, 0.0, 0.5, 0.5}, Volumes(form))
            slider.Value = slider.Maximum
            Assert.Equal({0.0, 0.0, 0.0, 1.0}, Volumes(form))
            ' Type-I moves the slider to a third: between the lowest and the middle render.
            CallMember(form, "cmdGimbleType1_Click", Nothing, EventArgs.Empty)
            Dim mix() As Double = Volumes(form)
            ' The weights still add up to 1 within six decimals. A third of the travel falls
            ' between the lowest and middle renders, so both of them carry weight.
            Assert.Equal(1.0, mix.Sum(), 6)
            Assert.True(mix(1) > 0 AndAlso mix(2) > 0)

            ' The preview's bypass box is tied to the main bypass box, and it moves all the weight
            ' to the dry track.
            CType(Ctl(form, "chkGimbleBypass"), CheckBox).Checked = True
            Assert.True(CType(Ctl(form, "chkBypass"), CheckBox).Checked)
            Assert.Equal({1.0, 0.0, 0.0, 0.0}, Volumes(form))
        Finally
            form.Close()
        End Try
        ' This is checked after Close: closing the window has deleted all four preview files.
        Assert.All(files, Sub(file) Assert.False(IO.File.Exists(file)))
    End Sub

    <Fact>
    Public Sub TransportCallsReachThePlayerAndAChangedSettingBuildsThePreviewAnew()
        Dim source As String = WavFile.Write(Path.Combine(folder, "source.wav"), 1, 0.5, 0.4)
        Dim form As Form = StartMainWindow()
        ' The player reports its transport calls on standard output. Output is captured here and
        ' restored in Finally, so the tests that follow are unaffected.
        Dim printed As New StringWriter
        Dim standardOutput As TextWriter = Console.Out
        Console.SetOut(printed)
        Try
            CallMember(form, "AssignOpenFile", source)
            CallMember(form, "cmdPreviewPlay_Click", Nothing, EventArgs.Empty)
            CallMember(form, "cmdPreviewPause_Click", Nothing, EventArgs.Empty)
            CallMember(form, "cmdGimbleStop_Click", Nothing, EventArgs.Empty)
            ' Only the last three lines are checked, for play, pause and stop in that order;
            ' earlier lines come from building the preview.
            Dim lines() As String = printed.ToString().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Assert.StartsWith("AudioPlayer play:", lines(lines.Length - 3))
            Assert.StartsWith("AudioPlayer pause:", lines(lines.Length - 2))
            Assert.StartsWith("AudioPlayer stop:", lines(lines.Length - 1))
            Dim firstFiles() As String = PreviewFiles(form)
            ' The first printed line names the highest render.
            Assert.Contains(firstFiles(3), lines(0))

            ' Changing the output bit depth drops the ready preview. The next play builds new
            ' files under new names and deletes the old ones.
            CType(Ctl(form, "radOutBit24"), RadioButton).Checked = True
            Assert.False(CBool(GetField(form, "previewIsReady")))
            CallMember(form, "cmdPreviewPlay_Click", Nothing, EventArgs.Empty)
            Assert.NotEqual(firstFiles(1), PreviewFiles(form)(1))
            Assert.All(firstFiles, Sub(file) Assert.False(IO.File.Exists(file)))
        Finally
            Console.SetOut(standardOutput)
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheScrollBarMovesThePreviewSpanWithinTheSource()
        Dim source As String = Path.Combine(folder, "long.wav")
        WavFile.Write(source, 5, 0.5)
        Dim form As Form = StartMainWindow()
        Try
            CallMember(form, "AssignOpenFile", source)
            ' The span is at most 20 seconds, so a 5 second source is previewed whole.
            Assert.Equal("0.0000", Ctl(form, "labChPrevFrom").Text)
            Assert.Equal("5.0000", Ctl(form, "labChPrevTo").Text)
            ' The length field is set straight to 50 seconds, so the 20 second span can now move.
            ' It runs from 0 to 20 at the scroll bar's minimum and from 30 to 50 at its maximum.
            SetField(form, "SourceTimeSeconds", 50.0)
            Dim scroll As HScrollBar = CType(Ctl(form, "scrPreviewLocation"), HScrollBar)
            scroll.Value = scroll.Minimum
            Assert.Equal(0.0, CDbl(Ctl(form, "labChPrevFrom").Text), 1)
            Assert.Equal(20.0, CDbl(Ctl(form, "labChPrevTo").Text), 0)
            scroll.Value = scroll.Maximum
            Assert.Equal(30.0, CDbl(Ctl(form, "labChPrevFrom").Text), 0)
            Assert.Equal(50.0, CDbl(Ctl(form, "labChPrevTo").Text), 1)
            ' The span keeps its full 20 seconds at either end.
            Assert.Equal(20.0, CDbl(GetField(form, "prevLenSeconds")), 0)
        Finally
            form.Close()
        End Try
    End Sub

End Class
