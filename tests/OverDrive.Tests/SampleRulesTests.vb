Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports _OverDrive.modWaveEffects7

''' <summary>
''' The rules beneath the effects and the file handling, called as the program's wrappers call
''' them.
''' </summary>
Public Class SampleRulesTests

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "overdrive-tests", Guid.NewGuid().ToString("N"))

    ''' <summary>Interleaved stereo from one function per channel of the frame index.</summary>
    Private Shared Function Stereo(frames As Integer, left As Func(Of Integer, Double), right As Func(Of Integer, Double)) As Short()
        ' Left samples go to even indices and right samples to odd ones. CShort rounds to the
        ' nearest value and throws beyond the Short range, so the functions passed in stay within
        ' -32768 to 32767.
        Dim samples(frames * 2 - 1) As Short
        For frame As Integer = 0 To frames - 1
            samples(frame * 2) = CShort(left(frame))
            samples(frame * 2 + 1) = CShort(right(frame))
        Next
        Return samples
    End Function

    ''' <summary>A quarter frame late, so that no sample falls exactly on zero.</summary>
    Private Shared Function Sine(amplitude As Double, period As Double) As Func(Of Integer, Double)
        Return Function(frame) amplitude * Math.Sin(2 * Math.PI * (frame + 0.25) / period)
    End Function

    Private Shared Function Channel(samples() As Short, side As Integer) As Double()
        ' This takes every second sample starting at side (0 for left, 1 for right), and divides
        ' by 32768 to give values in -1 to 1.
        Return Enumerable.Range(0, samples.Length \ 2).Select(Function(frame) samples(frame * 2 + side) / 32768.0).ToArray()
    End Function

    Private Shared Function CallPrivate(name As String, args() As Object) As Object
        ' Reflection finds the module by name in frmMain's assembly and invokes a non-public
        ' shared method. ByRef arguments are written back into args, which the fnFractals check
        ' below relies on.
        Return GetType(_OverDrive.frmMain).Assembly.GetType("_OverDrive.modWaveEffects7").GetMethod(name, BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, args)
    End Function

    <Fact>
    Public Sub ConversionKeepsTheWholeFramesOfASourceWithATrailingPart()
        ' Five bytes of 8-bit stereo make two whole frames, and the trailing 200 is dropped. 255
        ' and 0 map to the Short extremes, and 128 maps to 128.
        Dim eightBit() As Byte = {128, 255, 0, 128, 200}
        Assert.Equal(New Short() {128, 32767, -32768, 128}, _OverDrive.modWaveConvert7.fnConvertTo16x2(eightBit, _OverDrive.modWaveConvert7.enuBitDepth.a_08_Bit, _OverDrive.modWaveConvert7.enuChannels.b_Stereo))
        Dim sixteenBit() As Byte = {1, 2, 3, 4, 5, 6}
        ' A 16-bit stereo frame takes four bytes, so of six bytes only the first four count. They
        ' are read low byte first: 1 and 2 give &H201, and 3 and 4 give &H403.
        Assert.Equal(New Short() {&H201, &H403}, _OverDrive.modWaveConvert7.fnConvertTo16x2(sixteenBit, _OverDrive.modWaveConvert7.enuBitDepth.b_16_Bit, _OverDrive.modWaveConvert7.enuChannels.b_Stereo))
    End Sub

    <Fact>
    Public Sub FilesArePaddedToWholeBlocksAndReadFromTheFirstAudioByte()
        Directory.CreateDirectory(folder)
        Dim info As New _OverDrive.modWaveFile7.udtWaveFileInformation With {.aNumberOfChannels = 2, .bSampleRate = 44100, .cSignificantBitsPerSample = 16, .hFilePath = Path.Combine(folder, "padded.wav")}
        Dim audio() As Byte = {1, 2, 3, 4, 5, 6, 7, 8, 9}
        ' Nine bytes are padded to 12, which is three whole four-byte blocks, so the file is the
        ' 44-byte header plus 12.
        Assert.True(_OverDrive.modWaveFile7.fnPutRamToFile(audio, info, True, True))
        Assert.Equal(44 + 12, New FileInfo(info.hFilePath).Length)
        Dim song As String = WavFile.Write(Path.Combine(folder, "song.wav"), 1, 0.5, 0.5)
        info.hFilePath = song
        ' Reading four bytes gives the four that follow the 44-byte header.
        Assert.Equal(File.ReadAllBytes(song).Skip(44).Take(4), _OverDrive.modWaveFile7.fnGetFileToRam(info, -1, 4))
    End Sub

    <Fact>
    Public Sub MixedWritingStartsEachNewFileAfresh()
        Directory.CreateDirectory(folder)
        Dim chunk() As Short = Stereo(96, Sine(8000, 24), Sine(4000, 12))
        Dim reused As New _OverDrive.clsWaveFileBuffer7
        Dim fresh As New _OverDrive.clsWaveFileBuffer7
        ' The reused buffer writes first.wav twice and then second.wav twice. A byte match with
        ' fresh.wav shows that nothing from first.wav carries over once the target changes.
        For Each target As String In {"first.wav", "second.wav"}
            reused.fnBuff_BufferPut_Mix(chunk, Path.Combine(folder, target))
            reused.fnBuff_BufferPut_Mix(chunk, Path.Combine(folder, target))
        Next
        fresh.fnBuff_BufferPut_Mix(chunk, Path.Combine(folder, "fresh.wav"))
        fresh.fnBuff_BufferPut_Mix(chunk, Path.Combine(folder, "fresh.wav"))
        Assert.Equal(File.ReadAllBytes(Path.Combine(folder, "fresh.wav")), File.ReadAllBytes(Path.Combine(folder, "second.wav")))
    End Sub

    <Fact>
    Public Sub PeakScanMarksCyclesAndTheLegacyScanClosesEachPartOnItsOwnSamples()
        ' 4410 frames at 44100 Hz make a tenth of a second, which holds 44 full waves of 100
        ' frames each.
        Dim cycles() As Short = Stereo(4410, Sine(16000, 100), Sine(16000, 100))
        Assert.Equal(udtBumpStyle.a_CyclePosNeg, fnPeakScan(cycles, 44100, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, True)(0).e_yStyle)

        ' Left: 100, 200, -100, -200, 300, 300. The first part holds the first two samples.
        Dim steps() As Short = {100, 0, 200, 0, -100, 0, -200, 0, 300, 0, 300, 0}
        Dim parts() As udtPeak = fnPeakScanLegacy(steps, 44100)
        ' b_xTo counts interleaved positions, so 2 is the second left sample.
        Assert.Equal(2, parts(0).b_xTo)
        ' Worked through: 100/32767 is about 0.00305 and 200/32767 is about 0.00610, which gives
        ' an RMS of about 0.00483.
        Assert.Equal(Math.Sqrt(((100 / 32767.0) ^ 2 + (200 / 32767.0) ^ 2) / 2), parts(0).f_yRms, 6)

        ' Quiet audio broken by short runs of zeros: one sample of 1000 or -1000 in every three
        ' frames.
        Dim quiet() As Short = Stereo(3000, Function(frame) If(frame Mod 3 = 0, If(frame Mod 6 = 0, 1000, -1000), 0), Function(frame) 0)
        parts = fnPeakScanLegacy(quiet, 44100)
        Assert.True(UBound(parts) > 100)
        ' A part holding one 1000 sample and one zero would give about 0.0216, outside the 0.002
        ' allowed around 0.0305. So every part holds either only zeros or only ±1000 samples.
        Assert.All(parts, Sub(part) Assert.True(part.f_yRms = 0 OrElse Math.Abs(part.f_yRms - 1000 / 32767.0) < 0.002, part.f_yRms.ToString()))
    End Sub

    <Fact>
    Public Sub TempoAndWaveLengthReadTheirOwnChannel()
        ' Left waves last 100 frames and right ones 25, so 200 and 50 interleaved positions.
        Dim waves() As Short = Stereo(2000, Sine(10000, 100), Sine(10000, 25))
        ' The length is counted in interleaved positions, which is twice the period in frames.
        Assert.Equal(200.0, CDbl(CallPrivate("fnWaveLength", {waves, udtChannelSelect.a_Only_Channel_Left})))
        Assert.Equal(50.0, CDbl(CallPrivate("fnWaveLength", {waves, udtChannelSelect.b_Only_Channel_Right})))

        ' Under a minute the items are tiled for the search and cut back, also when the search
        ' finds no candidate.
        Dim items(10) As udtPeak
        ' Item 0 carries only the style. Items 1 to 10 each cover 882 interleaved positions, which
        ' is 441 frames or 10 ms at 44100 Hz, so the whole run lasts 0.1 s.
        items(0).e_yStyle = udtBumpStyle.a_CyclePosNeg
        For index As Integer = 1 To 10
            items(index).a_xFrom = (index - 1) * 882
            items(index).b_xTo = index * 882 - 2
        Next
        ' The items are passed inside an array so the rewritten ones can be read back from
        ' args(0).
        Dim args() As Object = {items, 44100, 2}
        CallPrivate("fnFractals", args)
        Dim marked() As udtPeak = CType(args(0), udtPeak())
        ' The tiling is cut back to the original upper bound of 10, and item 5 comes back marked.
        Assert.Equal(10, UBound(marked))
        Assert.True(marked(5).i_isPip)
    End Sub

    <Fact>
    Public Sub EffectsKeepTheirChannelsAndLevels()
        ' Narrowing toward the centre brings both sides to the same level.
        Dim wide() As Short = Stereo(44100, Sine(12000, 100), Sine(12000, 37))
        Dim narrowed() As Short = fnStereoWidth(wide, 0.25)
        ' The RMS of both sides must agree to two decimals.
        Assert.Equal(WavFile.Rms(Channel(narrowed, 0)), WavFile.Rms(Channel(narrowed, 1)), 2)

        ' A left-only fade of 100 frames leaves the right side as it was.
        Dim clip() As Short = Stereo(100, Sine(10000, 20), Sine(9000, 10))
        Dim faded() As Short = fnFadeOut(clip, udtLxR.a_LeftOnly)
        Assert.Equal(Channel(clip, 1), Channel(faded, 1))
        Assert.NotEqual(Channel(clip, 0), Channel(faded, 0))

        ' Boosting both sides: a right side already at full scale stays as it is.
        Dim halfLoud() As Short = Stereo(4410, Sine(8000, 100), Function(frame) If((frame \ 50) Mod 2 = 0, 32767, -32768))
        Dim boosted() As Short = fnVolumeChangeModified(halfLoud, 2.0, True, False, False, 44100, udtLxR.b_BothSides)
        Assert.Equal(Channel(halfLoud, 1), Channel(boosted, 1))
        ' The left side's peak must grow beyond 1.5 times its input peak.
        Assert.True(Channel(boosted, 0).Max() > 1.5 * Channel(halfLoud, 0).Max())

        ' Half a second at 165 BPM is longer than one beat's delay but shorter than two.
        Dim halfSecond() As Short = Stereo(22050, Sine(10000, 100), Sine(10000, 50))
        ' At 165 BPM a beat lasts 60/165, about 0.364 s, so half a second sits between one and two
        ' beats. The output keeps the input's length.
        Assert.Equal(halfSecond.Length, fnReverbModified(halfSecond, 44100, 165, 165, 0.5).Length)
    End Sub

    <Fact>
    Public Sub AGraphOfFewerValuesThanColumnsIsDrawn()
        Dim values() As Double = Enumerable.Range(0, 600).Select(Function(index) 0.5 + 0.4 * Math.Sin(index / 20.0)).ToArray()
        ' 600 values are drawn on an 800 by 200 bitmap, so there are fewer values than columns.
        Using graph As System.Drawing.Bitmap = New _OverDrive.clsWaveImage7().fnGfx_BmpRamPlot(values, False, 800, 200)
            Dim lit As Integer = 0
            ' Columns 5, 15 and so on to 795 are sampled, 80 in all. Each must hold a pixel
            ' brighter than 0.5, so the line spans the full width with no gap at that spacing.
            For column As Integer = 5 To graph.Width - 5 Step 10
                Dim x As Integer = column
                If Enumerable.Range(0, graph.Height).Any(Function(row) graph.GetPixel(x, row).GetBrightness() > 0.5) Then lit += 1
            Next
            Assert.Equal(80, lit)
        End Using
    End Sub

End Class
