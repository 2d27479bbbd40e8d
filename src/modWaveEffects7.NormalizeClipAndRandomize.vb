' Applies four volume effects to 16-bit sample arrays in which even indices hold the left channel
' and odd indices the right: normalizing to a peak level, flattening peaks to their RMS, clipping
' each wave, and lowering random blocks of peaks. All four functions copy srcSamples with
' Buffer.BlockCopy and write only to that copy, returning it unchanged when their level or
' strength argument is out of range. A runtime error, or an unknown uChannels value in a branch
' that reaches its Select Case, sends them to an error label that returns a one-element array
' holding 0. The clipping functions take segment boundaries from fnPeakScan, fnCrossingsWavewise
' and fnRmsScan, then rescale through fnVolumeChangeModified or fnProcessDynamics to bring a
' channel back to the RMS it had before. The functions do not call one another; beyond their
' locals they only read MaxSensibleRmsDb and the Rnd sequence.
Option Strict Off
Option Explicit On

Partial Module modWaveEffects7

#Region "Volume Changes"

    ''' <summary>
    ''' Scales the amplitude of the wav so that its highest sample reaches the given level; a level of 0 or less silences, 1 or more leaves the samples unchanged
    ''' </summary>
    ''' <param name="srcSamples">Samples to precess, in short (16bit) resolution</param>
    ''' <param name="dblMaxLevel">define maximum value, default 1</param>
    ''' <param name="uChannels">LEFT channel only, or RIGHT channel only, or BOTH channels can be changed for stereo inputs</param>
    ''' <returns>Processed samples, in short (16bit) resolution</returns>
    Public Function fnVolumeNormalize(ByRef srcSamples() As Short, _
                                       Optional ByVal dblMaxLevel As Double = 1, _
                                       Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, _
                                       Optional ByVal IsLimiter As Boolean = False) As Short()
        ' Any runtime error, including a scaled Double that cannot be converted back to a Short,
        ' jumps to L2, so the caller receives a one-element array instead of an exception.
        On Error GoTo L2
        Dim dblFactor As Double
        Dim dblMaxSample As Double
        Dim i As Integer
        Dim intBufferSize As Integer = UBound(srcSamples)
        Dim mSamples(intBufferSize) As Short
        ' mSamples has the same upper bound as srcSamples, and ByteLength copies every byte, so
        ' the whole input is duplicated before any change.
        System.Buffer.BlockCopy(srcSamples, 0, mSamples, 0, System.Buffer.ByteLength(srcSamples))
        ' A level of 0 or below zeroes only the selected channel: the even indices for left, the
        ' odd indices for right, or every index for both.
        If dblMaxLevel <= 0 Then
            Select Case uChannels
                Case udtLxR.a_LeftOnly
                    For i = 0 To UBound(mSamples) - 1 Step 2
                        mSamples(i) = 0
                    Next
                Case udtLxR.b_BothSides
                    For i = 0 To UBound(mSamples)
                        mSamples(i) = 0
                    Next
                Case udtLxR.c_RightOnly
                    For i = 1 To UBound(mSamples) Step 2
                        mSamples(i) = 0
                    Next
                Case Else
                    ' An unrecognised uChannels value leaves through the error exit, so the result
                    ' is the one-element array rather than the copy.
                    GoTo L2
            End Select
        ElseIf dblMaxLevel >= 1 Then
            '' Make no changes at all
        Else
            ' The peak is measured with the same channel selection that is scaled below, and the
            ' ratio dblMaxLevel / peak becomes the gain. Example: a peak of 0.4 with a level of
            ' 0.8 gives a factor of 2, so 5000 becomes 10000.
            dblMaxSample = fnMaximumScan(mSamples, uChannels)
            dblFactor = 1
            ' A silent selection (peak 0) keeps the factor at 1, which avoids dividing by zero and
            ' leaves the samples untouched.
            If dblMaxSample > 0 Then
                dblFactor = dblMaxLevel / dblMaxSample
            End If
            ' In limiter mode the function can only lower the level. A quiet input whose factor
            ' exceeds 1 is held at 1, while a peak of 0.9 with a level of 0.6 still gets 0.667.
            If IsLimiter Then
                If dblFactor > 1 Then
                    dblFactor = 1
                End If
            End If
            ' An exact factor of 1 skips the rewrite loops, so an input already at the target
            ' comes back as a plain copy.
            If dblFactor = 1 Then
                '' Make no changes at all
            Else
                Select Case uChannels
                    Case udtLxR.a_LeftOnly
                        For i = 0 To UBound(mSamples) - 1 Step 2
                            ' The Double product is converted to a Short under Option Strict Off,
                            ' which rounds to the nearest integer with ties to even. For example,
                            ' 1001 * 0.5 = 500.5 is stored as 500.
                            mSamples(i) = mSamples(i) * dblFactor
                        Next
                    Case udtLxR.b_BothSides
                        For i = 0 To UBound(mSamples)
                            mSamples(i) = mSamples(i) * dblFactor
                        Next
                    Case udtLxR.c_RightOnly
                        For i = 1 To UBound(mSamples) Step 2
                            mSamples(i) = mSamples(i) * dblFactor
                        Next
                    Case Else
                        GoTo L2
                End Select
            End If
        End If
        ' The normal path returns here, so the code under L2 runs only when reached by a jump.
        Return mSamples
L2:
        On Error Resume Next
        ' Failure yields a one-element array holding 0, not Nothing.
        fnVolumeNormalize = New Short(0) {}
    End Function

    ''' <summary>
    ''' Flattens each peak of the wav to its RMS level, mixed with the original samples by the strength
    ''' </summary>
    ''' <param name="srcSamples">Samples to process, in short (16bit) resolution</param>
    ''' <param name="dblStrength">Sets the strength of the clipping effect, from 0.0 (none) to 1.0 (strongest)</param>
    ''' <param name="uChannels">LEFT channel only, or RIGHT channel only, or BOTH channels can be changed for stereo inputs</param>
    ''' <returns>Processed samples, in short (16bit) resolution</returns>
    Public Function fnVolumeClip(ByRef srcSamples() As Short, ByVal intSampleRate As Integer, _
                                 Optional ByVal dblStrength As Double = 0.5, _
                                 Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, _
                                 Optional ByVal addHarmonicWarmth As Boolean = False) As Short()
        ' Errors anywhere below, including Short conversion overflow, return the one-element array
        ' from L0.
        On Error GoTo L0
        Dim intCurrMaxSample As Short
        Dim dblStartingVolumeFactor_left As Double
        Dim dblStartingVolumeFactor_right As Double
        Dim dblPointBLeftFactor As Double
        Dim dblPointBRightFactor As Double
        Dim dblCurr_VolumeFactor_Left As Double
        Dim dblCurr_VolumeFactor_Right As Double
        Dim dblCurr_nonChangingFactor As Double
        Dim outLeft() As Short
        Dim sngCurrvalue As Integer
        Dim addedAmp As Double
        Dim addedAmpStep As Double
        Dim idx As Integer
        ' Both channels are scanned whatever uChannels is. The f_yRms of the first entry in each
        ' list is stored as that channel's reference level, which the warmth pass later restores.
        Dim pksL() As udtPeak = fnPeakScan(srcSamples, intSampleRate, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)
        Dim pksR() As udtPeak = fnPeakScan(srcSamples, intSampleRate, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)
        dblPointBLeftFactor = pksL(0).f_yRms
        dblPointBRightFactor = pksR(0).f_yRms
        Dim outSamples() As Short
        ' If either reference is 0 or less, an unchanged copy is returned, even when only the
        ' other channel was selected.
        If dblPointBLeftFactor <= 0 Or dblPointBRightFactor <= 0 Then
            ReDim outSamples(UBound(srcSamples))
            System.Buffer.BlockCopy(srcSamples, 0, outSamples, 0, System.Buffer.ByteLength(srcSamples))
            Return outSamples
        End If
        dblStartingVolumeFactor_left = 0
        dblStartingVolumeFactor_right = 0
        intCurrMaxSample = 0

        addedAmp = 0
        addedAmpStep = 0
        idx = 0

        ReDim outSamples(UBound(srcSamples))
        System.Buffer.BlockCopy(srcSamples, 0, outSamples, 0, System.Buffer.ByteLength(srcSamples))
        ' Strength outside 0 < s ≤ 1 returns the copy before any peak is touched; exactly 1 is
        ' processed as full strength.
        If dblStrength <= 0 Then
            Return outSamples
        ElseIf dblStrength > 1 Then
            Return outSamples
        Else
            ' This is the source's share in the final blend: a strength of 0.3 keeps 70% of each
            ' original sample.
            dblCurr_nonChangingFactor = 1 - dblStrength
            Dim i As Integer
            ' The left pass runs for a_LeftOnly and b_BothSides, and the right pass further down
            ' runs for b_BothSides and c_RightOnly, so a stereo call handles both in sequence on
            ' the same outSamples.
            If uChannels = udtLxR.a_LeftOnly Or uChannels = udtLxR.b_BothSides Then
                For i = 0 To UBound(pksL)
                    ' idx is half the peak's index span. Example: a_xFrom 100 and b_xTo 140 give
                    ' 20. Spans shorter than 2 give 0 and are skipped, which also keeps the warmth
                    ' step below from dividing by zero.
                    idx = (pksL(i).b_xTo - pksL(i).a_xFrom) \ 2
                    If idx > 0 Then
                        intCurrMaxSample = 0
                        ' A positive peak gets its RMS times 32766 and a negative trough its RMS
                        ' times -32767. Any other style leaves 0, and the peak is not touched.
                        ' Example: f_yRms 0.25 gives 8191.5, stored as 8192.
                        If pksL(i).e_yStyle = udtBumpStyle.b_PeakPos Then
                            intCurrMaxSample = pksL(i).f_yRms * 32766
                        ElseIf pksL(i).e_yStyle = udtBumpStyle.d_TroughNeg Then
                            intCurrMaxSample = pksL(i).f_yRms * -32767
                        Else
                            intCurrMaxSample = 0
                        End If
                        If intCurrMaxSample <> 0 Then
                            If addHarmonicWarmth = True Then
                                If pksL(i).e_yStyle = udtBumpStyle.b_PeakPos Then
                                    ' Warmth replaces the flat value with a decaying ramp. The
                                    ' step starts at value / idx and halves after every write, so
                                    ' the level falls toward value minus one step. Example: 8000
                                    ' with idx 4 writes 8000, 7000, 6500, 6250, … approaching
                                    ' 6000.
                                    addedAmp = intCurrMaxSample
                                    addedAmpStep = addedAmp / idx
                                    For sngCurrvalue = pksL(i).a_xFrom To pksL(i).b_xTo Step 2
                                        intCurrMaxSample = addedAmp
                                        outSamples(sngCurrvalue) = intCurrMaxSample
                                        addedAmpStep /= 2
                                        addedAmp -= addedAmpStep
                                    Next
                                ElseIf pksL(i).e_yStyle = udtBumpStyle.d_TroughNeg Then
                                    ' Troughs are walked backwards from b_xTo. Because addedAmp is
                                    ' negative, the negated step is positive, and the level rises
                                    ' toward zero in halving steps. Example: -8000 with idx 4
                                    ' writes -8000, -7000, -6500, … approaching -6000.
                                    addedAmp = intCurrMaxSample
                                    addedAmpStep = -(addedAmp / idx)
                                    For sngCurrvalue = pksL(i).b_xTo To pksL(i).a_xFrom Step -2
                                        intCurrMaxSample = addedAmp
                                        outSamples(sngCurrvalue) = intCurrMaxSample
                                        addedAmpStep /= 2
                                        addedAmp += addedAmpStep
                                    Next
                                End If
                            Else
                                ' Without warmth, every second index across the peak span gets the
                                ' same flat RMS value.
                                For sngCurrvalue = pksL(i).a_xFrom To pksL(i).b_xTo Step 2
                                    outSamples(sngCurrvalue) = intCurrMaxSample
                                Next
                            End If
                        End If
                    End If
                Next
                ' Blends every left sample. Samples outside any peak are mixed with themselves, so
                ' they keep their value. Example: strength 0.5, a flattened 8192 and an original
                ' 12000 give 10096.
                For sngCurrvalue = 0 To UBound(outSamples) - 1 Step 2
                    outSamples(sngCurrvalue) = _
                        outSamples(sngCurrvalue) * dblStrength + _
                        srcSamples(sngCurrvalue) * dblCurr_nonChangingFactor
                Next
            End If
            ' Mirrors the left pass on the odd indices using pksR, with the same idx rule, style
            ' rule and ramps.
            If uChannels = udtLxR.b_BothSides Or uChannels = udtLxR.c_RightOnly Then
                For i = 0 To UBound(pksR)
                    idx = (pksR(i).b_xTo - pksR(i).a_xFrom) \ 2
                    If idx > 0 Then
                        intCurrMaxSample = 0
                        If pksR(i).e_yStyle = udtBumpStyle.b_PeakPos Then
                            intCurrMaxSample = pksR(i).f_yRms * 32766
                        ElseIf pksR(i).e_yStyle = udtBumpStyle.d_TroughNeg Then
                            intCurrMaxSample = pksR(i).f_yRms * -32767
                        Else
                            intCurrMaxSample = 0
                        End If
                        If intCurrMaxSample = 0 Then
                            'Do nothing
                        Else
                            If addHarmonicWarmth = True Then
                                If pksR(i).e_yStyle = udtBumpStyle.b_PeakPos Then
                                    addedAmp = intCurrMaxSample
                                    addedAmpStep = addedAmp / idx
                                    For sngCurrvalue = pksR(i).a_xFrom To pksR(i).b_xTo Step 2
                                        intCurrMaxSample = addedAmp
                                        outSamples(sngCurrvalue) = intCurrMaxSample
                                        addedAmpStep /= 2
                                        addedAmp -= addedAmpStep
                                    Next
                                ElseIf pksR(i).e_yStyle = udtBumpStyle.d_TroughNeg Then
                                    addedAmp = intCurrMaxSample
                                    addedAmpStep = -(addedAmp / idx)
                                    For sngCurrvalue = pksR(i).b_xTo To pksR(i).a_xFrom Step -2
                                        intCurrMaxSample = addedAmp
                                        outSamples(sngCurrvalue) = intCurrMaxSample
                                        addedAmpStep /= 2
                                        addedAmp += addedAmpStep
                                    Next
                                End If
                            Else
                                For sngCurrvalue = pksR(i).a_xFrom To pksR(i).b_xTo Step 2
                                    outSamples(sngCurrvalue) = intCurrMaxSample
                                Next
                            End If
                        End If
                    End If
                Next
                ' The right blend starts at index 1 and runs to UBound, covering every odd index.
                For sngCurrvalue = 1 To UBound(outSamples) Step 2
                    outSamples(sngCurrvalue) = _
                        outSamples(sngCurrvalue) * dblStrength + _
                        srcSamples(sngCurrvalue) * dblCurr_nonChangingFactor
                Next
            End If
            ' After the blend, the warmth option rescans the output and rescales each channel so
            ' its first-entry RMS returns to the reference. Example: reference 0.3 and new value
            ' 0.25 give a factor of 1.2. This runs for both channels whatever uChannels is.
            If addHarmonicWarmth = True Then
                Dim peaksLeft() As udtPeak
                peaksLeft = fnPeakScan(outSamples, intSampleRate, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)
                dblStartingVolumeFactor_left = peaksLeft(0).f_yRms
                dblCurr_VolumeFactor_Left = 1
                If dblStartingVolumeFactor_left > 0 Then
                    dblCurr_VolumeFactor_Left = dblPointBLeftFactor / dblStartingVolumeFactor_left
                    If dblCurr_VolumeFactor_Left <> 1 Then
                        ' Only the even indices of the returned buffer are copied back, so the
                        ' right channel keeps its current values while the left is rescaled.
                        outLeft = fnVolumeChangeModified(outSamples, dblCurr_VolumeFactor_Left, True, False, False, intSampleRate, udtLxR.a_LeftOnly)
                        For sngCurrvalue = 0 To UBound(outSamples) - 1 Step 2
                            outSamples(sngCurrvalue) = outLeft(sngCurrvalue)
                        Next
                    End If
                End If
                Dim peaksRight() As udtPeak
                peaksRight = fnPeakScan(outSamples, intSampleRate, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)
                dblStartingVolumeFactor_right = peaksRight(0).f_yRms
                dblCurr_VolumeFactor_Right = 1
                If dblStartingVolumeFactor_right > 0 Then
                    dblCurr_VolumeFactor_Right = dblPointBRightFactor / dblStartingVolumeFactor_right
                    If dblCurr_VolumeFactor_Right <> 1 Then
                        ' outLeft is reused to hold the right-channel result; only the odd indices
                        ' are copied back.
                        outLeft = fnVolumeChangeModified(outSamples, dblCurr_VolumeFactor_Right, True, False, False, intSampleRate, udtLxR.c_RightOnly)
                        For sngCurrvalue = 1 To UBound(outSamples) Step 2
                            outSamples(sngCurrvalue) = outLeft(sngCurrvalue)
                        Next
                    End If
                End If
            End If
        End If
        ' The normal path returns here; L0 is reached only through On Error.
        Return outSamples
L0:
        On Error Resume Next
        fnVolumeClip = New Short(0) {}
    End Function

    ''' <summary>
    ''' Older clipping. Each wave of a channel is clipped to dblFraction of its own max and min,
    ''' then multiplied by dblMakeupGain. The result is blended with the source by dblStrength, and the
    ''' channel's RMS is then restored through fnProcessDynamics. Works on a copy. Errors or an
    ''' unknown uChannels return a one-element array holding 0.
    ''' </summary>
    Public Function fnVolumeClipLegacy(ByRef srcSamples() As Short, _
                              Optional ByVal dblStrength As Double = 0.5, _
                              Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, _
                              Optional ByVal fmtSamplerate As Integer = 44100) As Short()
        ' Errors, including Short conversion overflow and an unknown uChannels value, jump to L1.
        On Error GoTo L1
        ' dblFraction is a fixed local set to 0.333, not a parameter, so the clamp below leaves it
        ' as is. LIMITER_THRESHOLD is the ceiling, as a fraction of each wave's own peak, that the
        ' makeup gain restores.
        Dim dblFraction As Double = 0.333
        Const LIMITER_THRESHOLD As Double = 0.99
        Dim f_yRmsAfter As Double
        Dim dblMakeupGain As Double
        Dim dblUnevenFactor As Double
        Dim intCurr As Integer
        Dim maxVal As Short
        Dim minVal As Short
        Dim outLeft() As Short
        Dim clipThisFactor As udtFactor
        Dim currPks() As udtCrossingXY
        Dim outSamples() As Short

        Dim rms As udtDbPercent
        Dim dblCurrDbFactor As Double
        Dim dblPointBLeft As Double
        Dim dblPointBRight As Double

        ReDim outSamples(UBound(srcSamples))
        System.Buffer.BlockCopy(srcSamples, 0, outSamples, 0, System.Buffer.ByteLength(srcSamples))


        ' Strength outside 0 < s ≤ 1 returns the copy; exactly 1 replaces the channel fully with
        ' the clipped signal before the RMS restore.
        If dblStrength <= 0 Then
            Return outSamples
        ElseIf dblStrength > 1 Then
            Return outSamples
        Else
            ' The clamp keeps dblFraction within 0.01..0.99, so dblMakeupGain below stays between 1 and 99.
            ' With 0.333, dblMakeupGain = 0.99 / 0.333, about 2.973.
            If dblFraction < (0.01) Then
                dblFraction = (0.01)
            End If
            If dblFraction > (0.99) Then
                dblFraction = (0.99)
            End If
            ' Multiplying a clipped sample by dblMakeupGain lifts the clip ceiling back to 0.99 of the
            ' wave's own peak. Example: d_Amp_Max 30000 clips at 9990, which becomes 29700.
            ' Samples below the ceiling are raised too: 5000 becomes about 14865.
            dblMakeupGain = LIMITER_THRESHOLD / dblFraction
            ' dblUnevenFactor is the source's share in the blend, for example 0.5 at the default
            ' strength.
            dblUnevenFactor = 1 - dblStrength
            Select Case uChannels
                Case udtLxR.a_LeftOnly
                    'Left channel
                    rms = fnRmsScan(outSamples, udtLxR.a_LeftOnly, False, 0)
                    ' The channel's RMS before clipping is stored as the level to restore
                    ' afterwards. A silent channel (0 or less) skips all processing, so it comes
                    ' back as copied.
                    dblPointBLeft = rms.a_Percent
                    If dblPointBLeft > 0 Then
                        currPks = fnCrossingsWavewise(outSamples, udtChannelSelect.a_Only_Channel_Left)
                        ' A single entry is handled as no split into waves. The whole channel is
                        ' clipped against full scale, 10911 and -10912, which dblMakeupGain lifts to about
                        ' 32438 and -32441. The entry's own index range is ignored.
                        If UBound(currPks) = 0 Then
                            maxVal = 32767 * dblFraction
                            minVal = -32768 * dblFraction
                            For intCurr = 0 To UBound(outSamples) - 1 Step 2
                                If outSamples(intCurr) > maxVal Then
                                    outSamples(intCurr) = maxVal
                                ElseIf outSamples(intCurr) < minVal Then
                                    outSamples(intCurr) = minVal
                                End If
                                outSamples(intCurr) = outSamples(intCurr) * dblMakeupGain
                            Next
                        Else
                            For i As Integer = 0 To UBound(currPks)
                                ' Each wave is clipped against a third of its own extremes.
                                ' Example: d_Amp_Max 30000 and e_Amp_Min -24000 give 9990 and
                                ' -7992, which the makeup gain lifts to 29700 and -23760.
                                maxVal = currPks(i).d_Amp_Max * dblFraction
                                minVal = currPks(i).e_Amp_Min * dblFraction
                                For intCurr = currPks(i).a_Index_From To currPks(i).b_Index_To Step 2
                                    If outSamples(intCurr) > maxVal Then
                                        outSamples(intCurr) = maxVal
                                    ElseIf outSamples(intCurr) < minVal Then
                                        outSamples(intCurr) = minVal
                                    End If
                                    outSamples(intCurr) = outSamples(intCurr) * dblMakeupGain
                                Next
                            Next
                        End If

                        ' Blends every left sample with the source by strength. Example: at
                        ' strength 0.5, a lifted 29700 over a source of 30000 gives 29850.
                        For intCurr = 0 To UBound(outSamples) - 1 Step 2
                            outSamples(intCurr) = _
                                outSamples(intCurr) * dblStrength + _
                                srcSamples(intCurr) * dblUnevenFactor
                        Next

                        'Evaluate the peaks - then filter - then evaluate again
                        rms = fnRmsScan(outSamples, udtLxR.a_LeftOnly, False, 0)
                        f_yRmsAfter = rms.a_Percent
                        'Get the point B difference factor for the peaks
                        dblCurrDbFactor = 1
                        If f_yRmsAfter > 0 Then
                            ' The ratio of the stored RMS to the new RMS is passed to
                            ' fnProcessDynamics. Example: 0.2 before and 0.25 after give 0.8. If
                            ' the new RMS is 0 or the ratio is exactly 1, no rescale is done.
                            dblCurrDbFactor = dblPointBLeft / f_yRmsAfter
                            If dblCurrDbFactor <> 1 Then
                                'setup and run the filter
                                clipThisFactor.a_Channels = udtLxR.a_LeftOnly
                                clipThisFactor.c_Factor.a_Percent = dblCurrDbFactor
                                ' fnProcessDynamics returns a whole buffer; the loop below copies
                                ' back only its even indices.
                                outLeft = fnProcessDynamics(outSamples, clipThisFactor, fmtSamplerate)
                                'put filter to left channel
                                For intCurr = 0 To UBound(outSamples) - 1 Step 2
                                    outSamples(intCurr) = outLeft(intCurr)
                                Next
                            End If
                        End If

                    End If
                ' Both sides runs the left steps, then the right steps, on the same outSamples.
                ' The left copy-back touches only even indices, so the right reference below is
                ' measured on unchanged right samples.
                Case udtLxR.b_BothSides
                    'Left channel
                    rms = fnRmsScan(outSamples, udtLxR.a_LeftOnly, False, 0)
                    dblPointBLeft = rms.a_Percent
                    If dblPointBLeft > 0 Then
                        currPks = fnCrossingsWavewise(outSamples, udtChannelSelect.a_Only_Channel_Left)
                        If UBound(currPks) = 0 Then
                            maxVal = 32767 * dblFraction
                            minVal = -32768 * dblFraction
                            For intCurr = 0 To UBound(outSamples) - 1 Step 2
                                If outSamples(intCurr) > maxVal Then
                                    outSamples(intCurr) = maxVal
                                ElseIf outSamples(intCurr) < minVal Then
                                    outSamples(intCurr) = minVal
                                End If
                                outSamples(intCurr) = outSamples(intCurr) * dblMakeupGain
                            Next
                        Else
                            For i As Integer = 0 To UBound(currPks)
                                maxVal = currPks(i).d_Amp_Max * dblFraction
                                minVal = currPks(i).e_Amp_Min * dblFraction
                                For intCurr = currPks(i).a_Index_From To currPks(i).b_Index_To Step 2
                                    If outSamples(intCurr) > maxVal Then
                                        outSamples(intCurr) = maxVal
                                    ElseIf outSamples(intCurr) < minVal Then
                                        outSamples(intCurr) = minVal
                                    End If
                                    outSamples(intCurr) = outSamples(intCurr) * dblMakeupGain
                                Next
                            Next
                        End If

                        For intCurr = 0 To UBound(outSamples) - 1 Step 2
                            outSamples(intCurr) = _
                                outSamples(intCurr) * dblStrength + _
                                srcSamples(intCurr) * dblUnevenFactor
                        Next

                        'Evaluate the peaks - then filter - then evaluate again
                        rms = fnRmsScan(outSamples, udtLxR.a_LeftOnly, False, 0)
                        f_yRmsAfter = rms.a_Percent
                        dblCurrDbFactor = 1
                        If f_yRmsAfter > 0 Then
                            dblCurrDbFactor = dblPointBLeft / f_yRmsAfter
                            If dblCurrDbFactor <> 1 Then
                                'setup and run the filter
                                clipThisFactor.a_Channels = udtLxR.a_LeftOnly
                                clipThisFactor.c_Factor.a_Percent = dblCurrDbFactor
                                outLeft = fnProcessDynamics(outSamples, clipThisFactor, fmtSamplerate)
                                'put filter to left channel
                                For intCurr = 0 To UBound(outSamples) - 1 Step 2
                                    outSamples(intCurr) = outLeft(intCurr)
                                Next
                            End If
                        End If

                    End If

                    'channel change - Left <> Right
                    'Right channel

                    rms = fnRmsScan(outSamples, udtLxR.c_RightOnly, False, 0)

                    ' Stored right-channel RMS before clipping. At 0 or below, the right channel
                    ' is left as copied.
                    dblPointBRight = rms.a_Percent
                    If dblPointBRight > 0 Then
                        currPks = fnCrossingsWavewise(outSamples, udtChannelSelect.b_Only_Channel_Right)
                        If UBound(currPks) = 0 Then
                            maxVal = 32767 * dblFraction
                            minVal = -32768 * dblFraction
                            ' In the right-channel versions, the single-entry loop runs over the
                            ' odd indices from 1 to UBound.
                            For intCurr = 1 To UBound(outSamples) Step 2
                                If outSamples(intCurr) > maxVal Then
                                    outSamples(intCurr) = maxVal
                                ElseIf outSamples(intCurr) < minVal Then
                                    outSamples(intCurr) = minVal
                                End If
                                outSamples(intCurr) = outSamples(intCurr) * dblMakeupGain
                            Next
                        Else
                            For i As Integer = 0 To UBound(currPks)
                                maxVal = currPks(i).d_Amp_Max * dblFraction
                                minVal = currPks(i).e_Amp_Min * dblFraction
                                For intCurr = currPks(i).a_Index_From To currPks(i).b_Index_To Step 2
                                    If outSamples(intCurr) > maxVal Then
                                        outSamples(intCurr) = maxVal
                                    ElseIf outSamples(intCurr) < minVal Then
                                        outSamples(intCurr) = minVal
                                    End If
                                    outSamples(intCurr) = outSamples(intCurr) * dblMakeupGain
                                Next
                            Next
                        End If

                        For intCurr = 1 To UBound(outSamples) Step 2
                            outSamples(intCurr) = _
                                outSamples(intCurr) * dblStrength + _
                                srcSamples(intCurr) * dblUnevenFactor
                        Next

                        'Evaluate the peaks - then filter - then evaluate again
                        rms = fnRmsScan(outSamples, udtLxR.c_RightOnly, False, 0)
                        f_yRmsAfter = rms.a_Percent
                        dblCurrDbFactor = 1
                        If f_yRmsAfter > 0 Then
                            dblCurrDbFactor = dblPointBRight / f_yRmsAfter
                            If dblCurrDbFactor <> 1 Then
                                'setup and run the filter
                                clipThisFactor.a_Channels = udtLxR.c_RightOnly
                                clipThisFactor.c_Factor.a_Percent = dblCurrDbFactor
                                ' outLeft is reused as the buffer for the right result; only its
                                ' odd indices are copied back.
                                outLeft = fnProcessDynamics(outSamples, clipThisFactor, fmtSamplerate)
                                'put filter to right channel
                                For intCurr = 1 To UBound(outSamples) Step 2
                                    outSamples(intCurr) = outLeft(intCurr)
                                Next
                            End If
                        End If

                    End If
                ' The right-only case repeats the right half of b_BothSides without touching the
                ' left channel.
                Case udtLxR.c_RightOnly
                    'Right channel
                    rms = fnRmsScan(outSamples, udtLxR.c_RightOnly, False, 0)
                    dblPointBRight = rms.a_Percent
                    If dblPointBRight > 0 Then
                        currPks = fnCrossingsWavewise(outSamples, udtChannelSelect.b_Only_Channel_Right)
                        If UBound(currPks) = 0 Then
                            maxVal = 32767 * dblFraction
                            minVal = -32768 * dblFraction
                            For intCurr = 1 To UBound(outSamples) Step 2
                                If outSamples(intCurr) > maxVal Then
                                    outSamples(intCurr) = maxVal
                                ElseIf outSamples(intCurr) < minVal Then
                                    outSamples(intCurr) = minVal
                                End If
                                outSamples(intCurr) = outSamples(intCurr) * dblMakeupGain
                            Next
                        Else
                            For i As Integer = 0 To UBound(currPks)
                                maxVal = currPks(i).d_Amp_Max * dblFraction
                                minVal = currPks(i).e_Amp_Min * dblFraction
                                For intCurr = currPks(i).a_Index_From To currPks(i).b_Index_To Step 2
                                    If outSamples(intCurr) > maxVal Then
                                        outSamples(intCurr) = maxVal
                                    ElseIf outSamples(intCurr) < minVal Then
                                        outSamples(intCurr) = minVal
                                    End If
                                    outSamples(intCurr) = outSamples(intCurr) * dblMakeupGain
                                Next
                            Next
                        End If

                        For intCurr = 1 To UBound(outSamples) Step 2
                            outSamples(intCurr) = _
                                outSamples(intCurr) * dblStrength + _
                                srcSamples(intCurr) * dblUnevenFactor
                        Next

                        'Evaluate the peaks - then filter - then evaluate again
                        rms = fnRmsScan(outSamples, udtLxR.c_RightOnly, False, 0)
                        f_yRmsAfter = rms.a_Percent
                        dblCurrDbFactor = 1
                        If f_yRmsAfter > 0 Then
                            dblCurrDbFactor = dblPointBRight / f_yRmsAfter
                            If dblCurrDbFactor <> 1 Then
                                'setup and run the filter
                                clipThisFactor.a_Channels = udtLxR.c_RightOnly
                                clipThisFactor.c_Factor.a_Percent = dblCurrDbFactor
                                outLeft = fnProcessDynamics(outSamples, clipThisFactor, fmtSamplerate)
                                'put filter to right channel
                                For intCurr = 1 To UBound(outSamples) Step 2
                                    outSamples(intCurr) = outLeft(intCurr)
                                Next
                            End If
                        End If
                    End If
                ' This jump is reached only when strength is in range; out-of-range strengths have
                ' already returned the copy.
                Case Else
                    GoTo L1
            End Select
        End If

        ' The normal path returns here; L1 is reached only through On Error or the Case Else jump.
        Return outSamples
L1:
        On Error Resume Next
        fnVolumeClipLegacy = New Short(0) {}
    End Function

    ''' <summary>
    ''' Lowers the volume of randomly chosen blocks of waves - creating a variable volume effect
    ''' </summary>
    ''' <param name="srcSamples">Samples to process, in short (16bit) resolution</param>
    ''' <param name="dblStrength">Sets the strength of the randomization effect, from 0.0 (none) to 1.0 (strongest)</param>
    ''' <param name="uChannels">LEFT channel only, or RIGHT channel only, or BOTH channels can be changed for stereo inputs</param>
    ''' <returns>Processed samples, in short (16bit) resolution</returns>
    Public Function fnVolumeRandomize(ByRef srcSamples() As Short, _
                                     Optional ByVal dblStrength As Double = 0.5, _
                                     Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides) As Short()
        ' Errors, or an unknown uChannels value, jump to L1 and return a one-element array holding
        ' 0.
        On Error GoTo L1
        Dim dblFactor As Double
        Dim i As Integer
        Dim intBufferSize As Integer = UBound(srcSamples)
        Dim tmpSamples(intBufferSize) As Short
        ' All scaling is done on tmpSamples, the full copy of the source.
        System.Buffer.BlockCopy(srcSamples, 0, tmpSamples, 0, System.Buffer.ByteLength(srcSamples))
        Dim currPks() As udtCrossingXY
        ' Only strengths strictly between 0 and 1 change anything. A strength of 0, a negative
        ' value, or 1 or more returns the unchanged copy, unlike the clip functions, which process
        ' 1.
        If dblStrength > 0 Then
            If dblStrength < 1 Then
                ' Inverting strength makes the block gain 0.75 + 0.25 * (1 - s). A strength of 0.5
                ' gives 0.875, 0.2 gives 0.95, and values near 1 approach 0.75, so a chosen block
                ' loses at most a quarter of its level.
                dblStrength = 1 - dblStrength
                Select Case uChannels
                    Case udtLxR.a_LeftOnly
                        ' fnCrossingsPeakwise splits the left channel into peak entries, each with
                        ' an index range.
                        currPks = fnCrossingsPeakwise(tmpSamples, udtChannelSelect.a_Only_Channel_Left)
                        ' At least five entries (UBound above 3) are needed. Blocks start at entry
                        ' 1 and step by 4, each spanning entries j to j + 3. The loop limit of
                        ' UBound - 3 keeps j + 3 inside the array. Example: with UBound 10, the
                        ' blocks are 1–4 and 5–8, and entries 0, 9 and 10 are never scaled.
                        If UBound(currPks, 1) > 3 Then
                            'To ensure the block ends with a zero
                            For j As Integer = 1 To UBound(currPks, 1) - 3 Step 4      'To ensure the block starts with a zero
                                '33% chance of change occurring
                                If Rnd(1) < 0.333 Then
                                    ' Rnd(1) draws the next number in [0, 1), so roughly one block
                                    ' in three is lowered, and the choice differs on every call.
                                    dblFactor = currPks(j).c_Amplitude
                                    dblFactor = 0.75 + 0.25 * dblStrength
                                    ' Scales every second index from the start of the block's
                                    ' first entry to the end of its fourth. The product is rounded
                                    ' back to a Short: 10000 * 0.875 becomes 8750.
                                    For i = currPks(j).a_Index_From To currPks(j + 3).b_Index_To Step 2
                                        tmpSamples(i) *= dblFactor
                                    Next
                                End If
                            Next
                        End If
                    Case udtLxR.b_BothSides
                        'do left first
                        currPks = fnCrossingsPeakwise(tmpSamples, udtChannelSelect.a_Only_Channel_Left)
                        If UBound(currPks, 1) > 3 Then
                            'To ensure the block ends with a zero
                            For j As Integer = 1 To UBound(currPks, 1) - 3 Step 4      'To ensure the block starts with a zero
                                '33% chance of change occurring
                                If Rnd(1) < 0.333 Then
                                    dblFactor = currPks(j).c_Amplitude
                                    dblFactor = 0.75 + 0.25 * dblStrength
                                    For i = currPks(j).a_Index_From To currPks(j + 3).b_Index_To Step 2
                                        tmpSamples(i) *= dblFactor
                                    Next
                                End If
                            Next
                        End If
                        'then do right channel - as if it were its own WAV file
                        currPks = fnCrossingsPeakwise(tmpSamples, udtChannelSelect.b_Only_Channel_Right)
                        ' The right channel goes through the same block rule using its own peak
                        ' entries from the odd indices.
                        If UBound(currPks, 1) > 3 Then
                            'To ensure the block ends with a zero
                            For j As Integer = 1 To UBound(currPks, 1) - 3 Step 4      'To ensure the block starts with a zero
                                '33% chance of change occurring
                                If Rnd(1) < 0.333 Then
                                    dblFactor = currPks(j).c_Amplitude
                                    dblFactor = 0.75 + 0.25 * dblStrength
                                    For i = currPks(j).a_Index_From To currPks(j + 3).b_Index_To Step 2
                                        tmpSamples(i) *= dblFactor
                                    Next
                                End If
                            Next
                        End If
                    Case udtLxR.c_RightOnly
                        'code whole block as if the right channel is it's own WAV file
                        currPks = fnCrossingsPeakwise(tmpSamples, udtChannelSelect.b_Only_Channel_Right)
                        ' Right-only input repeats the right-channel block pass and leaves the
                        ' left samples as copied.
                        If UBound(currPks, 1) > 3 Then
                            'To ensure the block ends with a zero
                            For j As Integer = 1 To UBound(currPks, 1) - 3 Step 4      'To ensure the block starts with a zero
                                '33% chance of change occurring
                                If Rnd(1) < 0.333 Then
                                    dblFactor = currPks(j).c_Amplitude
                                    dblFactor = 0.75 + 0.25 * dblStrength
                                    For i = currPks(j).a_Index_From To currPks(j + 3).b_Index_To Step 2
                                        tmpSamples(i) *= dblFactor
                                    Next
                                End If
                            Next
                        End If
                    Case Else
                        GoTo L1
                End Select
            End If
        End If

        ' Returns the copy, with any lowered blocks; L1 is reached only through On Error or the
        ' Case Else jump.
        Return tmpSamples
L1:
        On Error Resume Next
        ' Failure yields a one-element array holding 0, not Nothing.
        fnVolumeRandomize = New Short(0) {}
    End Function

#End Region

End Module
