Imports System.IO

Public Class ProcessingTests

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "overdrive-tests", Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Setting a radio runs its handlers. Pumping messages afterwards lets anything they queue
    ''' finish before the test reads the form.
    ''' </summary>
    Private Shared Sub Check(form As Form, radioName As String)
        CType(Ctl(form, radioName), RadioButton).Checked = True
        Application.DoEvents()
    End Sub

    Private Shared Sub Process(form As Form, Optional whileRunning As Action = Nothing)
        ' The process click runs through DialogCloser together with whileRunning. The batch test
        ' uses that action to look at the form and to cancel while work is under way.
        DialogCloser.Run(Sub() CallMember(form, "cmdProcess_Click", Nothing, EventArgs.Empty), whileRunning)
    End Sub

    ''' <summary>Processes the opened source into the destination and reads back what was written.</summary>
    Private Shared Function ProcessInto(form As Form, destination As String) As WavFile
        ' The destination is assigned before processing, and the result is read back from that
        ' same path.
        CallMember(form, "AssignSaveFileAs", destination)
        Process(form)
        Return WavFile.Read(destination)
    End Function

    ''' <summary>
    ''' The first frame that takes the channel choice and that this edition does not restrict to
    ''' lower quality output.
    ''' </summary>
    Private Shared Function CheckUnrestrictedFrame(form As Form) As String
        For Each radioName As String In {"radInterfaceAmp", "radInterfaceLimiter", "radInterfaceRMS", "radInterfaceClipper", "radInterfaceTapeSim"}
            Check(form, radioName)
            ' A true intLoudestByteX marks the frame as restricted, as the 8-bit expectation in
            ' the nine-frame test shows. The first frame with the flag false is left checked and
            ' its name returned.
            If Not CBool(GetField(form, "intLoudestByteX")) Then Return radioName
        Next
        ' Failing here makes the cause plain, instead of letting later bit-depth checks fail on
        ' 8-bit output.
        Throw New InvalidOperationException("every frame is restricted")
    End Function

    <Fact>
    Public Sub OpeningASourceShowsItsAnalysisAndClearingItResetsTheDetails()
        Dim source As String = WavFile.Write(Path.Combine(folder, "source.wav"), 2, 0.5, 0.25)
        Dim form As Form = StartMainWindow()
        Try
            CallMember(form, "AssignOpenFile", source)
            Assert.Equal("0:00:02.0000", Ctl(form, "labDetLength").Text)
            Assert.Equal("16 bits", Ctl(form, "labDetBitdepth").Text)
            Assert.Equal("Stereo", Ctl(form, "labDetChannels").Text)
            Assert.Equal("44100 hz", Ctl(form, "labDetRate").Text)
            Assert.Equal(2.0, CDbl(GetField(form, "SourceTimeSeconds")), 3)
            Dim rmsLeft As Double = CDbl(GetField(form, "SourceRmsLeft"))
            Assert.InRange(rmsLeft, 0.2, 0.3)
            ' The right channel must measure about half the left's RMS, within 0.01 either way.
            Assert.InRange(CDbl(GetField(form, "SourceRmsRight")), rmsLeft / 2 - 0.01, rmsLeft / 2 + 0.01)
            Assert.StartsWith("Left: -", Ctl(form, "labDetRmsLeft").Text)
            ' The louder left channel puts its RMS marker further right than the right channel's
            ' marker.
            Assert.True(Ctl(form, "labDetRmsPosLeft").Left > Ctl(form, "labDetRmsPosRight").Left)
            Assert.Equal("2.0000", Ctl(form, "labChPrevTo").Text)
            Dim slider As TrackBar = CType(Ctl(form, "trkParam"), TrackBar)
            Assert.Equal(0, slider.Minimum)
            Assert.Equal(100, slider.Maximum)

            ' Switching to batch mode clears the single-file details: no bit depth, zero length
            ' and a stored length of zero.
            CType(Ctl(form, "radFileBatch"), RadioButton).Checked = True
            Assert.Equal("No bits", Ctl(form, "labDetBitdepth").Text)
            Assert.Equal("0:00:00.0000", Ctl(form, "labDetLength").Text)
            Assert.Equal(0.0, CDbl(GetField(form, "SourceTimeSeconds")))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ChoosingTheSourceAsDestinationGivesAStampedName()
        Dim source As String = WavFile.Write(Path.Combine(folder, "take_1.wav"), 1, 0.5, 0.5)
        Dim form As Form = StartMainWindow()
        Try
            CallMember(form, "AssignOpenFile", source)
            CallMember(form, "AssignSaveFileAs", source)
            Dim stamped As String = CType(GetField(form, "arrayPathSave"), String())(0)
            ' The stamp is the current year followed by sixteen more digits, placed after the
            ' source name and an underscore. Choosing the source itself as destination still
            ' leaves Process enabled.
            Assert.Matches("take_1_" & Now.Year & "\d{10}\d{6}\.wav$", stamped)
            Assert.True(Ctl(form, "cmdProcess").Enabled)
            ' A stamp is replaced, not stacked, when the stamped file becomes the source.
            File.Copy(source, stamped)
            CallMember(form, "AssignOpenFile", stamped)
            Dim restamped As String = CType(GetField(form, "arrayPathSave"), String())(0)
            ' The pattern needs "take_1_" directly before the last stamp, so a name carrying two
            ' stamps would fail it.
            Assert.Matches("take_1_" & Now.Year & "\d{10}\d{6}\.wav$", restamped)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EachOfTheNineFramesProcessesTheSourceIntoANewFile()
        Dim source As String = WavFile.Write(Path.Combine(folder, "source.wav"), 4, 0.9, 0.8)
        Dim original As WavFile = WavFile.Read(source)
        Dim form As Form = StartMainWindow()
        Try
            CallMember(form, "AssignOpenFile", source)
            For Each radioName As String In {"radInterfaceLimiter", "radInterfaceAmp", "radInterfaceRMS", "radInterfaceExpander", "radInterfaceTapeSim", "radInterfaceWidth", "radInterfaceReverb", "radInterfaceClipper", "radInterfaceDither"}
                Check(form, radioName)
                ' Type-I moves the slider to a third of its travel, so every frame is processed at
                ' the same slider position.
                CallMember(form, "cmdGimbleType1_Click", Nothing, EventArgs.Empty)
                Dim restricted As Boolean = CBool(GetField(form, "intLoudestByteX"))
                Dim result As WavFile = ProcessInto(form, Path.Combine(folder, radioName & ".wav"))
                ' Restricted frames write 8 bits; the rest keep the 16 bits of the source.
                Assert.Equal(If(restricted, 8, 16), result.Bits)
                Assert.Equal(2, result.Channels)
                ' The length must match the source to two decimals, whichever frame ran.
                Assert.Equal(original.Seconds, result.Seconds, 2)
                ' The message names the frame, so a failure shows which effect left its input
                ' unchanged.
                Assert.True(WavFile.ChangedShare(original.Samples(0), result.Samples(0), result.Bits) > 0.3, radioName & " left the samples as they were")
            Next
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub BitDepthChannelsAndTheChannelChoiceShapeTheOutput()
        Dim source As String = WavFile.Write(Path.Combine(folder, "source.wav"), 2, 0.5, 0.4)
        Dim original As WavFile = WavFile.Read(source)
        Dim form As Form = StartMainWindow()
        Try
            CallMember(form, "AssignOpenFile", source)
            CheckUnrestrictedFrame(form)
            ' Each case holds the two radios to check, then the expected bits and channels.
            ' radOutBitSrc keeps the source's 16 bits, radOutChSrc keeps its two channels, and
            ' 8-bit with dither still writes 8 bits.
            Dim cases = {({"radOutBit24", "radOutCh1"}, 24, 1), ({"radOutBit32", "radOutCh2"}, 32, 2), ({"radOutBit08", "radOutChSrc"}, 8, 2), ({"radOutBit08dither", "radOutCh2"}, 8, 2), ({"radOutBitSrc", "radOutCh1"}, 16, 1)}
            For Each outputCase In cases
                Check(form, outputCase.Item1(0))
                Check(form, outputCase.Item1(1))
                ' Each case writes to its own file, named from its two radios, so no case reads
                ' another's output.
                Dim result As WavFile = ProcessInto(form, Path.Combine(folder, outputCase.Item1(0) & outputCase.Item1(1) & ".wav"))
                Assert.Equal(outputCase.Item2, result.Bits)
                Assert.Equal(outputCase.Item3, result.Channels)
            Next

            ' Left only: the right channel passes through, the left one is changed.
            Check(form, "radOutBitSrc")
            Check(form, "radOutChSrc")
            Check(form, "radChanSelectL")
            Dim processed As WavFile = ProcessInto(form, Path.Combine(folder, "left.wav"))
            ' More than half of the left samples must change, while fewer than a quarter of the
            ' right ones may.
            Assert.True(WavFile.ChangedShare(original.Samples(0), processed.Samples(0), 16) > 0.5)
            Assert.True(WavFile.ChangedShare(original.Samples(1), processed.Samples(1), 16) < 0.25)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub BatchProcessesEveryWavIntoTheSaveTreeCopiesTheRestAndStopsOnCancel()
        ' The tree has a.wav and notes.txt in the album folder, and b.wav and cover.txt in its
        ' disc2 subfolder.
        Dim sourceRoot As String = Path.Combine(folder, "album")
        WavFile.Write(Path.Combine(sourceRoot, "a.wav"), 1, 0.5, 0.4)
        WavFile.Write(Path.Combine(sourceRoot, "disc2", "b.wav"), 1, 0.3)
        File.WriteAllText(Path.Combine(sourceRoot, "notes.txt"), "liner notes")
        File.WriteAllText(Path.Combine(sourceRoot, "disc2", "cover.txt"), "cover")
        Dim form As Form = StartMainWindow()
        Try
            Check(form, "radFileBatch")
            CheckUnrestrictedFrame(form)
            ' What cmdOpenFolder_Click does once its dialog returns the folder.
            SetField(form, "folPathOpen", sourceRoot)
            SetField(form, "SourceImagePlotLeft", New _OverDrive.clsWaveImage7)
            SetField(form, "SourceImagePlotRight", New _OverDrive.clsWaveImage7)
            SetField(form, "folPathSave", Path.Combine(folder, "top"))
            Dim lockedWhileRunning As Boolean
            ' While the batch runs, the bit-depth and effect frames must be disabled and Cancel
            ' enabled. Afterwards the bit-depth frame is enabled again.
            Process(form, Sub() lockedWhileRunning = Not Ctl(form, "fraDstBitdepth").Enabled AndAlso Not Ctl(form, "fraInterfaceSelect").Enabled AndAlso Ctl(form, "cmdCancel").Enabled)
            Assert.True(lockedWhileRunning)
            Assert.True(Ctl(form, "fraDstBitdepth").Enabled)
            ' Output lands under the save folder, in a folder named after the source folder.
            ' Without subfolders, a.wav is processed, notes.txt is copied as it is, and disc2 is
            ' never created.
            Dim copy As String = Path.Combine(folder, "top", "album")
            Assert.Equal(1.0, WavFile.Read(Path.Combine(copy, "a.wav")).Seconds, 2)
            Assert.Equal("liner notes", File.ReadAllText(Path.Combine(copy, "notes.txt")))
            Assert.False(Directory.Exists(Path.Combine(copy, "disc2")))
            Dim folderProgress As ProgressBar = CType(Ctl(form, "prgFolderProcess"), ProgressBar)
            ' The folder progress bar ends full.
            Assert.Equal(folderProgress.Maximum, folderProgress.Value)

            ' With subfolders on, disc2 is processed and copied in the same shape, its text file
            ' included.
            CType(Ctl(form, "chkBatchSubs"), CheckBox).Checked = True
            SetField(form, "folPathSave", Path.Combine(folder, "all"))
            Process(form)
            copy = Path.Combine(folder, "all", "album")
            Assert.True(File.Exists(Path.Combine(copy, "a.wav")))
            Assert.Equal(1, WavFile.Read(Path.Combine(copy, "disc2", "b.wav")).Seconds, 2)
            Assert.Equal("cover", File.ReadAllText(Path.Combine(copy, "disc2", "cover.txt")))

            SetField(form, "folPathSave", Path.Combine(folder, "cancelled"))
            ' Cancel is clicked while the batch runs. Neither b.wav nor notes.txt reach the
            ' cancelled copy, and the controls are enabled again.
            Process(form, Sub() CallMember(form, "cmdCancel_Click", Nothing, EventArgs.Empty))
            copy = Path.Combine(folder, "cancelled", "album")
            Assert.False(File.Exists(Path.Combine(copy, "disc2", "b.wav")))
            Assert.False(File.Exists(Path.Combine(copy, "notes.txt")))
            Assert.True(Ctl(form, "fraDstBitdepth").Enabled)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheSliderRangeFollowsTheFrameTheSourceAndTheMode()
        Dim form As Form = StartMainWindow()
        Try
            Dim slider As TrackBar = CType(Ctl(form, "trkParam"), TrackBar)
            Check(form, "radInterfaceClipper")
            ' The clipper's parameter runs from 0.001 to 0.999 while the slider itself stays at 0
            ' to 100, so slider positions are mapped onto that range.
            Assert.Equal(0.001, CDbl(GetField(form, "DestinationParameterMin")))
            Assert.Equal(0.999, CDbl(GetField(form, "DestinationParameterMax")))
            Assert.Equal(0, slider.Minimum)
            Assert.Equal(100, slider.Maximum)

            ' With no source to measure, the amp may boost up to ten times.
            Check(form, "radInterfaceAmp")
            Assert.Equal(10.0, CDbl(GetField(form, "DestinationParameterMax")))

            Check(form, "radInterfaceLimiter")
            Assert.Equal(0.001, CDbl(GetField(form, "DestinationParameterMin")))

            ' The RMS target never stays below the source's RMS, but a batch caps it at 0.3535.
            Check(form, "radInterfaceRMS")
            SetField(form, "SourceRmsLeft", 0.5)
            SetField(form, "SourceRmsRight", 0.45)
            ' The RMS fields are set directly, so SetParamExtremes is called to work the range out
            ' again from them.
            CallMember(form, "SetParamExtremes", CShort(0))
            ' With the louder side at 0.5, the maximum comes out at least 0.5.
            Assert.True(CDbl(GetField(form, "DestinationParameterMax")) >= 0.5)
            Check(form, "radFileBatch")
            CallMember(form, "SetParamExtremes", CShort(0))
            ' In batch mode the cap of 0.3535 applies, even though the fields still hold 0.5 and
            ' 0.45.
            Assert.Equal(0.3535, CDbl(GetField(form, "DestinationParameterMax")))
        Finally
            form.Close()
        End Try
    End Sub

End Class
