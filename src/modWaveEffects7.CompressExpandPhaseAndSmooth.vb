' Audio effects over interleaved 16-bit stereo sample arrays, in which even indices hold the left
' channel and odd indices the right. Each function copies the input and works on the copy, so the
' caller's array is not written. Compression scales each span between crossings so loud peaks
' shrink more than quiet ones. Expansion silences a channel whose measured level is below a
' threshold, and phase shift moves a channel by one wave length and mixes it with the original.
' Smoothing applies a two-way running average sized from the peak count, then passes the result to
' fnVolumeChangeModified with the level measured before smoothing.
Partial Module modWaveEffects7
    ''' <summary> Performs a Volume Compress of Sound Samples for the selected channels of the Audio Wave
    '''  returns a single empty sample on failure
    ''' </summary>
    Public Function fnVolumeCompress(ByRef srcSamples() As Short, Optional dblCompressionLevel As Double = 0.5, Optional uChannels As udtLxR = modWaveEffects7.udtLxR.b_BothSides) As Short()
        'performs a Volume Compress on a chinks of Audio wave by analyzing its peaks and scaling the Cross from Peak 1 to Peak 2 respectivly.
        On Error GoTo errHandler
        Dim smpXPeak As Double 'this variable will hold the peak of each Crossing
        Dim dblVolFactor As Double 'holds the amount of Volume loss or gain
        Dim UpperBound As Integer = UBound(srcSamples)
        Dim ReturnSamples(UpperBound) As Short 'holds the Return values
        ' The copy comes first so that every early return, and every channel left unselected,
        ' still carries the original samples.
        Array.Copy(srcSamples, ReturnSamples, srcSamples.Length) 'copy the inputwave to the outputwave
        ' Levels at or outside 0 and 1 return the unchanged copy, so only the open range 0 to 1
        ' has any effect.
        If dblCompressionLevel <= 0 Then Return ReturnSamples
        If dblCompressionLevel >= 1 Then Return ReturnSamples
        ' The level becomes an exponent between about 0.667 and 1. For the default 0.5: 0.5 / 3 =
        ' 0.1667, then 1 - 0.1667 = 0.8333.
        dblCompressionLevel /= 3
        dblCompressionLevel = 1 - dblCompressionLevel

        Dim CurXing As Integer
        Dim SwXing() As udtCrossingXY
        Dim Wndx As Integer
        Select Case uChannels
            Case udtLxR.a_LeftOnly
                SwXing = fnCrossingsPeakwise(ReturnSamples, udtChannelSelect.a_Only_Channel_Left) 'we gave the save here and find all Crossings
                If UBound(SwXing) <= 1 Then Return ReturnSamples
                ' The first and last crossings are skipped, so at least three entries are needed
                ' for anything to change.
                For Wndx = 1 To UBound(SwXing) - 1
                    smpXPeak = SwXing(Wndx).c_Amplitude
                    ' The factor equals (31/32) * peak^(exponent - 1), so louder peaks get smaller
                    ' factors. With exponent 0.8333, a peak of 10000 gives about 0.209 (peak
                    ' becomes about 2087), and a peak of 100 gives about 0.45 (peak becomes about
                    ' 45).
                    dblVolFactor = ((31 / 32) * (smpXPeak ^ dblCompressionLevel)) / smpXPeak
                    ' The step of 2 keeps the loop on every other sample from a_Index_From, which
                    ' is one channel of the interleaved data.
                    For CurXing = SwXing(Wndx).a_Index_From To SwXing(Wndx).b_Index_To Step 2
                        ' The Short-times-Double product is narrowed back to Short on assignment.
                        ' A result outside the Short range raises an error that sends control to
                        ' errHandler.
                        ReturnSamples(CurXing) *= dblVolFactor
                    Next CurXing
                Next Wndx
            Case udtLxR.b_BothSides
                SwXing = fnCrossingsPeakwise(ReturnSamples, udtChannelSelect.a_Only_Channel_Left) 'we gave the save here and find all Crossings
                ' With both sides selected, too few left crossings only skips the left pass; the
                ' right pass still runs.
                If UBound(SwXing) > 1 Then
                    For Wndx = 1 To UBound(SwXing) - 1
                        smpXPeak = SwXing(Wndx).c_Amplitude
                        dblVolFactor = ((31 / 32) * (smpXPeak ^ dblCompressionLevel)) / smpXPeak
                        For CurXing = SwXing(Wndx).a_Index_From To SwXing(Wndx).b_Index_To Step 2
                            ReturnSamples(CurXing) *= dblVolFactor
                        Next CurXing
                    Next Wndx
                End If
                SwXing = fnCrossingsPeakwise(ReturnSamples, udtChannelSelect.b_Only_Channel_Right) 'we gave the save here and find all Crossings
                ' Returning here gives the same array as falling through, with the left channel
                ' already scaled.
                If UBound(SwXing) <= 1 Then Return ReturnSamples
                For Wndx = 1 To UBound(SwXing) - 1
                    smpXPeak = SwXing(Wndx).c_Amplitude
                    dblVolFactor = ((31 / 32) * (smpXPeak ^ dblCompressionLevel)) / smpXPeak
                    For CurXing = SwXing(Wndx).a_Index_From To SwXing(Wndx).b_Index_To Step 2
                        ReturnSamples(CurXing) *= dblVolFactor
                    Next CurXing
                Next Wndx
            Case udtLxR.c_RightOnly
                SwXing = fnCrossingsPeakwise(ReturnSamples, udtChannelSelect.b_Only_Channel_Right) 'we gave the save here and find all Crossings
                If UBound(SwXing) <= 1 Then Return ReturnSamples
                For Wndx = 1 To UBound(SwXing) - 1
                    smpXPeak = SwXing(Wndx).c_Amplitude
                    dblVolFactor = ((31 / 32) * (smpXPeak ^ dblCompressionLevel)) / smpXPeak
                    For CurXing = SwXing(Wndx).a_Index_From To SwXing(Wndx).b_Index_To Step 2
                        ReturnSamples(CurXing) *= dblVolFactor
                    Next CurXing
                Next Wndx
            Case Else
                ' An unknown channel selection takes the error path and yields the one-element
                ' result.
                GoTo errHandler
        End Select
        Return ReturnSamples
' On any runtime error, the result is a one-element array rather than the input.
errHandler:
        On Error Resume Next
        ReDim ReturnSamples(0)
        Return ReturnSamples
    End Function
    Public Function fnVolumeExpand(ByRef srcSamples() As Short, Optional dblThreshold As Double = 0.2, Optional uChannels As udtLxR = modWaveEffects7.udtLxR.b_BothSides) As Short()
        'performs a Volume Expand on a chunk of Audio wave: a channel whose level is under the Threshold is silenced to filter out ghost sounds.
        On Error GoTo errHandler
        Dim UpperBound As Integer = UBound(srcSamples), lngSampleNo As Integer 'Set the Rreturn variable to have the same size as the original
        Dim ReturnSamples(UpperBound) As Short
        Array.Copy(srcSamples, ReturnSamples, srcSamples.Length)
        ' Thresholds outside 0 to 1 return the unchanged copy. Inside that range the threshold is
        ' compared directly with the scanned a_Percent.
        If dblThreshold < 0 Then Return ReturnSamples
        If dblThreshold > 1 Then Return ReturnSamples
        Dim uDbPerc As udtDbPercent
        Dim dbPercent As Double
        Select Case uChannels
            Case udtLxR.a_LeftOnly
                ' The level of the selected channel decides everything. With threshold 0.2, a
                ' level of 0.15 zeroes the channel, while a level of 0.25 returns it unchanged.
                uDbPerc = fnRmsScan(ReturnSamples, udtLxR.a_LeftOnly, True, 0)
                dbPercent = uDbPerc.a_Percent
                If dbPercent >= dblThreshold Then Return ReturnSamples
                ' Only even indices, the left channel, are zeroed; the right channel keeps its
                ' copied samples.
                For lngSampleNo = 0 To UBound(ReturnSamples) - 1 Step 2
                    ReturnSamples(lngSampleNo) = 0
                Next lngSampleNo
            Case udtLxR.b_BothSides
                ' A single level is measured over both channels, and if it is under the threshold
                ' every sample is zeroed.
                uDbPerc = fnRmsScan(ReturnSamples, udtLxR.b_BothSides, True, 0)
                dbPercent = uDbPerc.a_Percent
                If dbPercent >= dblThreshold Then Return ReturnSamples
                For lngSampleNo = 0 To UBound(ReturnSamples)
                    ReturnSamples(lngSampleNo) = 0
                Next lngSampleNo
            Case udtLxR.c_RightOnly
                uDbPerc = fnRmsScan(ReturnSamples, udtLxR.c_RightOnly, True, 0)
                dbPercent = uDbPerc.a_Percent
                If dbPercent >= dblThreshold Then Return ReturnSamples
                ' Odd indices starting at 1 are the right channel.
                For lngSampleNo = 1 To UBound(ReturnSamples) Step 2
                    ReturnSamples(lngSampleNo) = 0
                Next lngSampleNo
            Case Else
                GoTo errHandler
        End Select
        Return ReturnSamples

errHandler:
        On Error Resume Next
        ReDim ReturnSamples(0)
        Return ReturnSamples 'Exit Function
    End Function

    Public Function fnPhaseShift(ByRef srcSamples() As Short, Optional dblStrength As Double = 0.5, Optional uChannels As udtLxR = modWaveEffects7.udtLxR.b_BothSides) As Short()
        '' Shift the Phase of each selected channel by one Wave Length, then mix the shifted wave with the original by dblStrength.
        On Error GoTo errHandler
        Dim smpMixLeft As Double, smpMixRight As Double
        Dim UpperBound As Integer = UBound(srcSamples)
        Dim ReturnSamples(UpperBound) As Short 'the resultant Output Wave
        Array.Copy(srcSamples, ReturnSamples, srcSamples.Length) 'copy the inputwave to the outputwave
        ' Rounding to two places sets the cut-offs. For example, 0.004 becomes 0 and returns the
        ' copy, while 0.996 becomes 1.00 and is then forced to 1.
        dblStrength = Math.Round(dblStrength, 2) 'round to 2 places
        If dblStrength < 0.01 Then Return ReturnSamples
        If dblStrength > 0.99 Then dblStrength = 1.0
        ' The two weights sum to 1, so the final mix is a weighted blend of the shifted and the
        ' original sample.
        Dim dblOldPart As Double = 1 - dblStrength 'Ex if dblstrength is 20% then the original must be 80% to make up 100% output so the resultant is always a 100%


        Dim lngPast As Integer 'the start index of the current pass
        Dim shOrigValue As Short 'varible to store the original values before they are overrided
        Dim i, c, lngPastEnd As Integer, sngRnd As Single
        Select Case uChannels
            Case udtLxR.a_LeftOnly
                ' c is used directly as an offset in the interleaved array, so the shift is c
                ' array positions.
                c = fnWaveLength(srcSamples, udtChannelSelect.a_Only_Channel_Left)
                ' copy the original wave shifting it to the left
                lngPast = 0
                ' Stopping c positions before the end keeps i + c inside the array. Samples after
                ' lngPastEnd keep their copied original values.
                lngPastEnd = UpperBound - 1 - c
                If lngPastEnd < lngPast Then Return ReturnSamples
                For i = lngPast To lngPastEnd Step 2
                    ' Reads come from srcSamples, never from ReturnSamples, so overwriting during
                    ' the loop cannot feed shifted values back in.
                    ReturnSamples(i) = srcSamples(i + c)
                Next i
                '' copy the original wave mixing the overlap
                lngPast = lngPastEnd - 100 + 2
                ' When the shifted part is shorter than the overlap, the fade is skipped.
                If lngPast >= 0 Then
                    smpMixLeft = 1
                    For i = lngPast To lngPastEnd Step 2
                        smpMixRight = 1 - smpMixLeft
                        ReturnSamples(i) = (ReturnSamples(i) * smpMixLeft) + (srcSamples(i) * smpMixRight)
                        smpMixLeft -= 0.01
                    Next i
                End If
            Case udtLxR.b_BothSides
                sngRnd = Rnd(1)
                If sngRnd <= 1 Then
                    ' With both sides selected, this path shifts the left channel exactly as the
                    ' left-only case does, then the right channel as the right-only case does.
                    c = fnWaveLength(srcSamples, udtChannelSelect.a_Only_Channel_Left)
                    ' copy the original wave shifting it to the left
                    lngPast = 0
                    lngPastEnd = UpperBound - 1 - c
                    If lngPastEnd < lngPast Then Return ReturnSamples
                    For i = lngPast To lngPastEnd Step 2
                        ReturnSamples(i) = srcSamples(i + c)
                    Next i
                    '' copy the original wave mixing the overlap
                    lngPast = lngPastEnd - 100 + 2
                    If lngPast >= 0 Then
                        smpMixLeft = 1
                        For i = lngPast To lngPastEnd Step 2
                            smpMixRight = 1 - smpMixLeft
                            ReturnSamples(i) = (ReturnSamples(i) * smpMixLeft) + (srcSamples(i) * smpMixRight)
                            smpMixLeft -= 0.01
                        Next i
                    End If

                    ' For the right channel, the wave moves the other way: each sample takes the
                    ' value from c positions earlier.
                    c = fnWaveLength(srcSamples, udtChannelSelect.b_Only_Channel_Right)
                    ' copy the shifted wave back
                    lngPast = c + 1
                    lngPastEnd = UpperBound
                    ' A wave length reaching past the end of the buffer returns the partly
                    ' processed copy.
                    If lngPastEnd < lngPast Then Return ReturnSamples
                    For i = lngPastEnd To lngPast Step -2
                        shOrigValue = srcSamples(i - c)
                        ReturnSamples(i) = shOrigValue
                    Next i
                    ' The fade covers the first 50 right samples after the shift start. The
                    ' original's weight falls from 1.00 toward about 0.51.
                    lngPastEnd = lngPast + 100 - 2
                    If lngPastEnd <= UpperBound Then ' pan the lower part of the orig
                        smpMixLeft = 1
                        For i = lngPast To lngPastEnd Step 2
                            smpMixRight = 1 - smpMixLeft
                            ReturnSamples(i) = (srcSamples(i) * smpMixLeft) + (ReturnSamples(i) * smpMixRight)
                            smpMixLeft -= 0.01
                        Next i
                    End If
                Else ' the second part of the twin effect shift it to the Right
                    c = fnWaveLength(srcSamples, udtChannelSelect.a_Only_Channel_Left)
                    ' copy the shifted wave back
                    lngPast = c
                    lngPastEnd = UpperBound - 1
                    If lngPastEnd < lngPast Then Return ReturnSamples
                    For i = lngPastEnd To lngPast Step -2
                        shOrigValue = srcSamples(i - c)
                        ReturnSamples(i) = shOrigValue
                    Next i
                    lngPastEnd = lngPast + 100 - 2
                    If lngPastEnd <= UpperBound - 1 Then  ' pan the lower part of the orig
                        smpMixLeft = 1
                        For i = lngPast To lngPastEnd Step 2
                            smpMixRight = 1 - smpMixLeft
                            ReturnSamples(i) = (srcSamples(i) * smpMixLeft) + (ReturnSamples(i) * smpMixRight)
                            smpMixLeft -= 0.01
                        Next i
                    End If
                    '' copy the original wave shifting it to the left
                    c = fnWaveLength(srcSamples, udtChannelSelect.b_Only_Channel_Right)
                    lngPast = 1
                    lngPastEnd = UpperBound - c
                    If lngPastEnd < lngPast Then Return ReturnSamples
                    For i = lngPast To lngPastEnd Step 2
                        ReturnSamples(i) = srcSamples(i + c)
                    Next i
                    '' copy the original wave mixing the overlap
                    lngPast = lngPastEnd - 100 + 2
                    If lngPast >= 0 Then
                        smpMixLeft = 1
                        For i = lngPast To lngPastEnd Step 2
                            smpMixRight = 1 - smpMixLeft
                            ReturnSamples(i) = (ReturnSamples(i) * smpMixLeft) + (srcSamples(i) * smpMixRight)
                            smpMixLeft -= 0.01
                        Next i
                    End If
                End If
            Case udtLxR.c_RightOnly
                ' The right-only case uses the same steps as the right half of the both-sides
                ' path.
                c = fnWaveLength(srcSamples, udtChannelSelect.b_Only_Channel_Right)
                ' copy the shifted wave back
                lngPast = c + 1
                lngPastEnd = UpperBound
                If lngPastEnd < lngPast Then Return ReturnSamples
                ' The loop runs downward over odd positions; indices at or below c keep their
                ' original values.
                For i = lngPastEnd To lngPast Step -2
                    shOrigValue = srcSamples(i - c)
                    ReturnSamples(i) = shOrigValue
                Next i
                lngPastEnd = lngPast + 100 - 2
                If lngPastEnd <= UpperBound Then ' pan the lower part of the orig
                    smpMixLeft = 1
                    For i = lngPast To lngPastEnd Step 2
                        smpMixRight = 1 - smpMixLeft
                        ReturnSamples(i) = (srcSamples(i) * smpMixLeft) + (ReturnSamples(i) * smpMixRight)
                        smpMixLeft -= 0.01
                    Next i
                End If

            Case Else
                GoTo errHandler
        End Select
        '' mix the shifted wave with the original
        Select Case uChannels
            ' Final mix example: with strength 0.5, a shifted sample of 1000 and an original of
            ' 2000 give 0.96875 * 1000 * 0.5 + 2000 * 0.5 = 1484.375, stored as 1484.
            Case udtLxR.a_LeftOnly
                For i = 0 To UBound(ReturnSamples) - 1 Step 2
                    ReturnSamples(i) = ((31 / 32) * ReturnSamples(i) * dblStrength) + (srcSamples(i) * dblOldPart)
                Next i
            Case udtLxR.b_BothSides
                ' With both sides selected, every sample of both channels is mixed.
                For i = 0 To UBound(ReturnSamples)
                    ReturnSamples(i) = ((31 / 32) * ReturnSamples(i) * dblStrength) + (srcSamples(i) * dblOldPart)
                Next i
            Case udtLxR.c_RightOnly
                For i = 1 To UBound(ReturnSamples) Step 2
                    ReturnSamples(i) = ((31 / 32) * ReturnSamples(i) * dblStrength) + (srcSamples(i) * dblOldPart)
                Next i
            Case Else
                GoTo errHandler
        End Select
        Return ReturnSamples
' On any runtime error, the result is a one-element array.
errHandler:
        On Error Resume Next
        ReDim ReturnSamples(0)
        Return ReturnSamples 'Exit Function
    End Function

    Public Function fnSmooth(ByRef srcSamples() As Short, Optional dblStrength As Double = 0.5, Optional uChannels As udtLxR = modWaveEffects7.udtLxR.b_BothSides, Optional iRateHz As Integer = 44100) As Short()
        'Smooths each selected channel with a running average over a span taken from its count of peaks,
        'blends it with the original by dblStrength and restores the channel's volume
        On Error GoTo errHandler
        ' Arrays with fewer than six samples skip straight to errHandler, which returns them
        ' unchanged.
        If UBound(srcSamples) >= 5 Then 'need at least 6 samples
            If dblStrength < 0 Then dblStrength = 0
            If dblStrength > 1 Then dblStrength = 1
            Dim ArgTemp() As Short, ArgVol As Double
            ' ArgTemp starts as a one-element placeholder and is later replaced by the array
            ' returned from fnVolumeChangeModified.
            ReDim ArgTemp(0) 'its in empty dummy just for the call
            ' XL is never assigned, so fnRmsScan always receives 0 as its fourth argument.
            Dim XL As Double
            Dim UpperBound As Integer = UBound(srcSamples)
            Dim ReturnSamples() As Short 'the resultant waevdata

            Dim e As Integer

            Dim tLeftCuts As Integer, tRightCuts As Integer
            Dim SumAL As Double, CountL As Double, LastAvgL As Double
            Dim SumAR As Double, CountAR As Double, LastAvgR As Double
            Dim LngSpanL As Integer, LngRptL As Integer, LngFitL As Integer
            Dim LngSpanR As Integer, LngRptR As Integer, LngFitR As Integer

            'count the peaks of each channel
            For e = 2 To UpperBound - 3 Step 2
                ' A left peak is a strict local maximum against the left samples two positions
                ' before and after. The loop stops at UpperBound - 3 so that e + 3 stays in range
                ' for the right test.
                If ((srcSamples(e - 2) < srcSamples(e)) And (srcSamples(e) > srcSamples(e + 2))) Then
                    tLeftCuts += 1
                End If
                ' A right peak is tested on the odd sample e + 1 against e - 1 and e + 3.
                If ((srcSamples(e - 1) < srcSamples(e + 1)) And (srcSamples(e + 1) > srcSamples(e + 3))) Then
                    tRightCuts += 1
                End If
            Next e
            ' A single selected channel with fewer than two peaks returns an unchanged copy. A
            ' channel selection that matches neither block below also returns the copy.
            If tLeftCuts < 2 And uChannels = udtLxR.a_LeftOnly Then GoTo errHandler
            If tRightCuts < 2 And uChannels = udtLxR.c_RightOnly Then GoTo errHandler

            ReDim ReturnSamples(UpperBound)
            Array.Copy(srcSamples, ReturnSamples, srcSamples.Length) 'copy the inputwave to the outputwave
            ' Strength is already clamped to 0 to 1, and zero means no smoothing.
            If dblStrength <= 0 Then Return ReturnSamples

            Dim TRet As udtDbPercent
            If (uChannels = udtLxR.a_LeftOnly) = (True) Or (uChannels = udtLxR.b_BothSides) = True Then
                ' The left level is measured on the untouched input so it can be handed to the
                ' volume change after smoothing.
                TRet = fnRmsScan(srcSamples, udtLxR.a_LeftOnly, False, XL)
                ArgVol = TRet.a_Percent
                If ArgVol > 0 And tLeftCuts > 1 Then
                    ' The peak count is halved up to three times, never below 1. For example, 40
                    ' becomes 5, and 3 becomes 1.
                    tLeftCuts \= 2
                    If tLeftCuts > 1 Then tLeftCuts \= 2
                    If tLeftCuts > 1 Then tLeftCuts \= 2

                    ' Span example for 44100 samples (UBound 44099) with 5 halved peaks: 44099 \ 2
                    ' = 22049, 22049 / 5 = 4409.8, rounded to 4410, then \ 2 gives 2205. That
                    ' makes LngFitL = 4411 left samples per window and LngRptL = 8822 array
                    ' positions.
                    LngSpanL = CInt(Math.Round((UBound(srcSamples) \ 2) / tLeftCuts)) \ 2
                    LngFitL = (LngSpanL * 2) + 1
                    LngRptL = LngFitL * 2
                    ' A window larger than the buffer skips averaging, but the blend and volume
                    ' change below still run.
                    If LngRptL <= UBound(srcSamples) Then
                        SumAL = 0
                        CountL = 0
                        ' The warm-up uses a growing window: each of the first LngFitL left
                        ' samples gets the mean of all left samples so far.
                        For e = 0 To LngRptL - 2 Step 2
                            SumAL = SumAL + srcSamples(e)
                            CountL += 1
                            LastAvgL = SumAL / CountL
                            ReturnSamples(e) = LastAvgL
                        Next e

                        For e = LngRptL To UBound(srcSamples) - 1 Step 2
                            ' The sliding step adds the newest left sample and drops the one
                            ' LngRptL positions back, so CountL stays at the full window size.
                            SumAL = SumAL - srcSamples(e - LngRptL) + srcSamples(e)
                            LastAvgL = SumAL / CountL
                            ReturnSamples(e) = LastAvgL
                        Next e
                        SumAL = 0
                        CountL = 0
                        ' A second pass runs from the end with its own sums. Its leading average
                        ' is halved and added to the halved trailing average from the forward
                        ' pass, which centres the smoothing instead of letting it lag.
                        For e = UBound(srcSamples) - 1 To UBound(srcSamples) - 1 - LngRptL + 2 Step -2
                            SumAL = SumAL + srcSamples(e)
                            CountL += 1
                            LastAvgL = SumAL / CountL
                            ' Integer halving truncates each half, so 7 and 5 combine to 3 + 2 = 5
                            ' rather than 6.
                            ReturnSamples(e) = (ReturnSamples(e) \ 2) + (CShort(LastAvgL) \ 2)
                        Next e

                        For e = UBound(srcSamples) - 1 - LngRptL To 0 Step -2
                            SumAL = SumAL - srcSamples(e + LngRptL) + srcSamples(e)
                            LastAvgL = SumAL / CountL
                            ReturnSamples(e) = (ReturnSamples(e) \ 2) + (CShort(LastAvgL) \ 2)
                        Next e
                    End If
                    ' The blend mixes smoothed and original by strength. For example, 0.25 gives
                    ' 0.25 smoothed plus 0.75 original.
                    If dblStrength < 1 Then
                        For e = 0 To UBound(srcSamples) - 1 Step 2
                            ReturnSamples(e) = (ReturnSamples(e) * (dblStrength)) + (srcSamples(e) * (1.0 - dblStrength))
                        Next e
                    End If
                    ' The pre-smoothing level ArgVol is passed with the left-only selection. Only
                    ' even indices are copied back, so the right channel keeps whatever this
                    ' method already set.
                    ArgTemp = fnVolumeChangeModified(ReturnSamples, ArgVol, False, False, True, iRateHz, modWaveEffects7.udtLxR.a_LeftOnly)
                    For e = 0 To UBound(srcSamples) - 1 Step 2
                        ReturnSamples(e) = ArgTemp(e)
                    Next e
                End If
            End If

            ' The right channel repeats the left steps on odd indices, measuring its own level and
            ' peak count.
            If uChannels = udtLxR.c_RightOnly Or uChannels = udtLxR.b_BothSides = (True) Then
                TRet = fnRmsScan(srcSamples, udtLxR.c_RightOnly, False, XL)
                ArgVol = TRet.a_Percent
                If ArgVol > 0 And tRightCuts > 1 Then
                    tRightCuts \= 2
                    If tRightCuts > 1 Then tRightCuts \= 2
                    If tRightCuts > 1 Then tRightCuts \= 2

                    LngSpanR = CInt(Math.Round((UBound(srcSamples) \ 2) / tRightCuts)) \ 2
                    LngFitR = (LngSpanR * 2) + 1
                    LngRptR = LngFitR * 2
                    If LngRptR <= UBound(srcSamples) Then
                        SumAR = 0
                        CountAR = 0
                        ' The warm-up covers odd positions 1 to LngRptR - 1, which is LngFitR
                        ' right samples.
                        For e = 1 To LngRptR - 2 + 1 Step 2
                            SumAR = SumAR + srcSamples(e)
                            CountAR += 1
                            LastAvgR = SumAR / CountAR
                            ReturnSamples(e) = LastAvgR
                        Next e

                        For e = LngRptR + 1 To UBound(srcSamples) Step 2
                            SumAR = SumAR - srcSamples(e - LngRptR) + srcSamples(e)
                            LastAvgR = SumAR / CountAR
                            ReturnSamples(e) = LastAvgR
                        Next e
                        SumAR = 0
                        CountAR = 0
                        ' The backward pass starts at UBound and is combined with the forward
                        ' result by the same integer halving.
                        For e = UBound(srcSamples) To UBound(srcSamples) - LngRptR + 2 Step -2
                            SumAR = SumAR + srcSamples(e)
                            CountAR += 1
                            LastAvgR = SumAR / CountAR
                            ReturnSamples(e) = (ReturnSamples(e) \ 2) + (CShort(LastAvgR) \ 2)
                        Next e

                        For e = UBound(srcSamples) - LngRptR To 1 Step -2
                            SumAR = SumAR - srcSamples(e + LngRptR) + srcSamples(e)
                            LastAvgR = SumAR / CountAR
                            ReturnSamples(e) = (ReturnSamples(e) \ 2) + (CShort(LastAvgR) \ 2)
                        Next e
                    End If
                    If dblStrength < 1 Then
                        For e = 1 To UBound(srcSamples) Step 2
                            ReturnSamples(e) = (ReturnSamples(e) * (dblStrength)) + (srcSamples(e) * (1.0 - dblStrength))
                        Next e
                    End If
                    ' Only odd indices are taken from the volume-changed array.
                    ArgTemp = fnVolumeChangeModified(ReturnSamples, ArgVol, False, False, True, iRateHz, modWaveEffects7.udtLxR.c_RightOnly)
                    For e = 1 To UBound(srcSamples) Step 2
                        ReturnSamples(e) = ArgTemp(e)
                    Next e
                End If
            End If
            Return ReturnSamples

        End If
' Errors and too-short input both land here. The result is an unchanged copy, or a one-element
' zero array when the input has a single element.
errHandler:
        On Error Resume Next
        Dim noChngs(0) As Short
        If UBound(srcSamples) > 0 Then
            ReDim noChngs(UBound(srcSamples))
            Array.Copy(srcSamples, noChngs, srcSamples.Length) 'copy the inputwave to the outputwave
        End If
        Return noChngs

    End Function

End Module
