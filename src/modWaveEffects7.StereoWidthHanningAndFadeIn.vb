' Provides stereo image effects and gain envelopes for interleaved 16-bit sample arrays, where
' even indices hold left samples and odd indices hold right samples. The width functions narrow
' the image by blending each frame toward its mid value. They widen it with delayed cross-taps,
' side-signal mixing, or a tempo-driven pan with negative crossfeed. Each width function then
' measures loudness with fnRmsScan and passes a gain ratio to fnProcessDynamics, so the output
' keeps about the source's RMS. fnHanning and fnFadeIn apply raised-cosine gains per frame, and
' fnHanning caches its window in the module-level TableHanner between calls. Every function
' returns a new array, and on a runtime error it returns a one-element array.
Option Strict Off
Option Explicit On

Partial Module modWaveEffects7

    'Apply Stereo Width (decorrelate L and R)
    Public Function fnStereoWidthDelay(ByRef srcSamples() As Short, ByVal intSampRate As Integer, Optional ByVal dblWidth As Double = 1.0, Optional ByVal intSampleRate As Integer = 44100) As Short()
        ' Returns a widened or narrowed copy of the input. A dblWidth below 0.5 blends toward
        ' mono, and 0.5 to 1 adds cross-delayed smoothed taps. Any other width, or an input no
        ' longer than the longest delay, returns an unchanged copy. Delays are computed from
        ' intSampRate, while fnProcessDynamics receives intSampleRate.
        On Error GoTo ErrorHandler
        Dim shtTemp() As Short
        Dim intDelayPtr1 As Integer, intDelayPtr2 As Integer
        Dim intDelayPtr3 As Integer, intDelayPtr4 As Integer
        Dim shtResult() As Short
        Dim dblPanL As Double
        Dim dblDelay1 As Double, dblDelay2 As Double
        Dim dblDelay3 As Double, dblDelay4 As Double
        Dim dblSidePan As Double
        Dim shtTap1 As Short, shtTap2 As Short
        Dim shtTap3 As Short, shtTap4 As Short
        Dim shtDelaySource1 As Short, shtDelaySource2 As Short
        Dim ptr1 As Integer
        Dim shtDelay1 As Short, shtDelay2 As Short
        Dim dblWetDryBar1 As Double, dblWetDryBar2 As Double
        Dim dblBase As Double = 0.8
        ' Rnd(1) is in [0, 1), so each call draws a factor in [0, 0.2) that jitters both the delay
        ' and the wet mix.
        Dim dblRandom As Double = Rnd(1) * 0.2

        dblDelay1 = 0.01
        dblWetDryBar1 = 0.25

        ' With base 0.8 the delay lands between 8 ms and just under 10 ms; e.g. a random term of
        ' 0.1 gives 0.01*0.8 + 0.01*0.1 = 0.009 s. The wet mix likewise lands between 0.2 and
        ' 0.25.
        dblDelay1 = (dblDelay1 * dblBase) + (dblDelay1 * dblRandom)
        dblWetDryBar1 = (dblWetDryBar1 * dblBase) + (dblWetDryBar1 * dblRandom)

        ' These clamps bound the delay to 5–50 ms and the wet mix to 0.01–0.99, whatever the
        ' random term produced.
        If dblDelay1 < 0.005 Then dblDelay1 = 0.005
        If dblDelay1 > 0.05 Then dblDelay1 = 0.05
        If dblWetDryBar1 < 0.01 Then dblWetDryBar1 = 0.01
        If dblWetDryBar1 > 0.99 Then dblWetDryBar1 = 0.99

        dblWetDryBar2 = 1.0 - dblWetDryBar1

        ReDim shtResult(UBound(srcSamples))
        ' The copy is made first so that widths outside both branches, and inputs shorter than the
        ' longest delay, come back unchanged.
        System.Buffer.BlockCopy(srcSamples, 0, shtResult, 0, System.Buffer.ByteLength(srcSamples))
        If dblWidth >= 0.0 Then
            Dim shtMid As Short
            If dblWidth < 0.5 Then
                'Decorrelate to center
                dblSidePan = dblWidth / 0.5
                dblPanL = 1.0 - dblSidePan
                For ptr1 = 0 To UBound(shtResult) - 1 Step 2
                    ' Each channel is halved before adding, so the mid of two full-scale samples
                    ' stays inside Short range. The Double results are converted back to Short
                    ' implicitly, with rounding.
                    shtMid = (shtResult(ptr1) \ 2) + (shtResult(ptr1 + 1) \ 2)
                    shtResult(ptr1) = (shtMid * dblPanL) + (srcSamples(ptr1) * dblSidePan)
                    shtResult(ptr1 + 1) = (shtMid * dblPanL) + (srcSamples(ptr1 + 1) * dblSidePan)
                Next
            ElseIf dblWidth <= 1.0 Then
                'Increase stereo width towards extreme right
                dblPanL = (dblWidth - 0.5) / 0.5
                dblSidePan = 1.0 - dblPanL

                ' Tap 2 sits at 2.5 times the base delay, tap 3 at 1.5 times and tap 4 at zero, so
                ' the right output always uses its undelayed smoothed sample.
                dblDelay2 = dblDelay1 * 2.5
                dblDelay3 = dblDelay1 * 1.5
                dblDelay4 = 0.0
                ' Seconds become interleaved positions (rate times two channels), rounded down to
                ' an even count so each tap stays on its channel. At 44100 Hz, 0.01 s gives 882
                ' positions, and 0.025 s gives 2205, rounded to 2204.
                intDelayPtr1 = (CInt(intSampRate * 2.0 * dblDelay1) \ 2) * 2
                intDelayPtr2 = (CInt(intSampRate * 2.0 * dblDelay2) \ 2) * 2
                intDelayPtr3 = (CInt(intSampRate * 2.0 * dblDelay3) \ 2) * 2
                intDelayPtr4 = (CInt(intSampRate * 2.0 * dblDelay4) \ 2) * 2
                If UBound(shtResult) > intDelayPtr2 Then
                    'Normalize RMS to original
                    Dim dblRMSL As Double
                    Dim dblRMSR As Double
                    Dim dbNormL As Double
                    Dim dbNormR As Double
                    Dim dbL As Double
                    Dim dbR As Double
                    ' The source's per-channel RMS is the target for the renormalisation after
                    ' mixing.
                    dbNormL = fnRmsScan(srcSamples, udtLxR.a_LeftOnly, False, 0.0).a_Percent
                    dbNormR = fnRmsScan(srcSamples, udtLxR.c_RightOnly, False, 0.0).a_Percent

                    Dim shtTemp1() As Short
                    Dim shtTemp2() As Short
                    ' The left and right channels are smoothed separately by random amounts, then
                    ' merged into one buffer. Left comes from the first call, and the right slots
                    ' are overwritten from the second.
                    shtTemp1 = fnSmooth(srcSamples, _
                     0.075 + (0.125 * Rnd(1)), udtLxR.a_LeftOnly, 44100)
                    shtTemp2 = fnSmooth(srcSamples, _
                      0.095 + (0.105 * Rnd(1)), udtLxR.c_RightOnly, 44100)
                    For ptr1 = 1 To UBound(shtTemp1) Step 2
                        shtTemp1(ptr1) = shtTemp2(ptr1)
                    Next
                    ReDim shtTemp2(0)

                    ' This lead-in covers the frames before the longest delay exists. Every tap
                    ' reads the current frame, so the cross-mix here has no delay.
                    For ptr1 = 0 To intDelayPtr2 - 1 Step 2
                        shtDelaySource1 = srcSamples(ptr1)
                        shtDelaySource2 = srcSamples(ptr1 + 1)

                        shtTap1 = shtTemp1(ptr1)
                        shtTap2 = shtTemp1(ptr1)
                        shtTap3 = shtTemp1(ptr1 + 1)
                        shtTap4 = shtTemp1(ptr1 + 1)
                        ' The left output mixes its own delayed tap at the dry weight with a right
                        ' tap at the wet weight. The right output mixes its undelayed tap with the
                        ' left signal delayed by the longest delay, which decorrelates the
                        ' channels.
                        shtDelay1 = (shtTap1 * dblWetDryBar2) + (shtTap3 * dblWetDryBar1)
                        shtDelay2 = (shtTap4 * dblWetDryBar2) + (shtTap2 * dblWetDryBar1)

                        shtResult(ptr1) = (shtDelay1 * dblPanL) + (shtDelaySource1 * dblSidePan)
                        shtResult(ptr1 + 1) = (shtDelay2 * dblPanL) + (shtDelaySource2 * dblSidePan)
                    Next

                    For ptr1 = intDelayPtr2 To UBound(shtResult) - 1 Step 2
                        shtDelaySource1 = srcSamples(ptr1)
                        shtDelaySource2 = srcSamples(ptr1 + 1)

                        ' Indices stay non-negative because ptr1 starts at intDelayPtr2, the
                        ' largest offset. Taps 3 and 4 subtract from ptr1 + 1, so they read
                        ' right-channel slots.
                        shtTap1 = shtTemp1(ptr1 - intDelayPtr1)
                        shtTap2 = shtTemp1(ptr1 - intDelayPtr2)
                        shtTap3 = shtTemp1(ptr1 + 1 - intDelayPtr3)
                        shtTap4 = shtTemp1(ptr1 + 1 - intDelayPtr4)
                        shtDelay1 = (shtTap1 * dblWetDryBar2) + (shtTap3 * dblWetDryBar1)
                        shtDelay2 = (shtTap4 * dblWetDryBar2) + (shtTap2 * dblWetDryBar1)

                        shtResult(ptr1) = (shtDelay1 * dblPanL) + (shtDelaySource1 * dblSidePan)
                        shtResult(ptr1 + 1) = (shtDelay2 * dblPanL) + (shtDelaySource2 * dblSidePan)
                    Next

                    ' Each output channel is measured to derive the gain that brings it back to
                    ' its source channel's RMS.
                    dblRMSL = fnRmsScan(shtResult, udtLxR.a_LeftOnly, False, 0.0).a_Percent
                    dblRMSR = fnRmsScan(shtResult, udtLxR.c_RightOnly, False, 0.0).a_Percent

                    ' This is skipped for a silent channel, which avoids a zero divide, and a
                    ' ratio of exactly 1 needs no pass.
                    If dblRMSL > 0.0 Then
                        dbL = dbNormL / dblRMSL
                        If dbL <> 1.0 Then
                            ReDim shtTemp(0)
                            Dim udtTemp As udtFactor
                            udtTemp.a_Channels = udtLxR.a_LeftOnly
                            udtTemp.c_Factor.a_Percent = dbL
                            ' fnProcessDynamics returns a full buffer, and only the even (left)
                            ' slots are copied back, so the right channel is untouched here.
                            shtTemp = fnProcessDynamics(shtResult, udtTemp, intSampleRate)

                            For ptr1 = 0 To UBound(shtResult) - 1 Step 2
                                shtResult(ptr1) = shtTemp(ptr1)
                            Next
                        End If
                    End If
                    If dblRMSR > 0.0 Then
                        dbR = dbNormR / dblRMSR
                        If dbR <> 1.0 Then
                            ReDim shtTemp(0)
                            Dim udtTemp As udtFactor
                            udtTemp.a_Channels = udtLxR.c_RightOnly
                            udtTemp.c_Factor.a_Percent = dbR
                            ' This mirrors the left pass but copies only the odd (right) slots.
                            shtTemp = fnProcessDynamics(shtResult, udtTemp, intSampleRate)

                            For ptr1 = 1 To UBound(shtResult) Step 2
                                shtResult(ptr1) = shtTemp(ptr1)
                            Next
                        End If
                    End If

                    'Right channel -6 dB
                    For ptr1 = 1 To UBound(shtResult) Step 2
                        ' The halving comes after the RMS match, so the right channel ends at half
                        ' its matched level.
                        shtResult(ptr1) = CShort(shtResult(ptr1) * 0.5)
                    Next
                End If
            End If
        End If
        fnStereoWidthDelay = shtResult
        Exit Function
' Any runtime error, such as a Short conversion overflow or an out-of-range index, returns a
' single zero sample.
ErrorHandler:
        On Error Resume Next
        ReDim fnStereoWidthDelay(0)
        Exit Function
    End Function

    ''' <summary>
    ''' Returns a width-adjusted copy: mid blending below 0.5 and side-signal mixing above it,
    ''' rescaled to the pre-processing RMS. Inputs with fewer than three elements skip the main
    ''' block and fall through to ErrorHandler, giving a one-element array.
    ''' </summary>
    Public Function fnStereoWidth(ByRef srcSamples() As Short, Optional ByVal dblWidth As Double = 1.0, Optional ByVal intSampleRate As Integer = 44100) As Short()
        On Error GoTo ErrorHandler
        Dim udtTemp As udtFactor
        Dim sngX As Double, dblD As Double, dblC As Double
        Dim dblE As Double, dblF As Double
        Dim shtTemp() As Short, shtResult() As Short
        Dim ptr As Integer
        Dim dblLastBalanceRatio As Double

        If UBound(srcSamples) > 1 Then
            ptr = 0
            ReDim shtResult(UBound(srcSamples))
            System.Buffer.BlockCopy(srcSamples, 0, shtResult, 0, System.Buffer.ByteLength(srcSamples))
            Dim dblCurrBalanceRatio As Double
            Dim ptr2 As Integer
            Dim shtFutureFilter() As Short
            Dim shtLastBestDelay As Short
            dblE = fnRmsScan(srcSamples, udtLxR.a_LeftOnly, False, 0.0).a_Percent
            dblF = fnRmsScan(srcSamples, udtLxR.c_RightOnly, False, 0.0).a_Percent

            ' If both channels are silent there is nothing to measure, so the copy is returned. If
            ' only one channel is silent, it is filled from the other and given that channel's
            ' RMS, so later stages act on a dual-mono signal.
            If dblE <= 0.0 And dblF <= 0.0 Then
                fnStereoWidth = shtResult
                Exit Function
            ElseIf dblE > 0.0 And dblF <= 0.0 Then
                'Center to Left
                For ptr = 1 To UBound(srcSamples) Step 2
                    shtResult(ptr) = shtResult(ptr - 1)
                Next
                dblF = dblE
            ElseIf dblE <= 0.0 And dblF > 0.0 Then
                'Center to Right
                For ptr = 0 To UBound(srcSamples) - 1 Step 2
                    shtResult(ptr) = shtResult(ptr + 1)
                Next
                dblE = dblF
            End If
            ' shtFutureFilter keeps this adjusted source as a fixed reference while shtResult is
            ' rewritten.
            ReDim shtFutureFilter(UBound(shtResult))
            System.Buffer.BlockCopy(shtResult, 0, shtFutureFilter, 0, System.Buffer.ByteLength(shtResult))

            ' Width is clamped to 0.001–0.999 so that one branch always runs. A width of 1
            ' therefore still keeps a 0.002 share of the original.
            If dblWidth <= 0.0 Then
                dblWidth = 0.001
            End If
            If dblWidth >= 1.0 Then
                dblWidth = 0.999
            End If
            If dblWidth < 0.5 Then
                'Decorrelate to center
                dblC = fnRmsScan(shtResult, udtLxR.b_BothSides, False, 0.0).a_Percent
                dblCurrBalanceRatio = dblWidth / 0.5
                dblLastBalanceRatio = 1.0 - dblCurrBalanceRatio

                For ptr2 = 0 To UBound(shtResult) - 1 Step 2
                    shtLastBestDelay = (shtResult(ptr2) \ 2) + (shtResult(ptr2 + 1) \ 2)
                    shtResult(ptr2) = (shtLastBestDelay * dblLastBalanceRatio) + (shtFutureFilter(ptr2) * dblCurrBalanceRatio)
                    shtResult(ptr2 + 1) = (shtLastBestDelay * dblLastBalanceRatio) + (shtFutureFilter(ptr2 + 1) * dblCurrBalanceRatio)
                Next
                dblD = fnRmsScan(shtResult, udtLxR.b_BothSides, False, 0.0).a_Percent
                If dblD > 0.0 Then
                    ' This ratio of pre-blend to post-blend RMS is the gain that returns the whole
                    ' buffer to its earlier loudness.
                    sngX = dblC / dblD
                    If sngX <> 1.0 Then
                        ReDim shtTemp(0)
                        udtTemp.a_Channels = udtLxR.b_BothSides
                        udtTemp.c_Factor.a_Percent = sngX
                        shtTemp = fnProcessDynamics(shtResult, udtTemp, intSampleRate)

                        For ptr2 = 0 To UBound(shtResult)
                            shtResult(ptr2) = shtTemp(ptr2)
                        Next
                    End If
                End If
            Else
                'Increase stereo width towards extreme right
                dblC = fnRmsScan(shtFutureFilter, udtLxR.b_BothSides, False, 0.0).a_Percent

                dblLastBalanceRatio = (dblWidth - 0.5) / 0.5
                dblCurrBalanceRatio = 1.0 - dblLastBalanceRatio

                For ptr2 = 0 To UBound(shtResult) - 1 Step 2
                    ' This builds a side signal per channel: left gets (L − R)/2 and right gets
                    ' its negative. For example, L 1000 and R 200 give 400 and −400. Each half is
                    ' taken before subtracting so the result stays in Short range.
                    shtResult(ptr2) = (shtFutureFilter(ptr2) \ 2) - (shtFutureFilter(ptr2 + 1) \ 2)
                    shtResult(ptr2 + 1) = (shtFutureFilter(ptr2 + 1) \ 2) - (shtFutureFilter(ptr2) \ 2)
                Next

                dblD = fnRmsScan(shtResult, udtLxR.b_BothSides, False, 0.0).a_Percent
                If dblD > 0.0 Then
                    ' sngX compares the source RMS with the side RMS. Halves of both are summed,
                    ' and whichever of the two is louder is scaled down to the quieter one's
                    ' level.
                    sngX = dblC / dblD
                    If sngX = 1.0 Then
                        For ptr2 = 0 To UBound(shtResult)
                            shtResult(ptr2) = (shtResult(ptr2) \ 2) + (shtFutureFilter(ptr2) \ 2)
                        Next
                    ElseIf sngX < 1.0 Then
                        For ptr2 = 0 To UBound(shtResult)
                            shtResult(ptr2) = CShort(((shtResult(ptr2) \ 2) * sngX) + (shtFutureFilter(ptr2) \ 2))
                        Next
                    Else
                        'This is extremely rare
                        For ptr2 = 0 To UBound(shtResult)
                            ' This branch is reached when the source is louder than its side
                            ' signal, so the source half is divided down.
                            shtResult(ptr2) = CShort((shtResult(ptr2) \ 2) + ((shtFutureFilter(ptr2) \ 2) / sngX))
                        Next
                    End If
                End If

                For ptr2 = 0 To UBound(shtResult)
                    ' This crossfades the enhanced mix with the source. Width 0.75 gives equal
                    ' weights, and width 0.999 uses almost only the enhanced mix.
                    shtResult(ptr2) = CShort((shtResult(ptr2) * dblLastBalanceRatio) + (shtFutureFilter(ptr2) * dblCurrBalanceRatio))
                Next

                dblD = fnRmsScan(shtResult, udtLxR.b_BothSides, False, 0.0).a_Percent
                If dblD > 0.0 Then
                    ' The final rescale is to the source RMS measured before widening.
                    sngX = dblC / dblD
                    If sngX <> 1.0 Then
                        ReDim shtTemp(0)
                        udtTemp.a_Channels = udtLxR.b_BothSides
                        udtTemp.c_Factor.a_Percent = sngX
                        shtTemp = fnProcessDynamics(shtResult, udtTemp, intSampleRate)

                        For ptr2 = 0 To UBound(shtResult)
                            shtResult(ptr2) = shtTemp(ptr2)
                        Next
                    End If
                End If
            End If
            fnStereoWidth = shtResult
            Exit Function
        End If

' Reached both on errors and by inputs too short for the main block.
ErrorHandler:
        On Error Resume Next
        ReDim fnStereoWidth(0)
        Exit Function
    End Function

    'Beat width exciter modified 0 < x < 1
    Public Function fnStereoWidthModified(ByRef srcSamples() As Short, ByVal intSampleRate As Integer, ByVal dblBpmChLeft As Double, ByVal dblBpmChRight As Double, Optional ByVal dblStrength As Double = 0.5, Optional ByVal booDetectBPMs As Boolean = False) As Short()
        ' A dblStrength of exactly 0.5 returns a copy. Lower values fold toward mono, and higher
        ' values add a tempo-timed delay, an oscillating pan and negative crossfeed. The result is
        ' rescaled to the source's overall RMS.
        On Error GoTo ErrorHandler
        Dim UDT As udtFactor
        Dim dblMultFactor As Double
        Dim dblModFract As Double
        Dim dblOrigFract As Double
        Dim dblDestRms As Double
        Dim dblSrcRms As Double
        Dim shtTemp() As Short
        Dim intMultOffset As Integer
        Dim shtResult() As Short
        Dim intPtr As Integer
        Dim shtLeftPos As Short, shtRightPos As Short

        ' Tempo detection runs only for widening, the only mode that uses tempo. The 165 BPM
        ' fallback applies only when detection is requested, so caller-supplied BPMs otherwise
        ' pass through unchecked.
        If booDetectBPMs Then
            If dblStrength > 0.5 Then
                Dim udtPeakScanLeft() As udtPeak
                Dim udtPeakScanRight() As udtPeak
                'Detect the BPM in each channel for the beat-synched panning
                udtPeakScanLeft = fnPeakScan(srcSamples, intSampleRate, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, True)
                udtPeakScanRight = fnPeakScan(srcSamples, intSampleRate, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, True)

                ' Each channel's tempo is the average BPM stored in the first entry of its peak
                ' scan.
                dblBpmChLeft = udtPeakScanLeft(0).h_avgBpm
                dblBpmChRight = udtPeakScanRight(0).h_avgBpm
            End If
            'Fallback to 165 BPM
            If dblBpmChLeft <= 0.0 Or dblBpmChLeft > 480.0 Then
                dblBpmChLeft = 165.0
            End If
            If dblBpmChRight <= 0.0 Or dblBpmChRight > 480.0 Then
                dblBpmChRight = 165.0
            End If
        End If

        ' shtResult starts all zero and is not pre-copied. In the widening path, frames before the
        ' delay stay zero until the final blend with the source.
        ReDim shtResult(UBound(srcSamples))

        'Evenly in middle
        If dblStrength = 0.5 Then
            System.Buffer.BlockCopy(srcSamples, 0, shtResult, 0, System.Buffer.ByteLength(srcSamples))
            fnStereoWidthModified = shtResult
            Exit Function
        End If
        'Far Left
        If dblStrength < 0.0 Then dblStrength = 0.0
        'Far Right
        If dblStrength > 1.0 Then dblStrength = 1.0

        intMultOffset = 2
        intPtr = 0
        dblOrigFract = 0.0
        dblModFract = 0.0
        shtLeftPos = 0
        shtRightPos = 0

        Dim shtLeftNeg As Short, shtMid As Short, shtMidNeg As Short, shtRightNeg As Short
        If dblStrength > 0.5 Then
            'Turn width wide spread
            dblModFract = (dblStrength - 0.5) / 0.5
            dblModFract = Math.Sqrt(dblModFract)
            dblOrigFract = 1.0 - dblModFract

            shtMid = 0
            shtMidNeg = 0

            'Delay left and right for width
            Dim dblTempo As Double = ((dblBpmChLeft + dblBpmChRight) / 2.0)
            If dblTempo < 30.0 Then dblTempo = 30.0
            If dblTempo > 300.0 Then dblTempo = 300.0
            ' This value equals tempo / 3600. With intMultOffset 2, the delay becomes rate × 2 ×
            ' tempo / 3600 positions; e.g. 165 BPM at 44100 Hz gives about 4042 positions (about
            ' 46 ms), kept even by the halving and doubling.
            Dim dblQuarterBeatsPerSec As Double = ((dblTempo / 60.0) / 60.0)

            ' Guards the later 1 / intSampleRate and the prescan length against a zero or negative
            ' rate.
            If intSampleRate < 1 Then intSampleRate = 1
            Dim intDelay As Integer = CInt((CDbl(intSampleRate) * intMultOffset * dblQuarterBeatsPerSec \ 2) * 2)
            ' If the delay is not shorter than the input, this stage is skipped and shtResult
            ' stays all zero going into the pan stage.
            If intDelay < UBound(srcSamples) Then
                For intPtr = intDelay To UBound(shtResult) - 1 Step 2
                    ' The delayed mid is built from quartered samples. A third of it is added to
                    ' the left and subtracted from the right, on top of two thirds of the current
                    ' sample, which pushes delayed common content apart in the two channels.
                    shtLeftPos = srcSamples(intPtr - intDelay) / 2
                    shtRightPos = srcSamples(intPtr + 1 - intDelay) / 2
                    shtMid = shtLeftPos \ 2 + shtRightPos \ 2
                    shtMidNeg = -shtMid

                    'Blend original and delayed
                    shtLeftPos = 2 * (srcSamples(intPtr) \ 3)
                    shtRightPos = 2 * (srcSamples(intPtr + 1) \ 3)
                    shtResult(intPtr) = shtLeftPos + (shtMid \ 3)
                    shtResult(intPtr + 1) = shtRightPos + (shtMidNeg \ 3)
                Next
            End If
            Dim dblTimePerSample As Double = 1 / intSampleRate
            Dim dblTimeCurrent As Double = 0.0
            Dim dblBeats As Double = dblTempo / 60.0
            ' The angular frequency is 2π times beats per second. The extra components at tempo /
            ' 1.49 and tempo × 1.49 make the pan motion irregular.
            Dim dblOmega As Double = 6.28318 * dblBeats
            Dim dblOmegaNd As Double = dblOmega / 1.49
            Dim dblOmegaNu As Double = dblOmega * 1.49
            Dim dblBaseWave As Double = 0.0
            Dim dblPanLeft As Double = 0.0
            Dim dblPanRight As Double = 0.0
            shtLeftNeg = 0
            shtRightNeg = 0
            Dim dblBaseWaveMax As Double = 0.0
            Dim dblBaseWaveMin As Double = 0.0
            'Prescan to optimize the amplitude scaling
            dblTimeCurrent = 0.0
            For intPtr = 0 To (intSampleRate * 2)
                'Create complex cosine pan signal from the tempo
                dblBaseWave = (2.0 * Math.Cos(dblOmega * dblTimeCurrent) + Math.Cos(dblOmegaNd * dblTimeCurrent) + Math.Cos(dblOmegaNu * dblTimeCurrent)) / 4.0
                dblTimeCurrent += dblTimePerSample
                If dblBaseWave > dblBaseWaveMax Then
                    dblBaseWaveMax = dblBaseWave
                ElseIf dblBaseWave < dblBaseWaveMin Then
                    dblBaseWaveMin = dblBaseWave
                End If
            Next

            dblTimeCurrent = 0.0
            For intPtr = 0 To UBound(shtResult) - 1 Step 2
                'Create complex cosine pan signal from the tempo
                dblBaseWave = (2.0 * Math.Cos(dblOmega * dblTimeCurrent) + Math.Cos(dblOmegaNd * dblTimeCurrent) + Math.Cos(dblOmegaNu * dblTimeCurrent)) / 4.0
                'Scale to -1..1
                dblBaseWave = 2.0 * ((dblBaseWave - dblBaseWaveMin) / (dblBaseWaveMax - dblBaseWaveMin)) - 1.0
                ' Within the prescanned range, the left gain moves between 0.75 and 1.0 and the
                ' right gain moves the opposite way; e.g. a scaled value of 1 gives left 1.0 and
                ' right 0.75.
                dblBaseWave *= 0.125

                dblPanLeft = 0.875 + dblBaseWave
                dblPanRight = 0.875 - dblBaseWave

                ' Time advances once per frame, since each iteration handles a left and right
                ' pair.
                dblTimeCurrent += dblTimePerSample

                shtResult(intPtr) = shtResult(intPtr) * dblPanLeft
                shtResult(intPtr + 1) = shtResult(intPtr + 1) * dblPanRight

                ' This applies two rounds of negative crossfeed. Each channel is halved and loses
                ' a sixth, then a third, of the other channel's halved value, which pushes the
                ' channels apart. Halving first keeps the sums inside Short range.
                shtLeftPos = shtResult(intPtr) \ 2
                shtRightPos = shtResult(intPtr + 1) \ 2
                shtLeftNeg = -shtRightPos \ 6
                shtRightNeg = -shtLeftPos \ 6
                shtResult(intPtr) = shtLeftPos + shtLeftNeg
                shtResult(intPtr + 1) = shtRightPos + shtRightNeg

                shtLeftPos = shtResult(intPtr) \ 2
                shtRightPos = shtResult(intPtr + 1) \ 2
                shtLeftNeg = -shtRightPos \ 3
                shtRightNeg = -shtLeftPos \ 3
                shtResult(intPtr) = shtLeftPos + shtLeftNeg
                shtResult(intPtr + 1) = shtRightPos + shtRightNeg

                'Blend original and delayed
                shtResult(intPtr) = dblOrigFract * srcSamples(intPtr) + dblModFract * shtResult(intPtr)
                shtResult(intPtr + 1) = dblOrigFract * srcSamples(intPtr + 1) + dblModFract * shtResult(intPtr + 1)
            Next
        Else
            'Turn width narrow
            dblModFract = 1.0 - (dblStrength / 0.5)
            dblModFract = Math.Sqrt(dblModFract)
            dblOrigFract = 1.0 - dblModFract

            For intPtr = 0 To UBound(shtResult) - 1 Step 2
                ' Each channel is cut to a third before summing, so both sides get (L + R)/3
                ' rather than the average.
                shtLeftPos = srcSamples(intPtr) \ 3
                shtRightPos = srcSamples(intPtr + 1) \ 3

                'Resummation center modified
                shtResult(intPtr) = shtLeftPos + shtRightPos
                shtResult(intPtr + 1) = shtResult(intPtr)

                'Blend original and delayed
                shtResult(intPtr) = dblOrigFract * srcSamples(intPtr) + dblModFract * shtResult(intPtr)
                shtResult(intPtr + 1) = dblOrigFract * srcSamples(intPtr + 1) + dblModFract * shtResult(intPtr + 1)
            Next
        End If

        Dim ptr As Integer
        ' The whole buffer is rescaled to the source RMS; this is skipped for a silent result or a
        ' ratio of exactly 1.
        dblSrcRms = fnRmsScan(srcSamples, udtLxR.b_BothSides, False, 0.0).a_Percent
        dblDestRms = fnRmsScan(shtResult, udtLxR.b_BothSides, False, 0.0).a_Percent
        dblMultFactor = 1.0
        ReDim shtTemp(0)
        If dblDestRms > 0.0 Then
            dblMultFactor = dblSrcRms / dblDestRms

            If dblMultFactor <> 1.0 Then
                UDT.a_Channels = udtLxR.b_BothSides
                UDT.c_Factor.a_Percent = dblMultFactor
                shtTemp = fnProcessDynamics(shtResult, UDT, intSampleRate)

                For ptr = 0 To UBound(shtResult)
                    shtResult(ptr) = shtTemp(ptr)
                Next
            End If
        End If

        fnStereoWidthModified = shtResult
        Exit Function
ErrorHandler:
        On Error Resume Next
        ReDim fnStereoWidthModified(0)
        Exit Function
    End Function

    ''' <summary>
    ''' Applies a raised-cosine window across the buffer, one gain per frame, to the selected
    ''' channels and copies the other channel unchanged. Empty input, a window under three entries,
    ''' or an unknown selector returns a one-element array.
    ''' </summary>
    Public Function fnHanning(ByRef srcSamples() As Short, Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides) As Short()
        On Error GoTo ErrorHandler
        Dim shtTemp() As Short
        Dim ptr As Integer
        Dim ptrHanning As Integer
        Dim halflen As Integer
        ' This is the frame count, and an odd-length buffer rounds it up.
        halflen = (UBound(srcSamples) + 1) \ 2

        If halflen < 1 Then GoTo ErrorHandler

        ' TableHanner is module-level state shared across calls. It is rebuilt only when the frame
        ' count changes, so buffers of the same length reuse it.
        If TableHanner Is Nothing Then
            ReDim TableHanner(0)
        End If
        If (UBound(TableHanner) + 1) <> halflen Then
            ReDim TableHanner(halflen - 1)
            Dim omega As Double = 2 * Math.PI
            Dim dblStep As Double = 1.0 / (UBound(TableHanner) + 1)
            Dim timex As Double = 0.0
            For ptr = 0 To UBound(TableHanner)
                ' The gain is 0.5 × (1 − cos 2πt) with t = k / N. It starts at 0, peaks at 1
                ' mid-buffer and ends just above 0; e.g. N = 4 gives 0, 0.5, 1, 0.5 before the end
                ' edits.
                TableHanner(ptr) = (-Math.Cos(omega * timex) + 1) / 2
                timex += dblStep
            Next
            ' Squeeze small transition into the ends
            TableHanner(0) = 0.0
            ' The second and third entries at each end are scaled to one third and two thirds, and
            ' both ends are forced to zero. On very short tables these edits overlap, and fewer
            ' than three entries raises an index error.
            TableHanner(1) = TableHanner(1) / 3
            TableHanner(2) = TableHanner(2) * (2 / 3)
            TableHanner(UBound(TableHanner) - 2) = TableHanner(UBound(TableHanner) - 2) * (2 / 3)
            TableHanner(UBound(TableHanner) - 1) = TableHanner(UBound(TableHanner) - 1) / 3
            TableHanner(UBound(TableHanner)) = 0.0
        End If

        ReDim shtTemp(UBound(srcSamples))

        Select Case uChannels
            Case udtLxR.a_LeftOnly
                ptrHanning = 0
                For ptr = 0 To UBound(srcSamples) - 1 Step 2
                    ' ptrHanning advances once per frame, so both channels of a frame share one
                    ' gain. The products are rounded to Short by implicit conversion.
                    shtTemp(ptr) = srcSamples(ptr) * TableHanner(ptrHanning)
                    shtTemp(ptr + 1) = srcSamples(ptr + 1)
                    ptrHanning += 1
                Next
            Case udtLxR.b_BothSides
                ptrHanning = 0
                For ptr = 0 To UBound(srcSamples) - 1 Step 2
                    shtTemp(ptr) = srcSamples(ptr) * TableHanner(ptrHanning)
                    shtTemp(ptr + 1) = srcSamples(ptr + 1) * TableHanner(ptrHanning)
                    ptrHanning += 1
                Next
            Case udtLxR.c_RightOnly
                ptrHanning = 0
                For ptr = 0 To UBound(srcSamples) - 1 Step 2
                    shtTemp(ptr) = srcSamples(ptr)
                    shtTemp(ptr + 1) = srcSamples(ptr + 1) * TableHanner(ptrHanning)
                    ptrHanning += 1
                Next
            Case Else
                GoTo ErrorHandler
        End Select

        fnHanning = shtTemp
        Exit Function
ErrorHandler:
        On Error Resume Next
        ReDim fnHanning(0)
        Exit Function
    End Function

    ''' <summary>
    ''' Fades in the start of the buffer with half a raised-cosine on the selected channels and
    ''' leaves the rest as copied. dblPercent is the fraction of frames to fade, capped at 0.5;
    ''' zero, a negative value, or one that rounds to zero falls back to 1/24.
    ''' </summary>
    Public Function fnFadeIn(ByRef srcSamples() As Short, Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, Optional ByVal dblPercent As Double = 0.0) As Short()
        On Error GoTo ErrorHandler
        Dim shtTemp() As Short
        Dim ptr As Integer
        Dim blankSize As Integer
        Dim start As Integer
        Dim lastPtr As Integer
        Dim omega As Double
        Dim fin As Integer
        Dim dblStep As Double
        Dim timex As Double
        Dim scratch As Double
        Dim dblTime As Double

        dblTime = 1 / 24
        start = 0
        blankSize = (UBound(srcSamples) + 1) \ 2
        ' fin counts interleaved positions, so fin / 2 frames are faded; e.g. 48000 frames at the
        ' default 1/24 give fin 4000, which is 2000 frames.
        fin = CInt(Math.Round(blankSize * dblPercent * 2, 0))
        If fin <= 0 Then fin = CInt(Math.Round(blankSize * dblTime * 2, 0))
        If fin > blankSize Then fin = blankSize
        lastPtr = start + fin - 1

        omega = 2 * Math.PI
        ' The step is 1 / fin per frame, and fin / 2 frames are visited, so timex runs from 0 to
        ' just under 0.5, which is half a cosine period.
        dblStep = 1.0 / fin
        timex = 0.0
        scratch = 0.0
        ReDim shtTemp(UBound(srcSamples))
        System.Buffer.BlockCopy(srcSamples, 0, shtTemp, 0, System.Buffer.ByteLength(srcSamples))

        Select Case uChannels
            Case udtLxR.a_LeftOnly
                For ptr = start To lastPtr - 1 Step 2
                    ' 1 − cos ranges from 0 to 2 and multiplies half the sample, giving a gain
                    ' from 0 to 1; e.g. timex 0.25 gives scratch 1, a gain of 0.5.
                    scratch = (-Math.Cos(omega * timex) + 1)
                    timex += dblStep
                    shtTemp(ptr) = (shtTemp(ptr) \ 2) * scratch
                Next
                'No click to loud spike
                ptr = 0
                ' This zeroes the channel's first sample and cuts its next sample to a third. It
                ' needs at least three elements in the buffer, or the call ends in ErrorHandler.
                shtTemp(ptr) = 0
                shtTemp(ptr + 2) = shtTemp(ptr + 2) / 3
            Case udtLxR.b_BothSides
                ' smooth start
                For ptr = start To lastPtr - 1 Step 2
                    scratch = (-Math.Cos(omega * timex) + 1)
                    timex += dblStep
                    shtTemp(ptr) = (shtTemp(ptr) \ 2) * scratch
                    shtTemp(ptr + 1) = (shtTemp(ptr + 1) \ 2) * scratch
                Next
                ptr = 0
                shtTemp(ptr) = 0
                shtTemp(ptr + 1) = 0
                shtTemp(ptr + 2) = shtTemp(ptr + 2) / 3
                shtTemp(ptr + 3) = shtTemp(ptr + 3) / 3
            Case udtLxR.c_RightOnly
                ' smooth start
                For ptr = start + 1 To lastPtr Step 2
                    scratch = (-Math.Cos(omega * timex) + 1)
                    timex += dblStep
                    shtTemp(ptr) = (shtTemp(ptr) \ 2) * scratch
                Next
                'No click to loud spike
                ptr = 1
                shtTemp(ptr) = 0
                shtTemp(ptr + 2) = shtTemp(ptr + 2) / 3
            Case Else
                GoTo ErrorHandler
        End Select

        fnFadeIn = shtTemp
        Exit Function
' Errors, including short buffers that hit the fixed start indices or an unknown channel selector,
' return one zero sample.
ErrorHandler:
        On Error Resume Next
        ReDim fnFadeIn(0)
        Exit Function
    End Function


End Module
