' Three sound effects for interleaved 16-bit stereo sample arrays, where even indices hold left
' samples and odd indices hold right samples, and each function works on its own copy.
' fnReverbModified folds a tempo into a fixed range and feeds back tempo-spaced, cross-channel
' echoes. It then mixes wet with dry, spreads the stereo image and restores each channel's
' starting RMS. fnSynthetic smooths the signal, redraws each peak-to-trough run as a half-cosine
' and restores the level. fnSynthesis redraws mid-amplitude lobes between crossings as half-sines.
' Option Strict Off lets the many Double results be assigned straight to Short elements.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Module modWaveEffects7

    ''' <summary>
    ''' Returns the processed copy, or a one-element array when the input has fewer than 3 shorts or
    ''' any step raises an error, so a length of 1 marks failure. The caller's tempos are used
    ''' unless booDetectBPMs is True. A dblStrength outside (0, 1] skips all processing and returns
    ''' the copy after any dead-channel fill.
    ''' </summary>
    Public Function fnReverbModified(ByRef srcSamples() As Short, ByVal intSampleRate As Integer, ByVal dblBpmChLeft As Double, ByVal dblBpmChRight As Double, Optional ByVal dblStrength As Double = 0.5, Optional ByVal booDetectBPMs As Boolean = False) As Short()
        On Error GoTo ErrorHandler
        Dim dblBpmLeft As Double
        Dim dblBpmRight As Double
        Dim dblBeatDurLeft As Double
        Dim dblBeatDurRight As Double
        Dim dblBeatDur_3Qrtrs As Double
        Dim FingerPosLeft As Integer
        Dim FingerPosRight As Integer
        Dim ButtonPosLeft As Double
        Dim ButtonPosRight As Double
        Dim MaxHistoryIndex As Integer
        Dim BufferSrc() As Short
        Dim BufferDest() As Short
        Dim SngOffset As Integer
        Dim ReturnValue() As Short
        Dim B_AttnRmsLeft As Double
        Dim B_AttnRmsRight As Double
        Dim B_RmsLeft As Double
        Dim B_RmsRight As Double
        ' udtFactor requests for fnProcessDynamics; the channel and the gain are set just before
        ' each call.
        Dim Q_LeftOnly As udtFactor
        Dim Q_RightOnly As udtFactor
        Dim dblFactorLeft As Double
        Dim dblFactorRight As Double
        ' The FingerSpace pair is reused: first as the guard spans, then as the short and long tap
        ' distances of each feedback pass.
        Dim FingerSpaceLeft As Integer
        Dim FingerSpaceRight As Integer
        Dim intFingersLeft As Integer
        Dim intFingersRight As Integer
        Dim bytTotalFingers As Byte

        ' Needs at least 3 shorts; anything shorter takes the error path.
        If VB.UBound(srcSamples) > 1 Then
            SngOffset = 0
            ReDim BufferSrc(UBound(srcSamples))
            ' Buffer.ByteLength gives the byte count, so this is a full copy; BufferSrc is the
            ' working buffer from here on.
            Buffer.BlockCopy(srcSamples, 0, BufferSrc, 0, Buffer.ByteLength(srcSamples))

            ' The starting RMS of each channel is kept in B_AttnRms as the target level for the
            ' final restore, while B_Rms is reused later to measure the processed result.
            B_RmsLeft = fnRmsScan(srcSamples, udtLxR.a_LeftOnly, False, 0).a_Percent
            B_AttnRmsLeft = B_RmsLeft
            B_RmsRight = fnRmsScan(srcSamples, udtLxR.c_RightOnly, False, 0).a_Percent
            B_AttnRmsRight = B_RmsRight

            ' If both channels are silent, the copy is returned unprocessed.
            If B_AttnRmsLeft <= 0 And B_AttnRmsRight <= 0 Then GoTo Dry

            ' When one channel is silent, each frame's live sample is copied into it, and the
            ' target level is set to the live channel's level so both end at that level.
            If B_AttnRmsLeft > 0 And B_AttnRmsRight <= 0 Then
                'fill in dead right channel here!
                For SngOffset = 1 To UBound(srcSamples) Step 2
                    BufferSrc(SngOffset) = BufferSrc(SngOffset - 1)
                Next
                B_AttnRmsRight = B_AttnRmsLeft
            ElseIf B_AttnRmsLeft <= 0 And B_AttnRmsRight > 0 Then
                'fill in dead left channel
                For SngOffset = 0 To UBound(srcSamples) - 1 Step 2
                    BufferSrc(SngOffset) = BufferSrc(SngOffset + 1)
                Next
                B_AttnRmsLeft = B_AttnRmsRight
            End If

            ' Snapshot taken after the dead-channel fill; it is the dry signal for the wet/dry
            ' mix.
            ReDim BufferDest(UBound(BufferSrc))
            Buffer.BlockCopy(BufferSrc, 0, BufferDest, 0, Buffer.ByteLength(BufferSrc))

            If booDetectBPMs = True Then
                Dim LChannelPeaks() As udtPeak
                Dim RChannelPeaks() As udtPeak

                ' Tempo is detected on the filled buffer, and element 0's h_avgBpm is read as the
                ' channel's tempo.
                LChannelPeaks = fnPeakScan(BufferSrc, intSampleRate, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, True)
                RChannelPeaks = fnPeakScan(BufferSrc, intSampleRate, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, True)

                dblBpmChLeft = LChannelPeaks(0).h_avgBpm
                dblBpmChRight = RChannelPeaks(0).h_avgBpm

                ' A detected tempo outside (30, 300] falls back to 165.
                If dblBpmChLeft <= 30 Or dblBpmChLeft > 300 Then
                    dblBpmChLeft = 165
                End If
                If dblBpmChRight <= 30 Or dblBpmChRight > 300 Then
                    dblBpmChRight = 165
                End If
            End If

            dblBpmLeft = dblBpmChLeft
            dblBpmRight = dblBpmChRight

            ' Values above 480 or at or below zero become 480; then, if only one side sits at 480,
            ' it takes the other side's tempo.
            If dblBpmLeft > 480 Then dblBpmLeft = 480
            If dblBpmRight > 480 Then dblBpmRight = 480
            If dblBpmLeft <= 0 Then dblBpmLeft = 480
            If dblBpmRight <= 0 Then dblBpmRight = 480
            If dblBpmLeft >= 480 And dblBpmRight < 480 Then
                dblBpmLeft = dblBpmRight
            ElseIf dblBpmRight >= 480 And dblBpmLeft < 480 Then
                dblBpmRight = dblBpmLeft
            End If
            ' Octave fold: double until at least 330, halve until below 110, then double once, so
            ' the result lands in [110, 220). Traces: 120 goes 240, 480, then 240, 120, 60, then
            ' 120; 90 gives 180; 250 gives 125; a fallback 480 gives 120.
            If dblBpmLeft > 0 Then
                Do Until dblBpmLeft >= 330
                    dblBpmLeft *= 2
                Loop
                Do Until dblBpmLeft < 110
                    dblBpmLeft /= 2
                Loop
                dblBpmLeft *= 2
            End If
            If dblBpmRight > 0 Then
                Do Until dblBpmRight >= 330
                    dblBpmRight *= 2
                Loop
                Do Until dblBpmRight < 110
                    dblBpmRight /= 2
                Loop
                dblBpmRight *= 2
            End If

            ' Beat length in seconds; after the fold it lies in (0.273, 0.545].
            dblBeatDurLeft = 60 / dblBpmLeft
            dblBeatDurRight = 60 / dblBpmRight
            ' The clamps below leave 0.666 unchanged, and the scaling gives 0.332334, the feedback
            ' weight b used for both channels.
            dblBeatDur_3Qrtrs = 0.666

            ' Keeps the span computation from collapsing on a zero or negative rate.
            If intSampleRate < 1 Then intSampleRate = 1
            ' The beat length is expressed in interleaved shorts and forced even so a tap stays on
            ' the same channel. At 120 BPM and 44100 Hz: 0.5 × 88200 / 2 = 22050, times 2 gives
            ' 44100.
            FingerPosLeft = Math.Floor(dblBeatDurLeft * (intSampleRate * 2.0) / 2) * 2
            FingerPosRight = Math.Floor(dblBeatDurRight * (intSampleRate * 2.0) / 2) * 2

            If dblBeatDur_3Qrtrs < 0.00003051850947599719 Then dblBeatDur_3Qrtrs = 0.00003051850947599719
            If dblBeatDur_3Qrtrs > 0.999969481490524 Then dblBeatDur_3Qrtrs = 0.999969481490524
            dblBeatDur_3Qrtrs *= 0.499

            ButtonPosRight = dblBeatDur_3Qrtrs
            ButtonPosLeft = dblBeatDur_3Qrtrs

            FingerSpaceLeft = FingerPosLeft
            FingerSpaceRight = FingerPosRight

            ' Spans of zero or at least the buffer length cannot be tapped, so the unprocessed
            ' copy is returned.
            If FingerSpaceLeft < 1 Then GoTo Dry
            If FingerSpaceRight < 1 Then GoTo Dry
            If FingerSpaceLeft >= UBound(BufferSrc) - 1 Then GoTo Dry
            If FingerSpaceRight >= UBound(BufferSrc) Then GoTo Dry

            ' The ×2 and \2 cancel, so the long tap is the sum of both beat spans, e.g. 44100 +
            ' 44100 = 88200 shorts.
            MaxHistoryIndex = (FingerSpaceLeft + FingerSpaceRight) * 2
            MaxHistoryIndex = MaxHistoryIndex \ 2
            ' The head loops below run up to this span, so it too must fit the buffer.
            If MaxHistoryIndex >= UBound(BufferSrc) Then GoTo Dry

            FingerSpaceLeft = 0
            FingerSpaceRight = 0
            SngOffset = 0
            ' Three feedback passes, with the tap spacing divided by 3, then 2, then 1.
            bytTotalFingers = 3

            ' Strengths outside (0, 1] fall through to Dry with the unprocessed copy.
            If dblStrength > 0 Then 'best place to get it
                If dblStrength <= 1 Then
                    Dim amtb As Double

                    ' amtb is the dry weight, so wet plus dry weights sum to 1.
                    amtb = 1 - dblStrength
                    FingerSpaceLeft = FingerPosLeft \ 2
                    FingerSpaceRight = MaxHistoryIndex \ 2

                    'this is the only loop to toast
                    'left channel
                    For intFingersLeft = bytTotalFingers To 1 Step -1
                        ' Each pass divides both spans by the pass number and rounds down to even.
                        ' With 44100 and 88200 this gives 14700/29400, 22050/44100, then
                        ' 44100/88200.
                        FingerSpaceLeft = (CInt(FingerPosLeft / intFingersLeft) \ 2) * 2
                        FingerSpaceRight = (CInt(MaxHistoryIndex / intFingersLeft) \ 2) * 2

                        ' Left samples before the long tap have no history, so they are only
                        ' pulled toward the first left sample with weight b.
                        For SngOffset = 0 To FingerSpaceRight - 2 Step 2
                            BufferSrc(SngOffset) = BufferSrc(SngOffset) * (1 - ButtonPosLeft) + BufferSrc(0) * ButtonPosLeft
                        Next
                        ' Runs in place and ascending, so the taps read samples this pass has
                        ' already rewritten, and echoes feed back on themselves. The weights sum
                        ' to 1 − 0.001·b, below one, so in-range samples stay in range.
                        For SngOffset = FingerSpaceRight To UBound(BufferSrc) - 1 Step 2
                            BufferSrc(SngOffset) = _
                                BufferSrc(SngOffset) * (1 - ButtonPosLeft) + _
                                BufferSrc(SngOffset - FingerSpaceLeft) * (0.666 * ButtonPosLeft) + _
                                BufferSrc(SngOffset - FingerSpaceRight + 1) * (0.333 * ButtonPosLeft)
                        Next
                    Next

                    ' Wet/dry mix for the left channel, against the snapshot in BufferDest.
                    For SngOffset = 0 To UBound(BufferSrc) - 1 Step 2
                        BufferSrc(SngOffset) = BufferSrc(SngOffset) * dblStrength + BufferDest(SngOffset) * amtb
                    Next

                    ' The right channel repeats the same three passes on odd indices with its own
                    ' beat span.
                    FingerSpaceLeft = FingerPosRight \ 2
                    FingerSpaceRight = MaxHistoryIndex \ 2

                    'this is the only loop to toast
                    'right channel
                    For intFingersRight = bytTotalFingers To 1 Step -1
                        FingerSpaceLeft = (CInt(FingerPosRight / intFingersRight) \ 2) * 2
                        FingerSpaceRight = (CInt(MaxHistoryIndex / intFingersRight) \ 2) * 2

                        ' Head region of the right channel, pulled toward the first right sample.
                        For SngOffset = 1 To FingerSpaceRight - 1 Step 2
                            BufferSrc(SngOffset) = BufferSrc(SngOffset) * (1 - ButtonPosRight) + BufferSrc(1) * ButtonPosRight
                        Next
                        ' Starting at 1 + FingerSpaceRight keeps the long-tap index SngOffset −
                        ' FingerSpaceRight − 1 at zero or above; that index is even, so the long
                        ' tap reads a left-channel sample.
                        For SngOffset = 1 + FingerSpaceRight To UBound(BufferSrc) Step 2
                            BufferSrc(SngOffset) = _
                                BufferSrc(SngOffset) * (1 - ButtonPosRight) + _
                                BufferSrc(SngOffset - FingerSpaceLeft) * (0.666 * ButtonPosRight) + _
                                BufferSrc(SngOffset - FingerSpaceRight - 1) * (0.333 * ButtonPosRight)
                        Next
                    Next

                    ' Wet/dry mix for the right channel.
                    For SngOffset = 1 To UBound(BufferSrc) Step 2
                        BufferSrc(SngOffset) = BufferSrc(SngOffset) * dblStrength + BufferDest(SngOffset) * amtb
                    Next

                    ' Stereo spread: each side is halved and a third of the other side's half is
                    ' subtracted. For L = 3000 and R = 600: 1500 − 100 = 1400, and 300 − 500 =
                    ' −200.
                    For SngOffset = 0 To UBound(BufferSrc) - 1 Step 2
                        Dim chl1 As Short
                        Dim chr1 As Short
                        Dim chl2 As Short
                        Dim chr2 As Short

                        chl1 = BufferSrc(SngOffset) \ 2
                        chr1 = BufferSrc(SngOffset + 1) \ 2

                        ' Unary minus binds before \, and \ truncates toward zero.
                        chl2 = -chr1 \ 3
                        chr2 = -chl1 \ 3

                        BufferSrc(SngOffset) = chl1 + chl2
                        BufferSrc(SngOffset + 1) = chr1 + chr2
                    Next

                    ' Level restore: the gain is the target RMS over the current RMS, e.g. 0.2 /
                    ' 0.1 gives 2. Only even indices are copied back from fnProcessDynamics, so
                    ' the right channel is untouched here.
                    B_RmsLeft = fnRmsScan(BufferSrc, udtLxR.a_LeftOnly, False, 0).a_Percent
                    dblFactorLeft = 1
                    If B_RmsLeft > 0 Then
                        dblFactorLeft = B_AttnRmsLeft / B_RmsLeft
                        If dblFactorLeft <> 1 Then
                            Q_LeftOnly.a_Channels = udtLxR.a_LeftOnly
                            Q_LeftOnly.c_Factor.a_Percent = dblFactorLeft
                            ReturnValue = fnProcessDynamics(BufferSrc, Q_LeftOnly, intSampleRate)
                            For SngOffset = 0 To UBound(BufferSrc) - 1 Step 2
                                BufferSrc(SngOffset) = ReturnValue(SngOffset)
                            Next
                        End If
                    End If
                    ' The right level is measured after the left restore, and only odd indices are
                    ' copied back, so each channel is corrected independently.
                    B_RmsRight = fnRmsScan(BufferSrc, udtLxR.c_RightOnly, False, 0).a_Percent
                    dblFactorRight = 1
                    If B_RmsRight > 0 Then
                        dblFactorRight = B_AttnRmsRight / B_RmsRight
                        If dblFactorRight <> 1 Then
                            Q_RightOnly.a_Channels = udtLxR.c_RightOnly
                            Q_RightOnly.c_Factor.a_Percent = dblFactorRight
                            ReturnValue = fnProcessDynamics(BufferSrc, Q_RightOnly, intSampleRate)
                            For SngOffset = 1 To UBound(BufferSrc) Step 2
                                BufferSrc(SngOffset) = ReturnValue(SngOffset)
                            Next
                        End If
                    End If
                End If
            End If
' Reached on silence, on span guards, on a strength out of range or at the normal end; all return
' BufferSrc.
Dry:
            fnReverbModified = BufferSrc
        Else
            ' Input of fewer than 3 shorts.
            GoTo ErrorHandler
        End If
        Exit Function
' Resume Next keeps the ReDim here from raising again; the result is a single zero sample.
ErrorHandler:
        On Error Resume Next
        ReDim ReturnValue(0)
        fnReverbModified = ReturnValue
        Exit Function
    End Function

    ''' <summary>
    ''' Builds on fnSmooth, then redraws each adjacent peak/trough run of each selected channel as a
    ''' half-cosine between the two extremes, mixed in at dblStrength, and finally restores each
    ''' channel's smoothed RMS. Any failure shows a message box and returns a copy of the unsmoothed
    ''' input.
    ''' </summary>
    Public Function fnSynthetic(ByRef srcSamples() As Short, ByVal intSampleRate As Integer, Optional ByVal dblStrength As Double = 0.5, Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides) As Short()
        'characteristic is that output = input framing, with significant additional detail inserted
        'primarily, this function was designed to give boaty-sounding signals more of a synth/strings/world music tone!
        On Error GoTo ErrorHandler

        ' Needs at least 6 shorts and a positive sample rate.
        If VB.UBound(srcSamples) < 5 Then GoTo ErrorHandler
        If intSampleRate < 1 Then GoTo ErrorHandler

        If dblStrength < 0 Then dblStrength = 0
        If dblStrength > 1 Then dblStrength = 1
        ' Segments are read through TableFloat, so it must be ready first.
        If fnIsReadyTableFloat() = False Then GoTo ErrorHandler

        Dim RightEnd As Integer
        Dim LeftEnd As Integer

        Dim B_AttnRmsLeft As Double
        Dim B_AttnRmsRight As Double
        Dim B_RmsLeft As Double
        Dim B_RmsRight As Double

        Dim BufferSrc() As Short
        Dim ReturnValue() As Short

        Dim amta As Double

        Dim t0 As Double
        Dim ts0 As Double

        Dim sngIndexLeft As Integer
        Dim sngIndexRight As Integer
        Dim sngIndexPeakRight As Integer
        Dim idx2 As Integer

        Dim BuiltPeaksLeft() As udtPeak
        Dim BuiltPeaksRight() As udtPeak

        Dim sngIndexPrevious As Integer

        Dim N2_minus_1(1) As Double
        Dim c1 As Double
        Dim c1_plus_sn As Double
        Dim sn As Double

        Dim TweenRelPercent As Double
        Dim TweenAbsOffset As Double
        Dim TweenArcRad As Double
        Dim TweenOffsetAngle As Double
        Dim TweenAdd As Double

        Dim BuiltAmplitude As Double

        Dim BuiltPeaksRightAfter() As udtPeak

        Dim dblFactorLeft As Double
        Dim dblFactorRight As Double

        ReDim ReturnValue(0)

        ' All segment reads come from this smoothed result rather than from BufferSrc, so a
        ' rewritten segment never feeds into the next one.
        ReturnValue = fnSmooth(srcSamples, dblStrength, uChannels, intSampleRate)

        ' Element 0's f_yRms is used as the channel level, and the segment loops start at element
        ' 1.
        BuiltPeaksLeft = fnPeakScan(ReturnValue, intSampleRate, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)
        BuiltPeaksRight = fnPeakScan(ReturnValue, intSampleRate, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)

        ' At least four peak entries per channel are required.
        If VB.UBound(BuiltPeaksLeft) < 3 Then GoTo ErrorHandler
        If VB.UBound(BuiltPeaksRight) < 3 Then GoTo ErrorHandler

        B_RmsLeft = BuiltPeaksLeft(0).f_yRms
        B_RmsRight = BuiltPeaksRight(0).f_yRms

        ' A silent channel returns the smoothed copy without redrawing.
        If B_RmsLeft <= 0 Or B_RmsRight <= 0 Then
            ReDim BufferSrc(UBound(ReturnValue))
            Buffer.BlockCopy(ReturnValue, 0, BufferSrc, 0, Buffer.ByteLength(ReturnValue))
            GoTo dry
        End If

        B_AttnRmsLeft = 0
        B_AttnRmsRight = 0
        LeftEnd = 0
        RightEnd = 0
        idx2 = 0
        sngIndexPrevious = 0
        BuiltAmplitude = 0
        TweenAbsOffset = 0
        TweenAdd = 0
        sn = 0
        c1 = 0
        TweenRelPercent = 0

        ' ts0 is one full cycle in radians, and the tween phase below is a fraction of it.
        t0 = Math.PI * 2
        ts0 = t0 * 1

        TweenOffsetAngle = 0
        TweenArcRad = 0
        c1_plus_sn = 0

        ReDim BufferSrc(UBound(ReturnValue))
        Buffer.BlockCopy(ReturnValue, 0, BufferSrc, 0, Buffer.ByteLength(ReturnValue))

        ' Since strength was clamped to [0, 1], only zero skips the redraw and returns the
        ' smoothed copy.
        If dblStrength > 0 Then
            If dblStrength <= 1 Then
                amta = 1 - dblStrength

                'loops start here
                If uChannels = udtLxR.a_LeftOnly Or uChannels = udtLxR.b_BothSides Then
                    ' Stops at UBound − 1 so that element sngIndexLeft + 1 exists.
                    For sngIndexLeft = 1 To UBound(BuiltPeaksLeft) - 1
                        'if ystyle = crosshigh
                        'reduce negative (down) slope to zero nearest 0
                        If BuiltPeaksLeft(sngIndexLeft).e_yStyle = udtBumpStyle.b_PeakPos And BuiltPeaksLeft(sngIndexLeft + 1).e_yStyle = udtBumpStyle.d_TroughNeg Then
                            ' c_xMaxMin values are used as buffer indices, and stepping by 2 keeps
                            ' to LeftEnd's channel. idx2 counts samples inclusive, e.g. 100 to 120
                            ' gives 11.
                            LeftEnd = BuiltPeaksLeft(sngIndexLeft).c_xMaxMin
                            RightEnd = BuiltPeaksLeft(sngIndexLeft + 1).c_xMaxMin
                            idx2 = ((RightEnd - LeftEnd) \ 2) + 1
                            'tween between to close overlap using cosine function

                            If idx2 > 1 Then
                                ' Peak to trough: with P and T the two absolute maxima, (cos +
                                ' 1)·(P+T)/2 − T starts at P when the phase is 0 and reaches −T at
                                ' half a cycle.
                                BuiltAmplitude = BuiltPeaksLeft(sngIndexLeft).d_yAbsMax + BuiltPeaksLeft(sngIndexLeft + 1).d_yAbsMax
                                TweenAdd = BuiltAmplitude / 2
                                sn = -BuiltPeaksLeft(sngIndexLeft + 1).d_yAbsMax

                                ReDim N2_minus_1(idx2 - 1)
                                sngIndexPrevious = -1
                                For sngIndexRight = LeftEnd To RightEnd Step 2
                                    sngIndexPrevious = sngIndexPrevious + 1
                                    ' Adding 32768 shifts the Short range −32768..32767 to the
                                    ' index range 0..65535.
                                    N2_minus_1(sngIndexPrevious) = TableFloat(ReturnValue(sngIndexRight) + 32768)
                                Next

                                ' The phase steps by 1/(2·idx2), so idx2 samples sweep from 0 to
                                ' just under half a cycle; e.g. 11 samples end at 10/22.
                                c1 = 1 / (idx2 * 2)
                                TweenRelPercent = 0

                                For sngIndexPrevious = 0 To UBound(N2_minus_1)
                                    TweenArcRad = ts0 * TweenRelPercent
                                    TweenOffsetAngle = (Math.Cos(TweenArcRad) + 1) * TweenAdd
                                    c1_plus_sn = TweenOffsetAngle + sn
                                    ' The table value keeps weight amta and the curve gets
                                    ' dblStrength.
                                    N2_minus_1(sngIndexPrevious) = N2_minus_1(sngIndexPrevious) * amta + c1_plus_sn * dblStrength
                                    TweenRelPercent = TweenRelPercent + c1
                                Next

                                sngIndexPrevious = -1
                                ' Stops at RightEnd − 2, so the sample at the next extremum is
                                ' left for the pair that starts there.
                                For sngIndexRight = LeftEnd To RightEnd - 2 Step 2
                                    sngIndexPrevious = sngIndexPrevious + 1
                                    ' Maps −1 to −32768, 1 to 32767, and 0 to 0, since Math.Round
                                    ' takes 32767.5 to the even 32768.
                                    N2_minus_1(sngIndexPrevious) = Math.Round(((N2_minus_1(sngIndexPrevious) / 2) + 0.5) * 65535) - 32768
                                    BufferSrc(sngIndexRight) = N2_minus_1(sngIndexPrevious)
                                Next

                            End If

                            'if ystyle = crosslow
                            'reduce positive (up) slope to zero nearest 0
                        ElseIf BuiltPeaksLeft(sngIndexLeft).e_yStyle = udtBumpStyle.d_TroughNeg And BuiltPeaksLeft(sngIndexLeft + 1).e_yStyle = udtBumpStyle.b_PeakPos Then
                            ' Trough to peak: sn is now the first (trough) magnitude.
                            LeftEnd = BuiltPeaksLeft(sngIndexLeft).c_xMaxMin
                            RightEnd = BuiltPeaksLeft(sngIndexLeft + 1).c_xMaxMin
                            idx2 = ((RightEnd - LeftEnd) \ 2) + 1
                            'tween between to close overlap using cosine function

                            If idx2 > 1 Then
                                BuiltAmplitude = BuiltPeaksLeft(sngIndexLeft).d_yAbsMax + BuiltPeaksLeft(sngIndexLeft + 1).d_yAbsMax
                                TweenAdd = BuiltAmplitude / 2
                                sn = -BuiltPeaksLeft(sngIndexLeft).d_yAbsMax

                                ReDim N2_minus_1(idx2 - 1)
                                sngIndexPrevious = -1
                                For sngIndexRight = LeftEnd To RightEnd Step 2
                                    sngIndexPrevious = sngIndexPrevious + 1
                                    N2_minus_1(sngIndexPrevious) = TableFloat(ReturnValue(sngIndexRight) + 32768)
                                Next

                                c1 = 1 / (idx2 * 2)
                                ' Starting at half a cycle makes the curve begin at −T and rise
                                ' toward P.
                                TweenRelPercent = 0.5

                                For sngIndexPrevious = 0 To UBound(N2_minus_1)
                                    TweenArcRad = ts0 * TweenRelPercent
                                    TweenOffsetAngle = (Math.Cos(TweenArcRad) + 1) * TweenAdd
                                    c1_plus_sn = TweenOffsetAngle + sn
                                    N2_minus_1(sngIndexPrevious) = N2_minus_1(sngIndexPrevious) * amta + c1_plus_sn * dblStrength
                                    TweenRelPercent = TweenRelPercent + c1
                                Next

                                sngIndexPrevious = -1
                                For sngIndexRight = LeftEnd To RightEnd - 2 Step 2
                                    sngIndexPrevious = sngIndexPrevious + 1
                                    N2_minus_1(sngIndexPrevious) = Math.Round(((N2_minus_1(sngIndexPrevious) / 2) + 0.5) * 65535) - 32768
                                    BufferSrc(sngIndexRight) = N2_minus_1(sngIndexPrevious)
                                Next

                            End If
                        End If
                    Next
                End If

                If uChannels = udtLxR.b_BothSides Or uChannels = udtLxR.c_RightOnly Then
                    ' The right-channel peak list gets the same two cases and the same curve
                    ' construction.
                    For sngIndexPeakRight = 1 To UBound(BuiltPeaksRight) - 1
                        'reduce negative (down) slope to zero nearest 0
                        If BuiltPeaksRight(sngIndexPeakRight).e_yStyle = udtBumpStyle.b_PeakPos And BuiltPeaksRight(sngIndexPeakRight + 1).e_yStyle = udtBumpStyle.d_TroughNeg Then
                            LeftEnd = BuiltPeaksRight(sngIndexPeakRight).c_xMaxMin
                            RightEnd = BuiltPeaksRight(sngIndexPeakRight + 1).c_xMaxMin
                            idx2 = ((RightEnd - LeftEnd) \ 2) + 1

                            'tween between to close overlap using cosine function
                            If idx2 > 1 Then
                                BuiltAmplitude = BuiltPeaksRight(sngIndexPeakRight).d_yAbsMax + BuiltPeaksRight(sngIndexPeakRight + 1).d_yAbsMax
                                TweenAdd = BuiltAmplitude / 2
                                sn = -BuiltPeaksRight(sngIndexPeakRight + 1).d_yAbsMax

                                ReDim N2_minus_1(idx2 - 1)
                                sngIndexPrevious = -1
                                For sngIndexRight = LeftEnd To RightEnd Step 2
                                    sngIndexPrevious = sngIndexPrevious + 1
                                    N2_minus_1(sngIndexPrevious) = TableFloat(ReturnValue(sngIndexRight) + 32768)
                                Next

                                c1 = 1 / (idx2 * 2)
                                TweenRelPercent = 0

                                For sngIndexPrevious = 0 To UBound(N2_minus_1)
                                    TweenArcRad = ts0 * TweenRelPercent
                                    TweenOffsetAngle = (Math.Cos(TweenArcRad) + 1) * TweenAdd
                                    c1_plus_sn = TweenOffsetAngle + sn
                                    N2_minus_1(sngIndexPrevious) = N2_minus_1(sngIndexPrevious) * amta + c1_plus_sn * dblStrength
                                    TweenRelPercent = TweenRelPercent + c1
                                Next

                                sngIndexPrevious = -1
                                For sngIndexRight = LeftEnd To RightEnd - 2 Step 2
                                    sngIndexPrevious = sngIndexPrevious + 1
                                    N2_minus_1(sngIndexPrevious) = Math.Round(((N2_minus_1(sngIndexPrevious) / 2) + 0.5) * 65535) - 32768
                                    BufferSrc(sngIndexRight) = N2_minus_1(sngIndexPrevious)
                                Next

                            End If

                            'reduce positive (up) slope to zero nearest 0
                        ElseIf BuiltPeaksRight(sngIndexPeakRight).e_yStyle = udtBumpStyle.d_TroughNeg And BuiltPeaksRight(sngIndexPeakRight + 1).e_yStyle = udtBumpStyle.b_PeakPos Then
                            LeftEnd = BuiltPeaksRight(sngIndexPeakRight).c_xMaxMin
                            RightEnd = BuiltPeaksRight(sngIndexPeakRight + 1).c_xMaxMin
                            idx2 = ((RightEnd - LeftEnd) \ 2) + 1

                            'tween between to close overlap using cosine function
                            If idx2 > 1 Then
                                BuiltAmplitude = BuiltPeaksRight(sngIndexPeakRight).d_yAbsMax + BuiltPeaksRight(sngIndexPeakRight + 1).d_yAbsMax
                                TweenAdd = BuiltAmplitude / 2
                                sn = -BuiltPeaksRight(sngIndexPeakRight).d_yAbsMax

                                ReDim N2_minus_1(idx2 - 1)
                                sngIndexPrevious = -1
                                For sngIndexRight = LeftEnd To RightEnd Step 2
                                    sngIndexPrevious = sngIndexPrevious + 1
                                    N2_minus_1(sngIndexPrevious) = TableFloat(ReturnValue(sngIndexRight) + 32768)
                                Next

                                c1 = 1 / (idx2 * 2)
                                TweenRelPercent = 0.5

                                For sngIndexPrevious = 0 To UBound(N2_minus_1)
                                    TweenArcRad = ts0 * TweenRelPercent
                                    TweenOffsetAngle = (Math.Cos(TweenArcRad) + 1) * TweenAdd
                                    c1_plus_sn = TweenOffsetAngle + sn
                                    N2_minus_1(sngIndexPrevious) = N2_minus_1(sngIndexPrevious) * amta + c1_plus_sn * dblStrength
                                    TweenRelPercent = TweenRelPercent + c1
                                Next

                                sngIndexPrevious = -1
                                For sngIndexRight = LeftEnd To RightEnd - 2 Step 2
                                    sngIndexPrevious = sngIndexPrevious + 1
                                    N2_minus_1(sngIndexPrevious) = Math.Round(((N2_minus_1(sngIndexPrevious) / 2) + 0.5) * 65535) - 32768
                                    BufferSrc(sngIndexRight) = N2_minus_1(sngIndexPrevious)
                                Next

                            End If
                        End If
                    Next

                End If

                ' The left channel is rescanned after the edits; BuiltPeaksRightAfter holds this
                ' left scan and then the right scan.
                BuiltPeaksRightAfter = fnPeakScan(BufferSrc, intSampleRate, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)

                B_AttnRmsLeft = BuiltPeaksRightAfter(0).f_yRms

                dblFactorLeft = 1
                If B_AttnRmsLeft > 0 Then
                    ' Restoring gain is the pre-edit RMS over the post-edit RMS, e.g. 0.3 / 0.25
                    ' gives 1.2; only even indices are copied back.
                    dblFactorLeft = B_RmsLeft / B_AttnRmsLeft

                    If dblFactorLeft <> 1 Then
                        ReturnValue = fnVolumeChangeModified(BufferSrc, dblFactorLeft, True, False, False, intSampleRate, udtLxR.a_LeftOnly)
                        For sngIndexRight = 0 To UBound(BufferSrc) - 1 Step 2
                            BufferSrc(sngIndexRight) = ReturnValue(sngIndexRight)
                        Next
                    End If
                End If

                ' The right correction runs whatever uChannels is, just as the left one does.
                BuiltPeaksRightAfter = fnPeakScan(BufferSrc, intSampleRate, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)

                B_AttnRmsRight = BuiltPeaksRightAfter(0).f_yRms

                dblFactorRight = 1
                If B_AttnRmsRight > 0 Then
                    dblFactorRight = B_RmsRight / B_AttnRmsRight

                    If dblFactorRight <> 1 Then
                        ReturnValue = fnVolumeChangeModified(BufferSrc, dblFactorRight, True, False, False, intSampleRate, udtLxR.c_RightOnly)
                        For sngIndexRight = 1 To UBound(BufferSrc) Step 2
                            BufferSrc(sngIndexRight) = ReturnValue(sngIndexRight)
                        Next
                    End If
                End If
            End If
        End If
' The normal exit returns here, so the handler below runs only when jumped to.
dry:
        Return BufferSrc
ErrorHandler:
        ' The handler returns a copy of the original, unsmoothed srcSamples when it has more than
        ' one element, else a single zero sample.
        MsgBox("Error in synthetic!")
        On Error Resume Next
        ReDim ReturnValue(0)
        If UBound(srcSamples) > 0 Then
            ReDim ReturnValue(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, ReturnValue, 0, Buffer.ByteLength(srcSamples))
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Reshapes each selected channel by replacing the lobes between crossings whose amplitude is
    ''' mid-level with a half-sine of the same sign, mixed with the source at dblStrength. Unknown
    ''' uChannels values and errors return a one-element array.
    ''' </summary>
    Public Function fnSynthesis(ByRef srcSamples() As Short, Optional ByVal dblStrength As Double = 0.5, Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides) As Short()
        'characteristic is that output = input framing, with significant additional detail inserted
        'primarily designed to give boaty-sounding signals more of a synth/strings/world music tone!
        On Error GoTo ErrorHandler
        Dim amt As Double
        Dim amtb As Double
        Dim amta As Double
        Dim ReturnValue() As Short
        ' The crossing scans read this copy, while the dry term of the mix always comes from
        ' srcSamples.
        ReDim ReturnValue(UBound(srcSamples))
        Buffer.BlockCopy(srcSamples, 0, ReturnValue, 0, Buffer.ByteLength(srcSamples))
        Dim ts0 As Double
        Dim idx2 As Integer
        Dim tempdouble As Double
        Dim MostMaxima As Integer
        Dim fw As Double
        Dim fd As Double
        Dim fdStep As Double
        Dim idxPrevious As Integer
        Dim uPks() As udtCrossingXY

        ' Only spans whose c_Amplitude lies strictly between one third and two thirds are redrawn.
        amta = 0.3333333333333333
        amt = 1 - amta
        ts0 = Math.PI * 2

        If dblStrength > 0 Then
            If dblStrength <= 1 Then
                ' amtb is the weight of the original sample in the mix.
                amtb = 1 - dblStrength
                Select Case uChannels
                    Case udtLxR.a_LeftOnly
                        uPks = fnCrossingsPeakwise(ReturnValue, udtChannelSelect.a_Only_Channel_Left)
                        ' At least two crossing spans are needed before anything is redrawn.
                        If UBound(uPks) > 0 Then
                            For idxPrevious = 0 To UBound(uPks)
                                tempdouble = uPks(idxPrevious).c_Amplitude
                                If tempdouble > amta Then
                                    If tempdouble < amt Then
                                        ' MostMaxima counts interleaved indices while the loop
                                        ' visits every second one, so the phase step 1/MostMaxima
                                        ' covers about half a cycle. From 100 to 140: 41 indices,
                                        ' 21 samples, and the phase runs 0 to 0.488.
                                        MostMaxima = uPks(idxPrevious).b_Index_To - uPks(idxPrevious).a_Index_From + 1
                                        If MostMaxima > 1 Then
                                            fdStep = 1 / MostMaxima
                                            ' A positive lobe starts the sine at phase 0 (rising
                                            ' half) and a negative one at 0.5 (falling half).
                                            ' Height is 32767 or 32768 × amplitude × 0.96875, e.g.
                                            ' 0.5 gives about 15871.
                                            If uPks(idxPrevious).d_Amp_Max > 0 Then
                                                fd = 0
                                                fw = 32767 * (tempdouble * 0.96875)
                                            ElseIf uPks(idxPrevious).e_Amp_Min < 0 Then
                                                fd = 0.5
                                                fw = 32768 * (tempdouble * 0.96875)
                                            End If
                                            For idx2 = uPks(idxPrevious).a_Index_From To uPks(idxPrevious).b_Index_To Step 2
                                                ' The pure sine is written first, then blended in
                                                ' place with the source sample.
                                                ReturnValue(idx2) = fw * Math.Sin(ts0 * fd)
                                                ReturnValue(idx2) = ReturnValue(idx2) * dblStrength + srcSamples(idx2) * amtb
                                                fd = fd + fdStep
                                            Next idx2
                                        End If
                                    End If
                                End If
                            Next idxPrevious
                        End If
                    Case udtLxR.b_BothSides
                        ' Both sides: the left pass runs first, then the same pass for the right
                        ' channel.
                        uPks = fnCrossingsPeakwise(ReturnValue, udtChannelSelect.a_Only_Channel_Left)
                        If UBound(uPks) > 0 Then
                            For idxPrevious = 0 To UBound(uPks)
                                tempdouble = uPks(idxPrevious).c_Amplitude
                                If tempdouble > amta Then
                                    If tempdouble < amt Then
                                        MostMaxima = uPks(idxPrevious).b_Index_To - uPks(idxPrevious).a_Index_From + 1
                                        If MostMaxima > 1 Then
                                            fdStep = 1 / MostMaxima
                                            If uPks(idxPrevious).d_Amp_Max > 0 Then
                                                fd = 0
                                                fw = 32767 * (tempdouble * 0.96875)
                                            ElseIf uPks(idxPrevious).e_Amp_Min < 0 Then
                                                fd = 0.5
                                                fw = 32768 * (tempdouble * 0.96875)
                                            End If
                                            For idx2 = uPks(idxPrevious).a_Index_From To uPks(idxPrevious).b_Index_To Step 2
                                                ReturnValue(idx2) = fw * Math.Sin(ts0 * fd)
                                                ReturnValue(idx2) = ReturnValue(idx2) * dblStrength + srcSamples(idx2) * amtb
                                                fd = fd + fdStep
                                            Next idx2
                                        End If
                                    End If
                                End If
                            Next idxPrevious
                        End If
                        ' The right scan reads ReturnValue after the left edits.
                        uPks = fnCrossingsPeakwise(ReturnValue, udtChannelSelect.b_Only_Channel_Right)
                        If UBound(uPks) > 0 Then
                            For idxPrevious = 0 To UBound(uPks)
                                tempdouble = uPks(idxPrevious).c_Amplitude
                                If tempdouble > amta Then
                                    If tempdouble < amt Then
                                        MostMaxima = uPks(idxPrevious).b_Index_To - uPks(idxPrevious).a_Index_From + 1
                                        If MostMaxima > 1 Then
                                            fdStep = 1 / MostMaxima
                                            If uPks(idxPrevious).d_Amp_Max > 0 Then
                                                fd = 0
                                                fw = 32767 * (tempdouble * 0.96875)
                                            ElseIf uPks(idxPrevious).e_Amp_Min < 0 Then
                                                fd = 0.5
                                                fw = 32768 * (tempdouble * 0.96875)
                                            End If
                                            For idx2 = uPks(idxPrevious).a_Index_From To uPks(idxPrevious).b_Index_To Step 2
                                                ReturnValue(idx2) = fw * Math.Sin(ts0 * fd)
                                                ReturnValue(idx2) = ReturnValue(idx2) * dblStrength + srcSamples(idx2) * amtb
                                                fd = fd + fdStep
                                            Next idx2
                                        End If
                                    End If
                                End If
                            Next idxPrevious
                        End If
                    Case udtLxR.c_RightOnly
                        uPks = fnCrossingsPeakwise(ReturnValue, udtChannelSelect.b_Only_Channel_Right)
                        If UBound(uPks) > 0 Then
                            For idxPrevious = 0 To UBound(uPks)
                                tempdouble = uPks(idxPrevious).c_Amplitude
                                If tempdouble > amta Then
                                    If tempdouble < amt Then
                                        MostMaxima = uPks(idxPrevious).b_Index_To - uPks(idxPrevious).a_Index_From + 1
                                        If MostMaxima > 1 Then
                                            fdStep = 1 / MostMaxima
                                            If uPks(idxPrevious).d_Amp_Max > 0 Then
                                                fd = 0
                                                fw = 32767 * (tempdouble * 0.96875)
                                            ElseIf uPks(idxPrevious).e_Amp_Min < 0 Then
                                                fd = 0.5
                                                fw = 32768 * (tempdouble * 0.96875)
                                            End If
                                            For idx2 = uPks(idxPrevious).a_Index_From To uPks(idxPrevious).b_Index_To Step 2
                                                ReturnValue(idx2) = fw * Math.Sin(ts0 * fd)
                                                ReturnValue(idx2) = ReturnValue(idx2) * dblStrength + srcSamples(idx2) * amtb
                                                fd = fd + fdStep
                                            Next idx2
                                        End If
                                    End If
                                End If
                            Next idxPrevious
                        End If
                    Case Else
                        ' Any other channel value takes the error path.
                        GoTo ErrorHandler
                End Select
            End If
        End If
        ' Strengths outside (0, 1] return the unchanged copy.
        Return ReturnValue
ErrorHandler:
        ' Resume Next guards the ReDim; the result is a single zero sample.
        On Error Resume Next
        ReDim ReturnValue(0)
        Return ReturnValue
    End Function

End Module
