''' <summary>
''' Gives consumer code a set of entry points over the wave processing routines, each catching its
''' own errors and returning a fixed fallback value (usually 0) instead of raising. The file effects
''' share one pattern: fnWrap_FileInfo supplies the source sample rate, and two clsWaveFileBuffer7
''' objects get the same block length. A loop then reads blocks at a fractional position until it
''' reaches 1, runs the block through one or more processing functions, and writes the result to the
''' destination. The only shared state is booIsCancelled. Each long operation clears it at its start
''' and checks it after pumping messages on a progress change, so a cancel request must arrive from
''' an event handler during that pump.
''' </summary>
Module modWaveWrapper7

#Region "Wrapper Functions for the Wavelets"


    'Press ?fnWrap_ to access the wrapper functions for use in consumer applications

    'Generic Functions:
    '?fnWrap_IsCancelled_Set
    '?fnWrap_IsCancelled_Get
    '?fnWrap_IsMaxSoundPressure

    'File Handling Functions:
    '?fnWrap_GetFilePathOpen
    '?fnWrap_GetFilePathSave
    '?fnWrap_GetFolderPath
    '?fnWrap_FileSegment
    '?fnWrap_Play
    '?fnWrap_FileInfo

    'Analysis Functions:
    '?fnWrap_RmsScan
    '?fnWrap_PeakScan
    '?fnWrap_BeatsPerMinute
    '?fnWrap_Decibels
    '?fnWrap_Percent
    '?fnWrap_LoudestFactor
    '?fnWrap_LowestCeiling

    'Song Transformation:
    '?fnWrap_FormatConvert

    'Volume:
    '?fnWrap_VolumeTarget
    '?fnWrap_VolumeBoost
    '?fnWrap_VolumeIncrease
    '?fnWrap_VolumeDecrease
    '?fnWrap_VolumeLimit
    '?fnWrap_VolumeCompress
    '?fnWrap_VolumeClip
    '?fnWrap_VolumeNoisegate
    '?fnWrap_VolumeDither

    'Analogue Emulation:
    '?fnWrap_Reverb
    '?fnWrap_StereoWidth
    '?fnWrap_AnalogueTape


    Private booIsCancelled As Boolean
    ''' <summary>
    ''' Sets the module's cancel flag; calling it with no argument clears the flag. Every
    ''' long-running wrapper resets the flag to False when it starts, so a True set before the call
    ''' is lost. To stop a run, set True from UI code that executes during that run's
    ''' Application.DoEvents call.
    ''' </summary>
    Public Sub fnWrap_IsCancelled_Set(Optional ByVal NewValue As Boolean = False)
        On Error GoTo skipWrap
        booIsCancelled = NewValue
        Exit Sub
skipWrap:
        On Error Resume Next
        booIsCancelled = False
    End Sub
    ''' <summary>
    ''' Returns the cancel flag as last set. After a cancelled run the flag stays True until the
    ''' next run or a call to fnWrap_IsCancelled_Set clears it. Most wrappers return 0 whether they
    ''' finished or were cancelled, so reading this afterwards is how a caller can tell the two
    ''' apart.
    ''' </summary>
    Public Function fnWrap_IsCancelled_Get() As Boolean
        On Error GoTo skipWrap
        fnWrap_IsCancelled_Get = booIsCancelled
        Exit Function
skipWrap:
        On Error Resume Next
        Return False
    End Function


    ''' <summary>
    ''' Passes the flag straight to fnPowerIsMaximum and returns its answer; any error also yields
    ''' False, so False covers both a negative answer and a failure.
    ''' </summary>
    Public Function fnWrap_IsMaxSoundPressure(Optional ByVal IsPeakPressure As Boolean = False) As Boolean
        On Error GoTo skipWrap
        fnWrap_IsMaxSoundPressure = fnPowerIsMaximum(IsPeakPressure)
        Exit Function
skipWrap:
        On Error Resume Next
        Return False
    End Function

    ''' <summary>
    ''' Copies a LengthSeconds segment taken at PercentCentre of FileSource, fades both ends and
    ''' writes it to FileDestination. The segment travels through a temporary file:
    ''' fnBuff_FileToFile writes it, fnWrap_FileInfo reads its sample rate, and one read loads all
    ''' of it into memory. The temporary file is deleted before the fades are applied. Returns 0 on
    ''' success and on failure alike.
    ''' </summary>
    Public Function fnWrap_FileSegment(ByRef ParentForm As Windows.Forms.Form, _
                                       Optional ByVal FileSource As String = "", _
                                       Optional ByVal PercentCentre As Double = 0.5, _
                                       Optional ByVal LengthSeconds As Double = 10, _
                                       Optional ByVal FileDestination As String = "", _
                                       Optional ByVal BitDepth As Short = 16, _
                                       Optional ByVal Channels As Short = 2) As Double
        'Note: Ignore samples per channel value (is only used for BEAT DETECTION)
        On Error GoTo skipWrap

        Dim BitDepthS As Short
        Dim ChannelsS As Short
        Dim SampleRate As Integer
        Dim SamplesPerChannel As Integer



        ' The wait cursor set here is restored to Default on both the normal exit and the error
        ' exit.
        ParentForm.Cursor = Cursors.WaitCursor

        'Declare variables and objects...
        Dim cBuffer0 As New clsWaveFileBuffer7
        Dim cBuffer As New clsWaveFileBuffer7
        Dim cBuffer1 As New clsWaveFileBuffer7
        Dim Resources() As Short

        Dim FilesourceTemp As String
        Dim NewAmplitude() As Short
        Dim iReturn As Double
        Dim PlayingTimeSource As String

        ' GetTempFileName creates an empty file with a unique name and returns its path, giving
        ' fnBuff_FileToFile a real wave file location to write the segment into.
        FilesourceTemp = System.IO.Path.GetTempFileName

        'Extract the specified buffer...
        iReturn = cBuffer0.fnBuff_FileToFile(FileSource, FilesourceTemp, PercentCentre, LengthSeconds)
        'Retrieve information

        PlayingTimeSource = ""
        ' Only SampleRate from this call is used afterwards. It comes from the extracted segment
        ' and goes to the final write, so the output keeps the segment's rate while bit depth and
        ' channel count come from the caller's arguments.
        iReturn = fnWrap_FileInfo(FilesourceTemp, BitDepthS, ChannelsS, SampleRate, SamplesPerChannel, PlayingTimeSource)

        ' Reads the segment in one call from position 0 with True as the last argument, the same
        ' form fnWrap_PeakScan uses for a whole-file read.
        Resources = cBuffer.fnBuff_BufferGet(0, FilesourceTemp, True)
        ' The temporary file is removed as soon as its samples are in memory. The error handler
        ' repeats the existence check, so a failure at any point after the temp file was created
        ' still removes it.
        If System.IO.File.Exists(FilesourceTemp) Then
            System.IO.File.Delete(FilesourceTemp)
        End If

        ' The fade-in runs first and its output is faded out, both over both channels with 0 as
        ' the last argument; the result goes back into Resources, which is what gets written.
        NewAmplitude = fnFadeIn(Resources, udtLxR.b_BothSides, 0)

        Resources = fnFadeOut(NewAmplitude, udtLxR.b_BothSides, 0)

        ' Deleting any existing destination first means the single fnBuff_BufferPut call that
        ' follows does not find an older file at that path.
        If System.IO.File.Exists(FileDestination) Then
            System.IO.File.Delete(FileDestination)
        End If

        cBuffer1.fnBuff_BufferPut(Resources, FileDestination, BitDepth, Channels, SampleRate)

        ParentForm.Cursor = Cursors.Default

        Return 0

skipWrap:
        ' Resume Next inside the handler means a failure during cleanup is ignored instead of
        ' reaching the caller, so the cursor reset still runs.
        On Error Resume Next
        If System.IO.File.Exists(FilesourceTemp) Then System.IO.File.Delete(FilesourceTemp)
        ParentForm.Cursor = Cursors.Default
        Return 0
    End Function


    ''' <summary>
    ''' Copies FileSource to FileDestination in half-second blocks. At each time listed in
    ''' InsLocSecs, one block is replaced by a cosine tone scaled to that block's peak and
    ''' crossfaded in and out. The tone frequency is drawn at random from about half to double
    ''' FrequencyHz. InsLocSecs must hold whole seconds in ascending order: entries are matched
    ''' strictly one after another, so a value whose time has already passed blocks every later
    ''' entry. Returns 0 on all paths.
    ''' </summary>
    Public Function fnWrap_EqualizerInsert(ByRef ParentForm As Windows.Forms.Form, _
                                      ByRef ProgressUpdater As Windows.Forms.ProgressBar, _
                                      ByRef InsLocSecs() As Integer, _
                                      Optional ByRef FileSource As String = "", _
                                      Optional ByVal FrequencyHz As Integer = 1764, _
                                      Optional ByVal LevelFactor As Double = 0.5, _
                                      Optional ByRef FileDestination As String = "", _
                                      Optional ByVal BitDepth As Short = 16, _
                                      Optional ByVal Channels As Short = 2) As Double
        'Note: Ignore samples per channel value (is only used for BEAT DETECTION)
        On Error GoTo skipWrap

        Dim BitDepthS As Short
        Dim ChannelsS As Short
        Dim SampleRate As Integer
        Dim SamplesPerChannel As Integer
        ParentForm.Cursor = Cursors.WaitCursor

        Dim MaxLevel As Double
        Dim MaxAmplitude As Short
        Dim BuffSecs As Double

        ' Dim with two names and As New creates a separate new instance for each name, so the
        ' reading buffer and the writing buffer keep their own state.
        Dim cBuff1, cBuff2 As New clsWaveFileBuffer7

        Dim InsIndx As Integer

        Dim nPrv As Integer
        ' The tone buffer starts with one element and is resized to the block length each time a
        ' tone is inserted.
        Dim nChanBuffer(0) As Double
        Dim TotFrac As Double
        Dim RadCycle As Double
        Dim TimeIntvl, IterTime As Double
        Dim n2, n As Integer

        Dim NewAmplitude() As Short

        ' LevelFactor is clamped to 0..1 here and then mapped onto 0.382..1.0. Even 0 gives a tone
        ' at 38.2% of the block peak, and the default 0.5 becomes 0.382 + 0.309 = 0.691.
        If LevelFactor < 0 Then LevelFactor = 0
        If LevelFactor > 1 Then LevelFactor = 1

        LevelFactor = 0.382 + (LevelFactor * 0.618)

        Dim FreqHzLo As Integer
        Dim FreqHzHi As Integer
        Dim InsLenHz As Integer

        Dim iReturn As Double
        Dim i As Integer

        Dim dNextInstr As Double

        Dim PlayingTimeSource As String

        ' The tone range spans an octave on each side: with the default 1764 Hz, FreqHzLo = 882
        ' and FreqHzHi = 3528.
        FreqHzLo = (FrequencyHz \ 2)
        FreqHzHi = FrequencyHz * 2
        InsIndx = 0

        Dim cSample As Double
        Dim PctDone As Integer
        Dim ppPctDone As Integer

        ' dNextInstr is the running time in seconds compared against InsLocSecs; it starts at 0
        ' and grows only when a block is written.
        dNextInstr = 0

        ' Both buffers get the same block length. The destination copies it back from cBuff1's
        ' getter, so the two agree even if the setter adjusts what it was given.
        BuffSecs = 0.5
        cBuff1.fnBuff_BufferSeconds_Set(BuffSecs)
        cBuff2.fnBuff_BufferSeconds_Set(cBuff1.fnBuff_BufferSeconds_Get)

        If System.IO.File.Exists(FileDestination) Then
            System.IO.File.Delete(FileDestination)
        End If

        PlayingTimeSource = ""
        ' SampleRate from here drives the tone frequency clamp, the cosine time step and every
        ' write; if the info read fails it stays 0.
        iReturn = fnWrap_FileInfo(FileSource, BitDepthS, ChannelsS, SampleRate, SamplesPerChannel, PlayingTimeSource)

        ' The bar runs from 0 to 100, so the read position fraction converts directly into a
        ' percentage.
        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum
        ppPctDone = ProgressUpdater.Value

        cSample = 0
        ' The loop ends only when cSample reaches 1 or an error jumps to skipWrap. Nothing in this
        ' method changes cSample, so the read call must advance it.
        Do Until cSample >= 1

            NewAmplitude = cBuff1.fnBuff_BufferGet_Mix(cSample, FileSource)

            ' Nothing is processed or written while cSample is still 0; only blocks read after the
            ' position has moved past zero reach the tone check and the write.
            If cSample > 0 Then

                ' The UBound guard stops matching once every location has been used; an empty
                ' InsLocSecs, whose UBound is -1, skips insertion entirely.
                If InsIndx <= UBound(InsLocSecs) Then
                    ' CInt rounds half to even. For block times 0, 0.25, 0.5, 0.75, 1.0, 1.25 and
                    ' 1.5 the rounded values are 0, 0, 0, 1, 1, 1 and 2. A location matches the
                    ' first block whose rounded time equals it, and later blocks with the same
                    ' value find the index already moved on.
                    If CInt(dNextInstr) = InsLocSecs(InsIndx) Then

                        MaxLevel = fnMaximumScan(NewAmplitude, udtLxR.b_BothSides)
                        ' A block whose peak is 0 is written unchanged and the index does not
                        ' advance, so the same location is tried again on the next block while its
                        ' rounded time still matches.
                        If MaxLevel > 0 Then

                            ' Rnd() returns at least 0 and less than 1, so InsLenHz falls between
                            ' FreqHzLo and FreqHzLo + (FreqHzHi - FreqHzLo + 1); with the defaults
                            ' that is 882 to 3529 Hz.
                            InsLenHz = FreqHzLo + CInt(Math.Round(CDbl(Rnd()) * (FreqHzHi - FreqHzLo + 1), 0))

                            ' The frequency is then held between SampleRate \ 400 and SampleRate \
                            ' 8. At 44100 Hz that is 110 to 5512 Hz, so the default range is not
                            ' cut off there.
                            If InsLenHz < (SampleRate \ 400) Then InsLenHz = (SampleRate \ 400)
                            If InsLenHz > (SampleRate \ 8) Then InsLenHz = (SampleRate \ 8)

                            ' The tone buffer is sized to the block so each output element has a
                            ' tone value at the same index.
                            ReDim nChanBuffer(UBound(NewAmplitude))

                            ' RadCycle is the angular frequency 2πf and TimeIntvl the time between
                            ' sample frames, so cos(RadCycle * IterTime) advances one frame per
                            ' step.
                            RadCycle = (2 * Math.PI) * CDbl(InsLenHz)
                            TimeIntvl = 1 / SampleRate

                            IterTime = 0
                            ' Elements are filled in pairs with the same value and time advances
                            ' once per pair, treating the block as interleaved two-channel frames.
                            ' With an odd element count the final element stays 0.
                            For n = 0 To UBound(nChanBuffer) - 1 Step 2
                                nChanBuffer(n) = Math.Cos(RadCycle * IterTime)
                                nChanBuffer(n + 1) = nChanBuffer(n)
                                IterTime += TimeIntvl
                            Next

                            ' nPrv is the crossfade length in elements: half the block length,
                            ' integer-divided by 100, times 20, which is about 10% of the block.
                            ' For 44100 elements: 44100 \ 2 = 22050, \ 100 = 220, × 20 = 4400.
                            nPrv = (UBound(NewAmplitude) + 1) \ 2 \ 100
                            nPrv = nPrv * 20
                            ' The tone is scaled to the block's own peak times LevelFactor. With
                            ' MaxLevel 0.8 and the default 0.691, 32766 × 0.8 × 0.691 ≈ 18113. A
                            ' product outside the Short range makes CShort raise, which ends the
                            ' whole call in the error handler.
                            MaxAmplitude = CShort(32766 * MaxLevel * LevelFactor)
                            n2 = UBound(nChanBuffer)
                            n = 0
                            For i = 0 To UBound(NewAmplitude)

                                ' n advances one step with i, so this exit only triggers if the
                                ' tone buffer were shorter than the block.
                                If n > n2 Then Exit For

                                ' Over the first nPrv elements the original fades out while the
                                ' tone fades in. At i = 0 the output is all original, at i = nPrv
                                ' all tone, and at i = 2200 with nPrv 4400 each contributes half.
                                If i <= nPrv Then
                                    TotFrac = CDbl(i) / CDbl(nPrv)

                                    NewAmplitude(i) = CShort(NewAmplitude(i) * (1.0# - TotFrac) + (TotFrac * nChanBuffer(n) * MaxAmplitude))
                                    n += 1

                                ElseIf i > (UBound(NewAmplitude) - nPrv) Then

                                    ' The last nPrv elements mirror the lead-in: TotFrac falls to
                                    ' 0 at the final element, so the block ends on the original
                                    ' audio.
                                    TotFrac = CDbl(UBound(NewAmplitude) - i) / CDbl(nPrv)
                                    NewAmplitude(i) = CShort(NewAmplitude(i) * (1.0# - TotFrac) + (TotFrac * nChanBuffer(n) * MaxAmplitude))
                                    n += 1

                                Else
                                    ' Between the two ramps the original samples are discarded and
                                    ' replaced by the scaled tone.
                                    NewAmplitude(i) = CShort(nChanBuffer(n) * MaxAmplitude)
                                    n += 1
                                End If

                            Next

                            ' The next location is considered only after a tone has actually been
                            ' inserted for this one.
                            InsIndx = InsIndx + 1

                        End If
                    End If
                End If
                ' Every block read after the first is written here, changed or not, so blocks
                ' without a tone still reach the destination.
                iReturn = cBuff2.fnBuff_BufferPut_Mix(NewAmplitude, FileDestination, BitDepth, Channels, SampleRate)
                ' The time counter grows by BuffSecs / 2 = 0.25 for each written block.
                dNextInstr += (BuffSecs / 2)

            End If

            ' Percent done is the read position times 100, rounded: cSample 0.237 gives 24. The
            ' bar is updated and messages are pumped only when that whole percent changes. This
            ' method never checks booIsCancelled.
            PctDone = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * cSample, 0))
            If PctDone <> ppPctDone Then

                ProgressUpdater.Value = PctDone
                ppPctDone = PctDone

                System.Windows.Forms.Application.DoEvents()
            End If

        Loop


        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        Return 0

' Whatever failed, the bar is set to its maximum and the cursor restored, so the form does not
' stay in the busy state.
skipWrap:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        Return 0
    End Function

    ''' <summary>
    ''' Hands the path to fnSoundPlay. A False result jumps to the handler, but both exits return 0,
    ''' so the return value says nothing about playback.
    ''' </summary>
    Public Function fnWrap_Play(ByVal FileSource As String) As Double
        On Error GoTo skipWrap

        If fnSoundPlay(FileSource) = False Then GoTo skipWrap

        Return 0

skipWrap:
        On Error Resume Next
        Return 0
    End Function

    ''' <summary>
    ''' Fills a udtWaveFileInformation record through fnGetFileToRam and copies bit depth, channel
    ''' count, sample rate, samples per channel and formatted playing time into the ByRef arguments.
    ''' Returns 0 on every path. On failure, outputs not yet assigned keep what the caller passed
    ''' in. Callers therefore pass fresh locals, and several treat a SampleRate or SamplesPerChannel
    ''' of 0 as an unusable file.
    ''' </summary>
    Public Function fnWrap_FileInfo(ByVal FileSource As String, _
                                    ByRef BitDepth As Short, _
                                    ByRef Channels As Short, _
                                    ByRef SampleRate As Integer, _
                                    ByRef SamplesPerChannel As Integer, _
                                    ByRef PlayingTime As String) As Double
        On Error GoTo skipWrap

        Dim udtFileInfo As udtWaveFileInformation

        ' The path and an empty formatted time are placed in the record before the call; its
        ' fields are read back afterwards, so the call must fill the record it receives.
        udtFileInfo.hFilePath = FileSource
        udtFileInfo.iFormattedTime = ""

        Dim Resources() As Byte   'Initialised array of audio bytes
        Resources = fnGetFileToRam(udtFileInfo, 0, 0, True)  'Slice a chunk from a file into ram

        BitDepth = udtFileInfo.cSignificantBitsPerSample
        Channels = udtFileInfo.aNumberOfChannels
        SampleRate = udtFileInfo.bSampleRate
        ' Samples per channel is the record's total sample count integer-divided by the channel
        ' count, e.g. 88200 \ 2 = 44100. A channel count of 0 gives 0 instead of a division error.
        If Channels > 0 Then
            SamplesPerChannel = udtFileInfo.dNumberOfSamples \ Channels
        Else
            SamplesPerChannel = 0
        End If
        PlayingTime = udtFileInfo.iFormattedTime


        Return 0

skipWrap:
        On Error Resume Next
        Return 0
    End Function

    ''' <summary>
    ''' Reads FileSource block by block. For each block, the percent from fnRmsScan goes into
    ''' VolMapRms and the value it writes to DbVal goes into VolMapAmp. Returns the mean of the
    ''' positive percent entries, and MaxAmp receives the largest VolMapAmp entry, never below 0. On
    ''' error, on cancel, or when no block has a positive percent, both maps become single-zero
    ''' arrays, MaxAmp becomes 0, and 0 is returned.
    ''' </summary>
    Public Function fnWrap_RmsScan(ByRef ParentForm As Windows.Forms.Form, _
                                   ByRef ProgressUpdater As Windows.Forms.ProgressBar, _
                                   ByRef VolMapRms() As Double, _
                                   ByRef VolMapAmp() As Double, _
                                   Optional ByRef FileSource As String = "", _
                                   Optional ByVal Channel As Short = 0, _
                                   Optional ByVal BuffDurationSecs As Double = 10, _
                                   Optional ByRef MaxAmp As Double = 0) As Double
        'Create the buffer and retrieve all the loudest volumes
        On Error GoTo skipWrap

        ParentForm.Cursor = Cursors.WaitCursor

        'Maps the RMS and set the Maximum amplitude for the whole track in 'Maxamp'
        'Estimates the average loudness of Channel left or right, but accounts for quiet parts.
        'See Channel parameter.
        'Increasing the buffer duration will average the loudness over a greater period of time.
        '0.25 seconds is an appropriate default.

        ReDim VolMapRms(0)
        ReDim VolMapAmp(0)

        Dim NextBuff As New clsWaveFileBuffer7
        Dim VolsMappedAmp() As Double
        Dim VolsMappedRms() As Double

        Dim ivc As Double
        Dim DbVal As Double
        Dim fPercent As Double
        Dim iResult As Double

        Dim iCount As Integer

        Dim cBuffer0() As Short

        Dim ix As Integer

        Dim AvgCount As Double
        Dim FileCumulator As Double

        Dim PctDone As Integer
        Dim ppPctDone As Integer

        Dim udtChn As udtLxR

        Dim BitDepth As Short
        Dim Channels As Short

        Dim SampleRate As Integer
        Dim SamplesPerChannel As Integer
        Dim PlayingTimeSource As String

        ' The sign of Channel selects the side: 0 both, negative left only, positive right only.
        ' Most effect wrappers below use the same mapping.
        If Channel = 0 Then
            udtChn = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChn = udtLxR.a_LeftOnly
        Else
            udtChn = udtLxR.c_RightOnly
        End If

        PlayingTimeSource = ""
        iResult = fnWrap_FileInfo(FileSource, BitDepth, Channels, SampleRate, SamplesPerChannel, PlayingTimeSource)

        ' The block length has a floor of 0.01 s; longer blocks give fewer map entries, each taken
        ' over more audio.
        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01


        NextBuff.fnBuff_BufferSeconds_Set(BuffDurationSecs)

        'Reinitialise the maximum volume map
        ReDim VolsMappedRms(9999)
        ' The working maps hold at most 10000 blocks. A longer run indexes past 9999, raises, and
        ' ends in the handler with empty results. At the default 10 s that limit is about 27 hours
        ' of audio; at the 0.01 s floor it is only 100 seconds.
        ReDim VolsMappedAmp(9999)

        ' The cancel flag is cleared here, so a request made before this call does not stop the
        ' scan.
        booIsCancelled = False

        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum
        ' iCount starts at -1 and is incremented before each store, so after the loop it is the
        ' last used index, or -1 if nothing was stored.
        iCount = -1
        ppPctDone = ProgressUpdater.Value

        ivc = 0
        Do Until ivc >= 1

            ' With False as the last argument this reads one block at position ivc. The loop ends
            ' only if the call moves ivc toward 1, since nothing else here changes it.
            cBuffer0 = NextBuff.fnBuff_BufferGet(ivc, FileSource, False)

            If ivc > 0 Then

                iCount = iCount + 1

                ' fnRmsScan's result supplies the percent for the RMS map; through the ByRef DbVal
                ' it also supplies the value stored at the same index of the amplitude map.
                VolsMappedRms(iCount) = fnRmsScan(cBuffer0, udtChn, False, DbVal).a_Percent

                VolsMappedAmp(iCount) = DbVal

            End If

            PctDone = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * ivc, 0))
            If PctDone <> ppPctDone Then
                ProgressUpdater.Value = PctDone
                ppPctDone = PctDone
                System.Windows.Forms.Application.DoEvents()
                ' A cancel jumps to the handler, which discards the partial maps and returns 0.
                If booIsCancelled Then GoTo skipWrap
            End If
        Loop
        ProgressUpdater.Value = ProgressUpdater.Maximum()

        FileCumulator = 0
        AvgCount = 0

        ' MaxAmp starts at 0 and only rises on a larger entry, so if every stored value is
        ' negative it stays 0.
        MaxAmp = 0

        If iCount >= 0 Then
            'Calculate the average amplitude by compiling and averaging the Volume map 

            'Amplitude...
            ReDim Preserve VolsMappedRms(iCount)

            ' The trimmed working map is copied into the caller's array. BlockCopy's byte count
            ' comes from ByteLength, so all iCount + 1 Doubles are copied at 8 bytes each.
            ReDim VolMapRms(UBound(VolsMappedRms))
            Buffer.BlockCopy(VolsMappedRms, 0, VolMapRms, 0, Buffer.ByteLength(VolsMappedRms))

            'db...
            ReDim Preserve VolsMappedAmp(iCount)
            ReDim VolMapAmp(UBound(VolsMappedAmp))

            ' The amplitude map is copied element by element, and the running maximum is taken in
            ' the same pass.
            For ix = 0 To UBound(VolsMappedAmp)
                VolMapAmp(ix) = VolsMappedAmp(ix)
                If VolsMappedAmp(ix) > MaxAmp Then MaxAmp = VolsMappedAmp(ix)
            Next


            'Amplitude...
            For ix = 0 To UBound(VolsMappedRms)
                ' Only positive RMS entries count toward the mean, so silent blocks do not pull it
                ' down: entries 0.2, 0 and 0.4 average to 0.6 / 2 = 0.3.
                If VolsMappedRms(ix) > 0 Then
                    FileCumulator = FileCumulator + VolsMappedRms(ix)

                    AvgCount = AvgCount + 1
                End If
            Next
        End If

        ' With no positive entry the method takes the error exit. That exit also clears the maps
        ' and MaxAmp, even though the scan itself completed.
        If AvgCount = 0 Then GoTo skipWrap

        FileCumulator = FileCumulator / AvgCount

        fPercent = FileCumulator

        ParentForm.Cursor = Cursors.Default

        Return fPercent

skipWrap:
        On Error Resume Next

        ProgressUpdater.Value = ProgressUpdater.Maximum()
        ParentForm.Cursor = Cursors.Default

        ReDim VolMapRms(0)
        ReDim VolMapAmp(0)
        MaxAmp = 0

        Return 0
    End Function

    ''' <summary>
    ''' Loads the whole file with one read and runs fnPeakScan on the selected side or sides,
    ''' storing the results in PeaksLeft and PeaksRight. Channel 0 fills both, negative only left,
    ''' positive only right. The side not selected keeps whatever the caller's array already held.
    ''' Returns True only when the file reports samples and the scans complete; otherwise the cursor
    ''' is restored and False returned.
    ''' </summary>
    Public Function fnWrap_PeakScan(ByRef ParentForm As Windows.Forms.Form, _
                             ByRef PeaksLeft() As udtPeak, _
                             ByRef PeaksRight() As udtPeak, _
                             Optional ByRef FileSource As String = "", _
                             Optional ByVal Channel As Short = 0) As Boolean

        On Error GoTo skipWrap

        Dim BitDepth As Short
        Dim Channels As Short
        Dim SampleRate As Integer
        Dim SamplesPerChannel As Integer
        Dim PlayingTimeSource As String

        ParentForm.Cursor = Cursors.WaitCursor

        Dim dBufferCap As New clsWaveFileBuffer7

        Dim sData() As Short
        Dim iResult As Double

        Dim udtChn As udtLxR

        If Channel = 0 Then
            udtChn = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChn = udtLxR.a_LeftOnly
        Else
            udtChn = udtLxR.c_RightOnly
        End If

        PlayingTimeSource = ""
        iResult = fnWrap_FileInfo(FileSource, BitDepth, Channels, SampleRate, SamplesPerChannel, PlayingTimeSource)

        ' A file with no samples per channel, including one fnWrap_FileInfo could not read, skips
        ' the scans and falls through to the False exit.
        If SamplesPerChannel > 0 Then

            ' A single call at position 0 with True loads the data, and both scans then work on
            ' that same array.
            sData = dBufferCap.fnBuff_BufferGet(0, FileSource, True)


            If (udtChn = udtLxR.a_LeftOnly) Or (udtChn = udtLxR.b_BothSides) Then
                ' Both scans pass MaxSensibleRmsDb and False as the last argument;
                ' fnWrap_BeatsPerMinute calls the same routine with True.
                PeaksLeft = fnPeakScan(sData, SampleRate, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)
                If udtChn = udtLxR.b_BothSides Then PeaksRight = fnPeakScan(sData, SampleRate, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)
            Else
                PeaksRight = fnPeakScan(sData, SampleRate, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)
            End If

            ParentForm.Cursor = Cursors.Default

            Return True
        End If

skipWrap:
        On Error Resume Next
        ParentForm.Cursor = Cursors.Default

        Return False
    End Function

    ''' <summary>
    ''' Streams FileSource to FileDestination in blocks, passing each through fnVolumeChangeModified
    ''' with PercentOfOriginal as the factor and the first of its three mode flags set. A factor of
    ''' 1 or less is refused before any file is touched. The method then goes straight to the error
    ''' exit, leaving any existing destination in place.
    ''' </summary>
    Public Function fnWrap_VolumeBoost(ByRef ParentForm As Windows.Forms.Form, _
                                       ByRef ProgressUpdater As Windows.Forms.ProgressBar, _
                                       Optional ByRef FileSource As String = "", _
                                       Optional ByVal Channel As Short = 0, _
                                       Optional ByVal PercentOfOriginal As Double = 1.5, _
                                       Optional ByRef FileDestination As String = "", _
                                       Optional ByVal BitDepth As Short = 16, _
                                       Optional ByVal Channels As Short = 2, _
                                       Optional ByVal BuffDurationSecs As Double = 2) As Double
        'This function has minimum CPU consumption
        'Initialisation//////////////////////////////////////////////////
        On Error GoTo skipWrap
        ParentForm.Cursor = Cursors.WaitCursor

        Dim iResult As Double
        Dim SampleRate As Integer

        ' Each name gets its own new instance, so the reading and writing buffers keep separate
        ' state.
        Dim cBuff1, cBuff2 As New clsWaveFileBuffer7

        Dim ivc As Double
        Dim NewAmplitude() As Short

        Dim BitDepthS As Short
        Dim ChannelsS As Short
        Dim SamplesPerChannel As Integer
        Dim PlayingTimeSource As String

        Dim udtChn As udtLxR

        If Channel = 0 Then
            udtChn = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChn = udtLxR.a_LeftOnly
        Else
            udtChn = udtLxR.c_RightOnly
        End If

        'SOLUTION//////////////////////////////////////////////////////////////////
        If PercentOfOriginal <= 1 Then GoTo skipWrap

        If System.IO.File.Exists(FileDestination) Then
            System.IO.File.Delete(FileDestination)
        End If

        PlayingTimeSource = ""
        iResult = fnWrap_FileInfo(FileSource, BitDepthS, ChannelsS, SampleRate, SamplesPerChannel, PlayingTimeSource)

        ' Block lengths below 0.01 s are raised to 0.01 s before both buffers are configured.
        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01

        cBuff1.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        cBuff2.fnBuff_BufferSeconds_Set(cBuff1.fnBuff_BufferSeconds_Get)

        ' The cancel flag is cleared at the start of this run, so only a request made while the
        ' loop is pumping messages stops it.
        booIsCancelled = False

        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum

        Dim iContainer2 As Integer
        Dim NewAmplitude2() As Short

        Dim PctDone As Integer
        Dim pPctDone As Integer

        'Results//////////////////////////////////////////////////////////////////
        pPctDone = ProgressUpdater.Value
        ivc = 0
        Do Until ivc >= 1

            ' Each pass reads at ivc with fnBuff_BufferGet_Mix and writes with the matching
            ' fnBuff_BufferPut_Mix; fnWrap_VolumeIncrease and fnWrap_VolumeDecrease use the plain
            ' Get/Put pair instead.
            NewAmplitude = cBuff1.fnBuff_BufferGet_Mix(ivc, FileSource)

            If ivc > 0 Then
                ' The three Boolean arguments choose the mode: Boost, Increase and Decrease set
                ' the first, fnWrap_VolumeLimit the second, and fnWrap_VolumeTarget the third.
                NewAmplitude2 = fnVolumeChangeModified(NewAmplitude, PercentOfOriginal, True, False, False, SampleRate, udtChn)

                ' The output's bit depth and channel count come from the caller, not the source
                ' file; only SampleRate is carried over from fnWrap_FileInfo.
                iContainer2 = cBuff2.fnBuff_BufferPut_Mix(NewAmplitude2, FileDestination, BitDepth, Channels, SampleRate)
            End If

            PctDone = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * ivc, 0))
            If PctDone <> pPctDone Then

                ProgressUpdater.Value = PctDone
                pPctDone = PctDone

                System.Windows.Forms.Application.DoEvents()
                ' A cancel goes to the handler, which resets the bar and cursor but does not
                ' remove FileDestination.
                If booIsCancelled Then GoTo skipWrap
            End If
        Loop


        ProgressUpdater.Value = ProgressUpdater.Maximum

        ParentForm.Cursor = Cursors.Default

        Return 0

skipWrap:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        Return 0
    End Function

    ''' <summary>
    ''' Smooths each block with fnSmooth and then clips it with fnVolumeClip, both driven by
    ''' WetStrength after it is cut to 75%. With the default 0.5 the strength becomes 0.375, the
    ''' smoothing amount 0.375 × 0.888 ≈ 0.333, and the clip amount 0.375.
    ''' </summary>
    Public Function fnWrap_VolumeClip(ByRef ParentForm As Windows.Forms.Form, _
                                       ByRef ProgressUpdater As Windows.Forms.ProgressBar, _
                                       Optional ByRef FileSource As String = "", _
                                       Optional ByVal Channel As Short = 0, _
                                       Optional ByVal WetStrength As Double = 0.5, _
                                       Optional ByRef FileDestination As String = "", _
                                       Optional ByVal BitDepth As Short = 16, _
                                       Optional ByVal Channels As Short = 2, _
                                       Optional ByVal BuffDurationSecs As Double = 15) As Double
        'For more wet strength use the lower buffers.
        'For less wet strength use the bigger buffers.
        On Error GoTo skipWrap
        ' The scaling happens before anything else, so every later use sees the reduced value.
        WetStrength *= 0.75

        'Initialisation//////////////////////////////////////////////////
        ParentForm.Cursor = Cursors.WaitCursor

        Dim iResult As Double
        Dim SampleRate As Integer
        Dim cSrcBuff, cDestBuff As New clsWaveFileBuffer7

        If System.IO.File.Exists(FileDestination) Then
            System.IO.File.Delete(FileDestination)
        End If

        Dim udtChn As udtLxR

        If Channel = 0 Then
            udtChn = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChn = udtLxR.a_LeftOnly
        Else
            udtChn = udtLxR.c_RightOnly
        End If

        Dim BitDepthS As Short
        Dim ChannelsS As Short
        Dim SamplesPerChannel As Integer
        Dim PlayingTimeSource As String
        PlayingTimeSource = ""
        ' SampleRate is the only value used from this call; it is passed to fnSmooth, fnVolumeClip
        ' and every write.
        iResult = fnWrap_FileInfo(FileSource, BitDepthS, ChannelsS, SampleRate, SamplesPerChannel, PlayingTimeSource)


        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01

        cSrcBuff.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        cDestBuff.fnBuff_BufferSeconds_Set(cSrcBuff.fnBuff_BufferSeconds_Get)


        booIsCancelled = False

        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum

        Dim ifc As Integer
        Dim PctDone As Integer
        Dim ppPctDone As Integer

        Dim NewAmplitude() As Short
        Dim NewAmplitude1() As Short
        Dim NewAmplitude2() As Short

        Dim ivc As Double

        'Results//////////////////////////////////////////////////////////////////
        ppPctDone = ProgressUpdater.Value
        ivc = 0
        Do Until ivc >= 1

            NewAmplitude = cSrcBuff.fnBuff_BufferGet_Mix(ivc, FileSource)

            If ivc > 0 Then

                ' Smoothing runs before clipping, and only the clipped result is written.
                NewAmplitude1 = fnSmooth(NewAmplitude, WetStrength * 0.888, udtChn, SampleRate)

                NewAmplitude2 = fnVolumeClip(NewAmplitude1, SampleRate, WetStrength, udtChn, False)

                ifc = cDestBuff.fnBuff_BufferPut_Mix(NewAmplitude2, FileDestination, BitDepth, Channels, SampleRate)

            End If

            PctDone = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * ivc, 0))
            If PctDone <> ppPctDone Then
                ProgressUpdater.Value = PctDone
                ppPctDone = PctDone
                System.Windows.Forms.Application.DoEvents()
                If booIsCancelled Then GoTo skipWrap
            End If

        Loop

        ProgressUpdater.Value = ProgressUpdater.Maximum

        ParentForm.Cursor = Cursors.Default

        Return 0

skipWrap:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        Return 0
    End Function

    ''' <summary>
    ''' Passes each block through fnVolumeExpand with ThresholdLevel unchanged and the chosen side,
    ''' using 0.5 s blocks by default, and writes the results block by block.
    ''' </summary>
    Public Function fnWrap_VolumeNoisegate(ByRef ParentForm As Windows.Forms.Form, _
                                       ByRef ProgressUpdater As Windows.Forms.ProgressBar, _
                                       Optional ByRef FileSource As String = "", _
                                       Optional ByVal Channel As Short = 0, _
                                       Optional ByVal ThresholdLevel As Double = 0.2, _
                                       Optional ByRef FileDestination As String = "", _
                                       Optional ByVal BitDepth As Short = 16, _
                                       Optional ByVal Channels As Short = 2, _
                                       Optional ByVal BuffDurationSecs As Double = 0.5) As Double
        On Error GoTo skipWrap

        'Initialisation//////////////////////////////////////////////////
        ParentForm.Cursor = Cursors.WaitCursor

        Dim iResult As Double
        Dim SampleRate As Integer
        Dim cSrcBuff, cDestBuff As New clsWaveFileBuffer7

        If System.IO.File.Exists(FileDestination) Then
            System.IO.File.Delete(FileDestination)
        End If

        Dim udtChn As udtLxR

        If Channel = 0 Then
            udtChn = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChn = udtLxR.a_LeftOnly
        Else
            udtChn = udtLxR.c_RightOnly
        End If

        Dim BitDepthS As Short
        Dim ChannelsS As Short
        Dim SamplesPerChannel As Integer
        Dim PlayingTimeSource As String
        PlayingTimeSource = ""
        iResult = fnWrap_FileInfo(FileSource, BitDepthS, ChannelsS, SampleRate, SamplesPerChannel, PlayingTimeSource)


        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01

        cSrcBuff.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        cDestBuff.fnBuff_BufferSeconds_Set(cSrcBuff.fnBuff_BufferSeconds_Get)


        booIsCancelled = False

        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum

        Dim ifc As Integer
        Dim PctDone As Integer
        Dim ppPctDone As Integer

        Dim NewAmplitude() As Short
        Dim NewAmplitude2() As Short

        Dim ivc As Double

        'Results//////////////////////////////////////////////////////////////////
        ppPctDone = ProgressUpdater.Value
        ivc = 0
        Do Until ivc >= 1

            NewAmplitude = cSrcBuff.fnBuff_BufferGet_Mix(ivc, FileSource)

            If ivc > 0 Then

                ' ThresholdLevel is not range-checked here; whatever the caller gives reaches
                ' fnVolumeExpand directly.
                NewAmplitude2 = fnVolumeExpand(NewAmplitude, ThresholdLevel, udtChn)

                ifc = cDestBuff.fnBuff_BufferPut_Mix(NewAmplitude2, FileDestination, BitDepth, Channels, SampleRate)

            End If

            PctDone = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * ivc, 0))
            If PctDone <> ppPctDone Then
                ProgressUpdater.Value = PctDone
                ppPctDone = PctDone
                System.Windows.Forms.Application.DoEvents()
                ' A cancel ends the run at the next percent change, with only the blocks written
                ' so far at the destination.
                If booIsCancelled Then GoTo skipWrap
            End If

        Loop

        ProgressUpdater.Value = ProgressUpdater.Maximum

        ParentForm.Cursor = Cursors.Default

        Return 0

skipWrap:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        Return 0
    End Function

    ''' <summary>
    ''' Uses the same block loop as fnWrap_VolumeBoost, but sets fnVolumeChangeModified's third mode
    ''' flag and uses RmsTargetPercent as its factor. The default block is 150 s, fifteen times the
    ''' 10 s default used by most wrappers here, so each read holds far more audio.
    ''' </summary>
    Public Function fnWrap_VolumeTarget(ByRef ParentForm As Windows.Forms.Form, _
                                       ByRef ProgressUpdater As Windows.Forms.ProgressBar, _
                                       Optional ByRef FileSource As String = "", _
                                       Optional ByVal Channel As Short = 0, _
                                       Optional ByVal RmsTargetPercent As Double = 1.5, _
                                       Optional ByRef FileDestination As String = "", _
                                       Optional ByVal BitDepth As Short = 16, _
                                       Optional ByVal Channels As Short = 2, _
                                       Optional ByVal BuffDurationSecs As Double = 150) As Double
        'This function has highest CPU and RAM consumption.
        On Error GoTo skipWrap
        ParentForm.Cursor = Cursors.WaitCursor

        Dim iResult As Double
        Dim SampleRate As Integer
        Dim cBuff1, cBuff2 As New clsWaveFileBuffer7

        Dim ivc As Double
        Dim NewAmplitude() As Short

        Dim BitDepthS As Short
        Dim ChannelsS As Short
        Dim SamplesPerChannel As Integer
        Dim PlayingTimeSource As String

        Dim udtChn As udtLxR

        If Channel = 0 Then
            udtChn = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChn = udtLxR.a_LeftOnly
        Else
            udtChn = udtLxR.c_RightOnly
        End If

        If System.IO.File.Exists(FileDestination) Then
            System.IO.File.Delete(FileDestination)
        End If

        PlayingTimeSource = ""
        iResult = fnWrap_FileInfo(FileSource, BitDepthS, ChannelsS, SampleRate, SamplesPerChannel, PlayingTimeSource)

        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01

        cBuff1.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        cBuff2.fnBuff_BufferSeconds_Set(cBuff1.fnBuff_BufferSeconds_Get)

        booIsCancelled = False

        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum

        Dim iContainer2 As Integer
        Dim NewAmplitude2 As Short()

        Dim PctDone As Integer
        Dim pPctDone As Integer

        'Results//////////////////////////////////////////////////////////////////
        pPctDone = ProgressUpdater.Value
        ivc = 0
        Do Until ivc >= 1

            NewAmplitude = cBuff1.fnBuff_BufferGet_Mix(ivc, FileSource)

            If ivc > 0 Then
                ' The target percent is passed without a range check, unlike the factor in
                ' fnWrap_VolumeBoost.
                NewAmplitude2 = fnVolumeChangeModified(NewAmplitude, RmsTargetPercent, False, False, True, SampleRate, udtChn)

                iContainer2 = cBuff2.fnBuff_BufferPut_Mix(NewAmplitude2, FileDestination, BitDepth, Channels, SampleRate)
            End If

            PctDone = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * ivc, 0))
            If PctDone <> pPctDone Then

                ProgressUpdater.Value = PctDone
                pPctDone = PctDone

                System.Windows.Forms.Application.DoEvents()
                If booIsCancelled Then GoTo skipWrap
            End If
        Loop


        ProgressUpdater.Value = ProgressUpdater.Maximum

        ParentForm.Cursor = Cursors.Default

        Return 0

skipWrap:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        Return 0
    End Function

    ''' <summary>
    ''' Runs fnVolumeCompress on each block with CompressionLevel and the chosen side, writing each
    ''' result through the _Mix put; the level is not range-checked here.
    ''' </summary>
    Public Function fnWrap_VolumeCompress(ByRef ParentForm As Windows.Forms.Form, _
                                       ByRef ProgressUpdater As Windows.Forms.ProgressBar, _
                                       Optional ByRef FileSource As String = "", _
                                       Optional ByVal Channel As Short = 0, _
                                       Optional ByVal CompressionLevel As Double = 0.66, _
                                       Optional ByRef FileDestination As String = "", _
                                       Optional ByVal BitDepth As Short = 16, _
                                       Optional ByVal Channels As Short = 2, _
                                       Optional ByVal BuffDurationSecs As Double = 10) As Double
        'Initialisation//////////////////////////////////////////////////
        On Error GoTo skipWrap
        ParentForm.Cursor = Cursors.WaitCursor

        Dim cSrcBuff, cDestBuff As New clsWaveFileBuffer7

        If System.IO.File.Exists(FileDestination) Then
            System.IO.File.Delete(FileDestination)
        End If

        Dim BitDepthS As Short
        Dim ChannelsS As Short
        Dim SampleRate As Integer
        Dim SamplesPerChannel As Integer
        Dim PlayingTimeSource As String

        Dim udtChn As udtLxR

        If Channel = 0 Then
            udtChn = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChn = udtLxR.a_LeftOnly
        Else
            udtChn = udtLxR.c_RightOnly
        End If

        Dim iResult As Double

        PlayingTimeSource = ""
        iResult = fnWrap_FileInfo(FileSource, BitDepthS, ChannelsS, SampleRate, SamplesPerChannel, PlayingTimeSource)

        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01

        cSrcBuff.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        cDestBuff.fnBuff_BufferSeconds_Set(cSrcBuff.fnBuff_BufferSeconds_Get)

        booIsCancelled = False

        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum

        Dim ifc As Integer
        Dim PctDone As Integer
        Dim ppPctDone As Integer

        Dim ivc As Double
        Dim NewAmplitude() As Short
        Dim NewAmplitude2() As Short

        'Results//////////////////////////////////////////////////////////////////
        ppPctDone = ProgressUpdater.Value
        ivc = 0
        Do Until ivc >= 1

            NewAmplitude = cSrcBuff.fnBuff_BufferGet_Mix(ivc, FileSource)

            If ivc > 0 Then

                ' The compression level goes to every block unchanged, so each block is processed
                ' on its own with the same setting.
                NewAmplitude2 = fnVolumeCompress(NewAmplitude, CompressionLevel, udtChn)

                ifc = cDestBuff.fnBuff_BufferPut_Mix(NewAmplitude2, FileDestination, BitDepth, Channels, SampleRate)
            End If

            PctDone = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * ivc, 0))
            If PctDone <> ppPctDone Then
                ProgressUpdater.Value = PctDone
                ppPctDone = PctDone
                System.Windows.Forms.Application.DoEvents()
                If booIsCancelled Then GoTo skipWrap
            End If

        Loop

        ProgressUpdater.Value = ProgressUpdater.Maximum

        ParentForm.Cursor = Cursors.Default

        Return 0


skipWrap:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default

        Return 0

    End Function

    ''' <summary>
    ''' Uses the plain fnBuff_BufferGet (with False) and fnBuff_BufferPut rather than the _Mix pair
    ''' used by fnWrap_VolumeBoost. Unlike Boost, it accepts any PercentOfOriginal without a check.
    ''' </summary>
    Public Function fnWrap_VolumeIncrease(ByRef ParentForm As Windows.Forms.Form, _
                                   ByRef ProgressUpdater As Windows.Forms.ProgressBar, _
                                   Optional ByRef FileSource As String = "", _
                                   Optional ByVal Channel As Short = 0, _
                                   Optional ByVal PercentOfOriginal As Double = 1.5, _
                                   Optional ByRef FileDestination As String = "", _
                                   Optional ByVal BitDepth As Short = 16, _
                                   Optional ByVal Channels As Short = 2, _
                                   Optional ByVal BuffDurationSecs As Double = 10) As Double

        'Initialisation//////////////////////////////////////////////////
        On Error GoTo skipWrap
        ParentForm.Cursor = Cursors.WaitCursor

        Dim cSrcBuff, cDestBuff As New clsWaveFileBuffer7

        If System.IO.File.Exists(FileDestination) Then
            System.IO.File.Delete(FileDestination)
        End If

        Dim BitDepthS As Short
        Dim ChannelsS As Short
        Dim SampleRate As Integer
        Dim SamplesPerChannel As Integer
        Dim PlayingTimeSource As String

        Dim udtChn As udtLxR

        If Channel = 0 Then
            udtChn = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChn = udtLxR.a_LeftOnly
        Else
            udtChn = udtLxR.c_RightOnly
        End If

        Dim iResult As Double

        PlayingTimeSource = ""
        iResult = fnWrap_FileInfo(FileSource, BitDepthS, ChannelsS, SampleRate, SamplesPerChannel, PlayingTimeSource)

        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01

        cSrcBuff.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        cDestBuff.fnBuff_BufferSeconds_Set(cSrcBuff.fnBuff_BufferSeconds_Get)

        booIsCancelled = False

        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum

        Dim ifc As Integer
        Dim PctDone As Integer
        Dim ppPctDone As Integer

        Dim ivc As Double
        Dim NewAmplitude() As Short
        Dim NewAmplitude2() As Short

        'Results//////////////////////////////////////////////////////////////////
        ppPctDone = ProgressUpdater.Value
        ivc = 0
        Do Until ivc >= 1

            ' The plain read with False as its last argument must still advance ivc, as in the
            ' other loops, for the run to finish.
            NewAmplitude = cSrcBuff.fnBuff_BufferGet(ivc, FileSource, False)

            If ivc > 0 Then

                ' The same mode flags as fnWrap_VolumeBoost, so the only differences from Boost
                ' are the read/write pair and the missing factor check.
                NewAmplitude2 = fnVolumeChangeModified(NewAmplitude, PercentOfOriginal, True, False, False, SampleRate, udtChn)

                ifc = cDestBuff.fnBuff_BufferPut(NewAmplitude2, FileDestination, BitDepth, Channels, SampleRate)
            End If

            PctDone = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * ivc, 0))
            If PctDone <> ppPctDone Then
                ProgressUpdater.Value = PctDone
                ppPctDone = PctDone
                System.Windows.Forms.Application.DoEvents()
                If booIsCancelled Then GoTo skipWrap
            End If

        Loop

        ProgressUpdater.Value = ProgressUpdater.Maximum

        ParentForm.Cursor = Cursors.Default

        Return 0

skipWrap:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default

        Return 0
    End Function

    ''' <summary>
    ''' Follows the same flow as fnWrap_VolumeIncrease, including the mode flags passed to
    ''' fnVolumeChangeModified. Only the default factor of 0.5 differs, and a factor above 1 is not
    ''' rejected here.
    ''' </summary>
    Public Function fnWrap_VolumeDecrease(ByRef ParentForm As Windows.Forms.Form, _
                                   ByRef ProgressUpdater As Windows.Forms.ProgressBar, _
                                   Optional ByRef FileSource As String = "", _
                                   Optional ByVal Channel As Short = 0, _
                                   Optional ByVal PercentOfOriginal As Double = 0.5, _
                                   Optional ByRef FileDestination As String = "", _
                                   Optional ByVal BitDepth As Short = 16, _
                                   Optional ByVal Channels As Short = 2, _
                                   Optional ByVal BuffDurationSecs As Double = 10) As Double

        'Initialisation//////////////////////////////////////////////////
        On Error GoTo skipWrap
        ParentForm.Cursor = Cursors.WaitCursor

        Dim cSrcBuff, cDestBuff As New clsWaveFileBuffer7

        If System.IO.File.Exists(FileDestination) Then
            System.IO.File.Delete(FileDestination)
        End If

        Dim BitDepthS As Short
        Dim ChannelsS As Short
        Dim SampleRate As Integer
        Dim SamplesPerChannel As Integer
        Dim PlayingTimeSource As String

        Dim udtChn As udtLxR

        If Channel = 0 Then
            udtChn = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChn = udtLxR.a_LeftOnly
        Else
            udtChn = udtLxR.c_RightOnly
        End If

        Dim iResult As Double

        PlayingTimeSource = ""
        iResult = fnWrap_FileInfo(FileSource, BitDepthS, ChannelsS, SampleRate, SamplesPerChannel, PlayingTimeSource)

        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01

        cSrcBuff.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        cDestBuff.fnBuff_BufferSeconds_Set(cSrcBuff.fnBuff_BufferSeconds_Get)

        booIsCancelled = False

        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum

        Dim ifc As Integer
        Dim PctDone As Integer
        Dim ppPctDone As Integer

        Dim ivc As Double
        Dim NewAmplitude() As Short
        Dim NewAmplitude2() As Short

        'Results//////////////////////////////////////////////////////////////////
        ppPctDone = ProgressUpdater.Value
        ivc = 0
        Do Until ivc >= 1

            NewAmplitude = cSrcBuff.fnBuff_BufferGet(ivc, FileSource, False)

            If ivc > 0 Then

                ' The factor reaches fnVolumeChangeModified exactly as given; this wrapper does
                ' nothing to keep it below 1.
                NewAmplitude2 = fnVolumeChangeModified(NewAmplitude, PercentOfOriginal, True, False, False, SampleRate, udtChn)

                ifc = cDestBuff.fnBuff_BufferPut(NewAmplitude2, FileDestination, BitDepth, Channels, SampleRate)
            End If

            PctDone = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * ivc, 0))
            If PctDone <> ppPctDone Then
                ProgressUpdater.Value = PctDone
                ppPctDone = PctDone
                System.Windows.Forms.Application.DoEvents()
                If booIsCancelled Then GoTo skipWrap
            End If

        Loop

        ProgressUpdater.Value = ProgressUpdater.Maximum

        ParentForm.Cursor = Cursors.Default

        Return 0

skipWrap:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default

        Return 0
    End Function

    ''' <summary>
    ''' Sets fnVolumeChangeModified's second mode flag, with PercentOfMaximum as the factor, and
    ''' uses 2 s blocks by default; each block is limited independently of its neighbours.
    ''' </summary>
    Public Function fnWrap_VolumeLimit(ByRef ParentForm As Windows.Forms.Form, _
                                       ByRef ProgressUpdater As Windows.Forms.ProgressBar, _
                                       Optional ByRef FileSource As String = "", _
                                       Optional ByVal Channel As Short = 0, _
                                       Optional ByVal PercentOfMaximum As Double = 0.75, _
                                       Optional ByRef FileDestination As String = "", _
                                       Optional ByVal BitDepth As Short = 16, _
                                       Optional ByVal Channels As Short = 2, _
                                       Optional ByVal BuffDurationSecs As Double = 2) As Double
        'This function has very low CPU consumption.
        'For more wet strength use the lower buffers.
        On Error GoTo skipWrap
        '(e.g. Between 0.05 and 10 seconds......)

        'Initialisation//////////////////////////////////////////////////
        ParentForm.Cursor = Cursors.WaitCursor

        Dim iResult As Double
        Dim SampleRate As Integer
        Dim cSrcBuff, cDestBuff As New clsWaveFileBuffer7

        Dim udtChn As udtLxR

        If Channel = 0 Then
            udtChn = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChn = udtLxR.a_LeftOnly
        Else
            udtChn = udtLxR.c_RightOnly
        End If

        If System.IO.File.Exists(FileDestination) Then
            System.IO.File.Delete(FileDestination)
        End If

        Dim BitDepthS As Short
        Dim ChannelsS As Short
        Dim SamplesPerChannel As Integer
        Dim PlayingTimeSource As String
        PlayingTimeSource = ""
        iResult = fnWrap_FileInfo(FileSource, BitDepthS, ChannelsS, SampleRate, SamplesPerChannel, PlayingTimeSource)


        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01

        cSrcBuff.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        cDestBuff.fnBuff_BufferSeconds_Set(cSrcBuff.fnBuff_BufferSeconds_Get)


        booIsCancelled = False

        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum

        Dim ifc As Integer
        Dim PctDone As Integer
        Dim ppPctDone As Integer

        Dim NewAmplitude() As Short
        Dim NewAmplitude2() As Short

        Dim ivc As Double

        'Results//////////////////////////////////////////////////////////////////
        ppPctDone = ProgressUpdater.Value
        ivc = 0
        Do Until ivc >= 1

            NewAmplitude = cSrcBuff.fnBuff_BufferGet_Mix(ivc, FileSource)

            If ivc > 0 Then

                ' Only the second of the three flags is True here, which is what separates this
                ' call from the Boost, Increase, Decrease and Target wrappers.
                NewAmplitude2 = fnVolumeChangeModified(NewAmplitude, PercentOfMaximum, False, True, False, SampleRate, udtChn)

                ifc = cDestBuff.fnBuff_BufferPut_Mix(NewAmplitude2, FileDestination, BitDepth, Channels, SampleRate)

            End If

            PctDone = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * ivc, 0))
            If PctDone <> ppPctDone Then
                ProgressUpdater.Value = PctDone
                ppPctDone = PctDone
                System.Windows.Forms.Application.DoEvents()
                If booIsCancelled Then GoTo skipWrap
            End If

        Loop

        ProgressUpdater.Value = ProgressUpdater.Maximum

        ParentForm.Cursor = Cursors.Default

        Return 0

skipWrap:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        Return 0
    End Function

    ''' <summary>
    ''' For each block, applies light dither, then fnReverbModified with the two tempo values, then
    ''' smoothing. WetStrength is first cut to 85%: the default 0.75 becomes 0.6375, the dither
    ''' amount 0.6375 × 0.045 ≈ 0.0287, and the smoothing amount 0.6375 × 0.275 ≈ 0.175. The channel
    ''' selection reaches only the dither and smoothing steps; fnReverbModified receives no channel
    ''' argument.
    ''' </summary>
    Public Function fnWrap_Reverb(ByRef ParentForm As Windows.Forms.Form, _
                                        ByRef ProgressUpdater As Windows.Forms.ProgressBar, _
                                        Optional ByRef FileSource As String = "", _
                                        Optional ByVal Channel As Short = 0, _
                                        Optional ByVal WetStrength As Double = 0.75, _
                                        Optional ByVal BPMsTempoLeft As Double = 165, _
                                        Optional ByVal BPMsTempoRight As Double = 165, _
                                        Optional ByVal BpmAutoDetect As Boolean = False, _
                                        Optional ByRef FileDestination As String = "", _
                                        Optional ByVal BitDepth As Short = 16, _
                                        Optional ByVal Channels As Short = 2, _
                                        Optional ByVal BuffDurationSecs As Double = 30) As Double
        On Error GoTo skipWrap
        ' The scaling comes first, so the reverb, dither and smoothing amounts all derive from the
        ' reduced value.
        WetStrength *= 0.85
        ParentForm.Cursor = Cursors.WaitCursor

        Dim iResult As Double
        Dim SampleRate As Integer
        Dim cBuff1, cBuff3 As New clsWaveFileBuffer7

        Dim ivc As Double
        Dim NewAmplitude() As Short
        Dim NewAmplitude2() As Short
        Dim NewAmplitude3() As Short

        Dim BitDepthS As Short
        Dim ChannelsS As Short
        Dim SamplesPerChannel As Integer
        Dim PlayingTimeSource As String

        Dim udtChn As udtChannelSelect

        If System.IO.File.Exists(FileDestination) Then
            System.IO.File.Delete(FileDestination)
        End If

        PlayingTimeSource = ""
        iResult = fnWrap_FileInfo(FileSource, BitDepthS, ChannelsS, SampleRate, SamplesPerChannel, PlayingTimeSource)

        ' Here Channel maps to udtChannelSelect, not udtLxR, and differently from the other
        ' wrappers: 0 selects the left-only value, a negative Channel the raw value -1, and a
        ' positive Channel right only.
        If Channel = 0 Then
            udtChn = udtChannelSelect.a_Only_Channel_Left
        ElseIf Channel < 0 Then
            udtChn = CType(-1, udtChannelSelect)
        Else
            udtChn = udtChannelSelect.b_Only_Channel_Right
        End If

        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01

        cBuff1.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        cBuff3.fnBuff_BufferSeconds_Set(cBuff1.fnBuff_BufferSeconds_Get)


        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        booIsCancelled = False

        'Results//////////////////////////////////////////////////////////////////
        ProgressUpdater.Value = ProgressUpdater.Minimum
        Dim iContainer As Integer
        Dim NewAmplitude4() As Short
        Dim PctDone As Integer
        Dim ppPctDone As Integer
        ppPctDone = ProgressUpdater.Value
        ivc = 0
        Do Until ivc >= 1

            NewAmplitude = cBuff1.fnBuff_BufferGet_Mix(ivc, FileSource)

            If ivc > 0 Then

                NewAmplitude2 = fnDither(NewAmplitude, WetStrength * 0.045, udtChn)

                ' The tempo values and BpmAutoDetect pass through unchanged; this wrapper does no
                ' tempo work of its own.
                NewAmplitude3 = fnReverbModified(NewAmplitude2, SampleRate, BPMsTempoLeft, BPMsTempoRight, WetStrength, BpmAutoDetect)

                NewAmplitude4 = fnSmooth(NewAmplitude3, WetStrength * 0.275, udtChn, SampleRate)

                ' The output buffer is cBuff3, which was given the same block length as cBuff1
                ' before the loop.
                iContainer = cBuff3.fnBuff_BufferPut_Mix(NewAmplitude4, FileDestination, BitDepth, Channels, SampleRate)

            End If

            PctDone = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * ivc, 0))
            If PctDone <> ppPctDone Then

                ProgressUpdater.Value = PctDone
                ppPctDone = PctDone

                System.Windows.Forms.Application.DoEvents()
                If booIsCancelled Then GoTo skipWrap
            End If

        Loop

        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default

        Return 0

skipWrap:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        Return 0
    End Function

    ''' <summary>
    ''' For each block, applies fnStereoWidthModified with the tempos and an adjusted WidthFactor,
    ''' then smooths both sides. The smoothing amount grows with the distance of the adjusted width
    ''' from 0.5, and is 0 at exactly 0.5.
    ''' </summary>
    Public Function fnWrap_StereoWidth(ByRef ParentForm As Windows.Forms.Form, _
                                    ByRef ProgressUpdater As Windows.Forms.ProgressBar, _
                                    Optional ByRef FileSource As String = "", _
                                    Optional ByVal BPMsTempoLeft As Double = 165, _
                                    Optional ByVal BPMsTempoRight As Double = 165, _
                                    Optional ByVal BpmAutoDetect As Boolean = False, _
                                    Optional ByVal WidthFactor As Double = 0.75, _
                                    Optional ByRef FileDestination As String = "", _
                                    Optional ByVal BitDepth As Short = 16, _
                                    Optional ByVal Channels As Short = 2, _
                                    Optional ByVal BuffDurationSecs As Double = 10, _
                                    Optional ByVal SourceIsDoubleMono As Boolean = False) As Double

        'Initialisation//////////////////////////////////////////////////

        On Error GoTo skipWrap

        ' WidthFactor is clamped to 0..1, and values above 0.5 are pulled toward 0.5 by 7.5% of
        ' their excess: 1 becomes 0.9625 and the default 0.75 becomes 0.73125. Values up to 0.5
        ' are unchanged.
        If WidthFactor < 0 Then WidthFactor = 0 Else If WidthFactor > 1 Then WidthFactor = 1
        If WidthFactor > 0.5 Then WidthFactor = 0.5 + ((WidthFactor - 0.5) * 0.925)

        ParentForm.Cursor = Cursors.WaitCursor

        Dim iResult As Double
        Dim SampleRate As Integer
        Dim cSrcBuff, cDestBuff As New clsWaveFileBuffer7

        Dim BitDepthS As Short
        Dim ChannelsS As Short
        Dim SamplesPerChannel As Integer
        Dim PlayingTimeSource As String

        'Ensure destination is overwritten, if necessary by deleting it....
        If System.IO.File.Exists(FileDestination) Then
            System.IO.File.Delete(FileDestination)
        End If

        PlayingTimeSource = ""
        iResult = fnWrap_FileInfo(FileSource, BitDepthS, ChannelsS, SampleRate, SamplesPerChannel, PlayingTimeSource)

        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01

        cSrcBuff.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        cDestBuff.fnBuff_BufferSeconds_Set(cSrcBuff.fnBuff_BufferSeconds_Get)

        booIsCancelled = False

        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum

        Dim NewAmplitude3() As Short
        Dim NewAmplitude2() As Short
        Dim NewAmplitude() As Short

        Dim ivc As Double

        Dim iContainer2 As Integer
        Dim PctDone As Integer
        Dim ppPctDone As Integer

        ' iDitherAmount is 0.333 times the width's distance from 0.5, taken as a fraction of 0.5.
        ' A width of 0.73125 gives 0.333 × 0.4625 ≈ 0.154; 0 gives 0.333, and 0.9625 gives about
        ' 0.308.
        Dim iDitherAmount As Double = (0.333 * (Math.Abs(0.5 - WidthFactor) / 0.5))

        'Results//////////////////////////////////////////////////////////////////
        ppPctDone = ProgressUpdater.Value
        ivc = 0
        Do Until ivc >= 1

            NewAmplitude = cSrcBuff.fnBuff_BufferGet_Mix(ivc, FileSource)

            If ivc > 0 Then

                NewAmplitude3 = fnStereoWidthModified(NewAmplitude, SampleRate, BPMsTempoLeft, BPMsTempoRight, WidthFactor, BpmAutoDetect)
                ' The amount goes to fnSmooth at 75% of iDitherAmount (0.154 becomes about 0.1155)
                ' and is always applied to both sides, whatever the width.
                NewAmplitude2 = fnSmooth(NewAmplitude3, iDitherAmount * 0.75, udtLxR.b_BothSides, SampleRate)

                iContainer2 = cDestBuff.fnBuff_BufferPut_Mix(NewAmplitude2, FileDestination, BitDepth, Channels, SampleRate)

            End If

            PctDone = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * ivc, 0))
            If PctDone <> ppPctDone Then
                ProgressUpdater.Value = PctDone
                ppPctDone = PctDone
                System.Windows.Forms.Application.DoEvents()
                If booIsCancelled Then GoTo skipWrap
            End If

        Loop


        ProgressUpdater.Value = ProgressUpdater.Maximum

        ParentForm.Cursor = Cursors.Default

        Return 0

skipWrap:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        Return 0
    End Function

    ''' <summary>
    ''' Chains smoothing, a light clip and dither on each block, all from WetStrength cut to 60%.
    ''' The default 0.5 becomes 0.3, giving smoothing 0.255, clip 0.015 and dither 0.075. Processing
    ''' runs only when fnWrap_FileInfo found a sample rate of at least 1. Otherwise control falls
    ''' into the handler and 0 is returned, after any existing destination has already been deleted.
    ''' </summary>
    Public Function fnWrap_AnalogueTape(ByRef ParentForm As Windows.Forms.Form, _
                                         ByRef ProgressUpdater As Windows.Forms.ProgressBar, _
                                         Optional ByRef FileSource As String = "", _
                                         Optional ByVal Channel As Short = 0, _
                                         Optional ByVal WetStrength As Double = 0.5, _
                                         Optional ByRef FileDestination As String = "", _
                                         Optional ByVal BitDepth As Short = 16, _
                                         Optional ByVal Channels As Short = 2, _
                                         Optional ByVal BuffDurationSecs As Double = 10) As Double
        'Initialisation//////////////////////////////////////////////////
        On Error GoTo skipWrap
        WetStrength *= 0.6
        ParentForm.Cursor = Cursors.WaitCursor

        Dim cSrcBuff, cDestBuff As New clsWaveFileBuffer7

        If System.IO.File.Exists(FileDestination) Then
            System.IO.File.Delete(FileDestination)
        End If

        Dim BitDepthS As Short
        Dim ChannelsS As Short
        Dim SampleRate As Integer
        Dim SamplesPerChannel As Integer
        Dim PlayingTimeSource As String

        Dim udtChn As udtLxR

        If Channel = 0 Then
            udtChn = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChn = udtLxR.a_LeftOnly
        Else
            udtChn = udtLxR.c_RightOnly
        End If

        Dim iResult As Double

        PlayingTimeSource = ""
        iResult = fnWrap_FileInfo(FileSource, BitDepthS, ChannelsS, SampleRate, SamplesPerChannel, PlayingTimeSource)

        ' A sample rate below 1 skips the whole loop, including the progress bar setup; the
        ' handler then sets the bar to whatever its maximum currently is.
        If SampleRate >= 1 Then

            If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01

            cSrcBuff.fnBuff_BufferSeconds_Set(BuffDurationSecs)
            cDestBuff.fnBuff_BufferSeconds_Set(cSrcBuff.fnBuff_BufferSeconds_Get)

            booIsCancelled = False

            ProgressUpdater.Minimum = 0
            ProgressUpdater.Maximum = 100
            ProgressUpdater.Value = ProgressUpdater.Minimum

            Dim ifc As Integer
            Dim PctDone As Integer
            Dim ppPctDone As Integer

            Dim ivc As Double
            Dim NewAmplitude() As Short
            Dim NewAmplitude2() As Short
            Dim NewAmplitude3() As Short

            'Results//////////////////////////////////////////////////////////////////
            ppPctDone = ProgressUpdater.Value
            ivc = 0
            Do Until ivc >= 1

                NewAmplitude = cSrcBuff.fnBuff_BufferGet_Mix(ivc, FileSource)

                If ivc > 0 Then

                    NewAmplitude2 = fnSmooth(NewAmplitude, WetStrength * 0.85, udtChn, SampleRate)
                    ' The clip amount is only 5% of the scaled strength, much smaller than the
                    ' smoothing and dither amounts.
                    NewAmplitude3 = fnVolumeClip(NewAmplitude2, SampleRate, WetStrength * 0.05, udtChn, False)
                    ' The dithered result is stored back in NewAmplitude. This does not disturb
                    ' the loop, because the next pass assigns NewAmplitude from the read before
                    ' using it.
                    NewAmplitude = fnDither(NewAmplitude3, WetStrength * 0.25, udtChn)

                    ifc = cDestBuff.fnBuff_BufferPut_Mix(NewAmplitude, FileDestination, BitDepth, Channels, SampleRate)
                End If

                PctDone = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * ivc, 0))
                If PctDone <> ppPctDone Then
                    ProgressUpdater.Value = PctDone
                    ppPctDone = PctDone
                    System.Windows.Forms.Application.DoEvents()
                    If booIsCancelled Then GoTo skipWrap
                End If

            Loop


            ProgressUpdater.Value = ProgressUpdater.Maximum

            ParentForm.Cursor = Cursors.Default

            Return 0
        End If

skipWrap:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default

        Return 0
    End Function

    ''' <summary>
    ''' Applies fnDither to each block at the full WetStrength, unscaled, and moves data with the
    ''' plain Get/Put pair, as fnWrap_VolumeIncrease does.
    ''' </summary>
    Public Function fnWrap_VolumeDither(ByRef ParentForm As Windows.Forms.Form, _
                                         ByRef ProgressUpdater As Windows.Forms.ProgressBar, _
                                         Optional ByRef FileSource As String = "", _
                                         Optional ByVal Channel As Short = 0, _
                                         Optional ByVal WetStrength As Double = 0.5, _
                                         Optional ByRef FileDestination As String = "", _
                                         Optional ByVal BitDepth As Short = 16, _
                                         Optional ByVal Channels As Short = 2, _
                                         Optional ByVal BuffDurationSecs As Double = 10) As Double
        'Initialisation//////////////////////////////////////////////////
        On Error GoTo skipWrap
        ParentForm.Cursor = Cursors.WaitCursor

        Dim cSrcBuff, cDestBuff As New clsWaveFileBuffer7

        If System.IO.File.Exists(FileDestination) Then
            System.IO.File.Delete(FileDestination)
        End If

        Dim BitDepthS As Short
        Dim ChannelsS As Short
        Dim SampleRate As Integer
        Dim SamplesPerChannel As Integer
        Dim PlayingTimeSource As String

        Dim udtChn As udtLxR

        If Channel = 0 Then
            udtChn = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChn = udtLxR.a_LeftOnly
        Else
            udtChn = udtLxR.c_RightOnly
        End If

        Dim iResult As Double

        PlayingTimeSource = ""
        iResult = fnWrap_FileInfo(FileSource, BitDepthS, ChannelsS, SampleRate, SamplesPerChannel, PlayingTimeSource)

        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01

        cSrcBuff.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        cDestBuff.fnBuff_BufferSeconds_Set(cSrcBuff.fnBuff_BufferSeconds_Get)

        booIsCancelled = False

        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum

        Dim ifc As Integer
        Dim PctDone As Integer
        Dim ppPctDone As Integer

        Dim ivc As Double
        Dim NewAmplitude() As Short
        Dim NewAmplitude2() As Short

        'Results//////////////////////////////////////////////////////////////////
        ppPctDone = ProgressUpdater.Value
        ivc = 0
        Do Until ivc >= 1

            NewAmplitude = cSrcBuff.fnBuff_BufferGet(ivc, FileSource, False)

            If ivc > 0 Then

                ' Unlike fnWrap_Reverb and fnWrap_AnalogueTape, which pass a fraction of their
                ' strength to fnDither, this passes WetStrength as given.
                NewAmplitude2 = fnDither(NewAmplitude, WetStrength, udtChn)

                ifc = cDestBuff.fnBuff_BufferPut(NewAmplitude2, FileDestination, BitDepth, Channels, SampleRate)
            End If

            PctDone = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * ivc, 0))
            If PctDone <> ppPctDone Then
                ProgressUpdater.Value = PctDone
                ppPctDone = PctDone
                System.Windows.Forms.Application.DoEvents()
                If booIsCancelled Then GoTo skipWrap
            End If

        Loop


        ProgressUpdater.Value = ProgressUpdater.Maximum

        ParentForm.Cursor = Cursors.Default

        Return 0


skipWrap:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default

        Return 0
    End Function

    ''' <summary>
    ''' Estimates a tempo for each channel. The file is read in blocks of at least 15 s, fnPeakScan
    ''' runs on each side of each block, and the h_avgBpm of its first result is collected per side.
    ''' Each side's answer is the collected value closest to the mean of that side's positive
    ''' values. Files under 15 s, unreadable files, errors and cancellation set both outputs to 0;
    ''' the return value is 0 on every path.
    ''' </summary>
    Public Function fnWrap_BeatsPerMinute(ByRef ParentForm As Windows.Forms.Form, _
                                    ByRef ProgressUpdater As Windows.Forms.ProgressBar, _
                                    Optional ByRef FileSource As String = "", _
                                    Optional ByRef BpmReturnLeft As Double = 0, _
                                    Optional ByRef BpmReturnRight As Double = 0, _
                                    Optional ByVal BuffDurationSecs As Double = 45, _
                                    Optional ByVal UseSmallestError As Boolean = True) As Double

        'Initialisation//////////////////////////////////////////////////
        On Error GoTo skipWrap
        ParentForm.Cursor = Cursors.WaitCursor

        Dim CurrentDif As Double
        Dim RndIndex As Integer
        Dim Interval As Double

        Dim rndBeat() As Double
        Dim rndLastBeat As Integer

        Dim oBeatsLeft() As Double
        Dim lLastBeatLeft As Integer

        Dim oBeatsRight() As Double
        Dim lLastBeatRight As Integer

        Dim cBuff, cDestBuff As New clsWaveFileBuffer7

        Dim cSample As Double
        Dim Difference, BeatCount, MeanLeft, MeanRight, AverageLeft, AverageRight As Double

        AverageLeft = 0
        AverageRight = 0

        Dim iResult As Double
        Dim PctDone As Integer
        Dim ppPctDone As Integer

        Dim BitDepthS As Short
        Dim ChannelsS As Short
        Dim SampleRate As Integer
        Dim SamplesPerChannel As Integer
        Dim PlayingTimeSource As String
        PlayingTimeSource = ""
        iResult = fnWrap_FileInfo(FileSource, BitDepthS, ChannelsS, SampleRate, SamplesPerChannel, PlayingTimeSource)

        ' A missing rate or sample count sends control to the handler, which zeroes the outputs;
        ' this also prevents the division that follows from using a zero rate.
        If SampleRate <= 0 Then GoTo skipWrap
        If SamplesPerChannel <= 0 Then GoTo skipWrap

        ' Interval is the track length in seconds: 7938000 samples per channel at 44100 Hz gives
        ' 180 s.
        Interval = SamplesPerChannel / SampleRate

        If Interval < 15 Then GoTo skipWrap

        ' The block length is held between 15 s and the whole track, so one block can cover the
        ' entire file but never less than 15 s.
        If BuffDurationSecs < 15 Then BuffDurationSecs = 15
        If BuffDurationSecs > Interval Then BuffDurationSecs = Interval

        'Get the Beats per minute for this buffer...
        cBuff.fnBuff_BufferSeconds_Set(BuffDurationSecs)

        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100

        ' RndIndex sizes the collection arrays with room to spare. For 180 s and 45 s blocks it is
        ' 2 × CInt(2 × 4) + 1 = 17, giving each side array 35 slots for about 180 / 45 = 4 blocks.
        RndIndex = 2 * CInt(2 * (Interval / BuffDurationSecs)) + 1

        ReDim oBeatsLeft(RndIndex * 2)
        ReDim oBeatsRight(RndIndex * 2)
        ReDim rndBeat(RndIndex * 5)

        lLastBeatLeft = -1
        lLastBeatRight = -1
        rndLastBeat = -1

        AverageLeft = 0
        AverageRight = 0

        ' The cancel flag is cleared only after the length checks, so an early exit for a short
        ' file leaves it as it was.
        booIsCancelled = False


        ProgressUpdater.Value = ProgressUpdater.Minimum
        ppPctDone = ProgressUpdater.Value


        Dim iResultL(), iResultR() As udtPeak
        Dim Resources() As Short

        cSample = 0
        Do Until cSample >= 1

            Resources = cBuff.fnBuff_BufferGet_Mix(cSample, FileSource)

            If cSample > 0 Then

                ' The True last argument differs from fnWrap_PeakScan's False. Only element 0 of
                ' each result is read, so a result with no element 0 raises and ends in the
                ' zeroing handler.
                iResultL = fnPeakScan(Resources, SampleRate, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, True)
                iResultR = fnPeakScan(Resources, SampleRate, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, True)

                ' Each side's counter advances once per block, so index k in both arrays refers to
                ' the same block.
                lLastBeatLeft += 1
                oBeatsLeft(lLastBeatLeft) = iResultL(0).h_avgBpm
                lLastBeatRight += 1
                oBeatsRight(lLastBeatRight) = iResultR(0).h_avgBpm

                rndLastBeat += 1
                rndBeat(rndLastBeat) = oBeatsLeft(lLastBeatLeft)
                rndLastBeat += 1
                rndBeat(rndLastBeat) = oBeatsRight(lLastBeatRight)

            End If
            PctDone = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * cSample, 0))
            If PctDone <> ppPctDone Then
                ProgressUpdater.Value = PctDone
                ppPctDone = PctDone
                System.Windows.Forms.Application.DoEvents()
                If booIsCancelled Then GoTo skipWrap
            End If


        Loop

        Dim CurrentIndex As Integer

        CurrentIndex = 0

        Dim CrrError, AvgError As Double

        BeatCount = 0
        Difference = 0
        CurrentDif = 0

        CrrError = 0
        AvgError = 0

        MeanLeft = 0
        MeanRight = 0

        ' If no block was collected, the counter is still -1 and the left output stays 0.
        If lLastBeatLeft >= 0 Then

            ' Trimming to the used length keeps the spare zero slots out of the loops below.
            ReDim Preserve oBeatsLeft(lLastBeatLeft)

            'Average Of Left...
            BeatCount = 0
            MeanLeft = 0
            For CurrentIndex = 0 To UBound(oBeatsLeft)
                ' Blocks where fnPeakScan gave 0 or less are left out of both the mean and the
                ' nearest-value search.
                If (oBeatsLeft(CurrentIndex) > 0) Then

                    MeanLeft += oBeatsLeft(CurrentIndex)

                    BeatCount += 1
                End If
            Next

            If BeatCount > 0 Then

                MeanLeft = (MeanLeft / BeatCount)
                AverageLeft = MeanLeft

                AvgError = 0
                ' CrrError starts far above any real distance, so the first positive entry always
                ' becomes the first candidate.
                CrrError = 99999

                For CurrentIndex = 0 To UBound(oBeatsLeft)
                    If (oBeatsLeft(CurrentIndex) > 0) Then
                        Difference = (oBeatsLeft(CurrentIndex) - MeanLeft)
                        If (Difference = 0) Then
                            CurrentDif = 0
                        Else
                            ' The square root of the square is the absolute difference. For values
                            ' 120, 0, 124 and 130 the mean is 374 / 3 ≈ 124.67, the distances are
                            ' 4.67, 0.67 and 5.33, and 124 is chosen. Ties keep the earlier entry
                            ' because the comparison is strict.
                            CurrentDif = (Math.Sqrt((Difference ^ 2)))
                        End If

                        If (CurrentDif < CrrError) Then

                            CrrError = CurrentDif
                            AvgError = oBeatsLeft(CurrentIndex)

                        End If
                    End If
                Next

                ' The left result is one of the collected block estimates, not the mean itself; if
                ' no entry was positive, it stays 0.
                AverageLeft = AvgError

            End If


        End If

        ' The right side repeats the same mean-then-nearest procedure on its own array,
        ' independently of the left result.
        If lLastBeatRight >= 0 Then
            'Average Of Right...
            ReDim Preserve oBeatsRight(lLastBeatRight)

            BeatCount = 0
            MeanRight = 0
            For CurrentIndex = 0 To UBound(oBeatsRight)
                If (oBeatsRight(CurrentIndex) > 0) Then
                    MeanRight += oBeatsRight(CurrentIndex)
                    BeatCount += 1
                End If
            Next

            If BeatCount > 0 Then

                MeanRight = (MeanRight / BeatCount)
                AverageRight = MeanRight

                AvgError = 0
                CrrError = 99999

                For CurrentIndex = 0 To UBound(oBeatsRight)
                    If (oBeatsRight(CurrentIndex) > 0) Then
                        Difference = (oBeatsRight(CurrentIndex) - MeanRight)
                        If (Difference = 0) Then
                            CurrentDif = 0
                        Else
                            CurrentDif = (Math.Sqrt((Difference ^ 2)))
                        End If

                        If (CurrentDif < CrrError) Then
                            CrrError = CurrentDif
                            AvgError = oBeatsRight(CurrentIndex)

                        End If
                    End If
                Next

                AverageRight = AvgError

            End If
        End If

        ' The ByRef outputs are assigned only here on success and in the handler on failure, so
        ' callers never see a partial result.
        BpmReturnLeft = AverageLeft
        BpmReturnRight = AverageRight

        ProgressUpdater.Value = ProgressUpdater.Maximum

        ParentForm.Cursor = Cursors.Default

        Return 0

skipWrap:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        BpmReturnLeft = 0
        BpmReturnRight = 0
        Return 0
    End Function

    Public Function fnWrap_FormatConvert(ByRef ProgressUpdater As Windows.Forms.ProgressBar, _
                                       Optional ByRef FileSource As String = "", _
                                       Optional ByRef FileDestination As String = "", _
                                       Optional ByVal BitDepth As Short = 16, _
                                       Optional ByVal Channels As Short = 2) As Double

        On Error GoTo skipWrap

        Return 0

skipWrap:
        On Error Resume Next
        Return 0
    End Function

    ''' <summary>
    ''' Converts a percentage through fnMathPcentToDb; if that conversion raises, -96 is returned
    ''' instead.
    ''' </summary>
    Public Function fnWrap_Decibels(ByVal Percentage As Double) As Double
        On Error GoTo skipWrap
        Return fnMathPcentToDb(Percentage)

skipWrap:
        On Error Resume Next
        Return -96
    End Function

    ''' <summary>
    ''' The reverse of fnWrap_Decibels, converting through fnMathDbToPcent; a failure returns 0.
    ''' </summary>
    Public Function fnWrap_Percent(ByVal Decibels As Double) As Double
        On Error GoTo skipWrap
        Return fnMathDbToPcent(Decibels)

skipWrap:
        On Error Resume Next
        Return 0
    End Function

    ''' <summary>
    ''' Forwards to fnSensibleMaxFactor; a failure yields 1, which leaves a level unchanged if the
    ''' caller multiplies by it.
    ''' </summary>
    Public Function fnWrap_LoudestFactor(ByVal CurrentRmsPercentage As Double) As Double
        On Error GoTo skipWrap
        Return fnSensibleMaxFactor(CurrentRmsPercentage)

skipWrap:
        On Error Resume Next
        Return 1
    End Function

    ''' <summary>
    ''' Forwards to fnSensibleMinCeiling, with the same fallback of 1 on failure as
    ''' fnWrap_LoudestFactor.
    ''' </summary>
    Public Function fnWrap_LowestCeiling(ByVal CurrentRmsPercentage As Double) As Double
        On Error GoTo skipWrap
        Return fnSensibleMinCeiling(CurrentRmsPercentage)

skipWrap:
        On Error Resume Next
        Return 1
    End Function

    ''' <summary>
    ''' The filter follows the standard file dialog format of a description and a pattern separated
    ''' by a vertical bar; any error yields an empty string.
    ''' </summary>
    Public Function fnWrap_GetFilePathOpen(Optional ByVal DefaultTitle As String = "Open your wave file...", _
                                       Optional ByVal DefaultFilter As String = "Wave Types (*.WAV)|*.wav") As String
        On Error GoTo skipWrap
        Return fnGetFilenameOpen(DefaultTitle, DefaultFilter)

skipWrap:
        On Error Resume Next
        Return ""
    End Function


    ''' <summary>
    ''' Passes the title and filter on, with "wav" as the third argument to fnGetFilenameSave; any
    ''' error yields an empty string.
    ''' </summary>
    Public Function fnWrap_GetFilePathSave(Optional ByVal DefaultTitle As String = "Save your wave file...", _
                                                     Optional ByVal DefaultFilter As String = "Wave Types (*.WAV)|*.wav") As String
        On Error GoTo skipWrap
        Return fnGetFilenameSave(DefaultTitle, DefaultFilter, "wav")

skipWrap:
        On Error Resume Next
        Return ""
    End Function

    ''' <summary>
    ''' Forwards the description to fnGetFoldernameOpen and returns its path, or an empty string if
    ''' the call raises.
    ''' </summary>
    Public Function fnWrap_GetFolderPath(Optional ByVal DefaultDescription As String = "") As String
        On Error GoTo skipWrap
        Return fnGetFoldernameOpen(DefaultDescription)

skipWrap:
        On Error Resume Next
        Return ""
    End Function

#End Region

End Module
