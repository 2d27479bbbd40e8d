' Splits one channel of interleaved 16-bit samples into parts and measures each part's level,
' returning the parts as a udtPeak array. fnPeakScan takes its parts from the per-sample
' descriptions of fnDescribeSamples and can fold a positive part with the negative part after it
' into one cycle. It then writes a summary of the whole channel into entry 0, with the dominant
' style, overall RMS, average BPM and gain limits for a target loudness. fnPeakScanLegacy finds
' parts itself from sign changes, trims flat zero runs out of some parts and has no summary entry.
' Both need the RMS lookup table loaded, and both pass their parts through fnFractals. Both fall
' back to one whole-channel entry on short input or a runtime error.
Option Strict On
Option Explicit On

Partial Module modWaveEffects7

#Region "DanceSamples"

  'MAXIMUM RMS VOLUME IN DB

  Public Function fnPeakScan(ByRef srcSamples() As Int16, ByVal iRateHz As Int32, ByVal uChannelToScan As udtChannelSelect, Optional ByVal dLoudestRmsDb As Double = 0, Optional ByVal includeCycles As Boolean = True) As udtPeak()
    ' A runtime error anywhere below jumps to DefaultEnd, so the caller gets the one-entry
    ' fallback array instead of an exception.
    On Error GoTo DefaultEnd

    Dim lngChan As Int32
    Dim ptrOriginalDescriptions() As udtSampleDescription

    ' The descriptions are indexed by sample position below, so they must line up one-for-one with
    ' srcSamples. Fewer than two entries leaves nothing to compare and gives the fallback.
    ptrOriginalDescriptions = fnDescribeSamples(srcSamples, uChannelToScan, True)
    If UBound(ptrOriginalDescriptions) < 1 Then
      GoTo DefaultEnd
    End If

    'VALIDATE
    If iRateHz < 1 Then
      iRateHz = 1
    End If
    If iRateHz > 192000 Then
      iRateHz = 192000
    End If
    ' Clamps the loudness target. A non-negative value is replaced by MaxSensibleRmsDb, which then
    ' passes through the same limits. Anything above -7 becomes -6.5 and anything below -96
    ' becomes -96, so -3 ends as -6.5 and -120 as -96.
    If dLoudestRmsDb >= 0 Then
      dLoudestRmsDb = modWaveEffects7.MaxSensibleRmsDb
    End If
    If dLoudestRmsDb > -7 Then
      dLoudestRmsDb = -6.5
    End If
    If dLoudestRmsDb < -96 Then
      dLoudestRmsDb = -96
    End If
    ' Index 0 is left and 1 is right. Any selection other than right-only scans the left channel.
    lngChan = 0
    If uChannelToScan = udtChannelSelect.b_Only_Channel_Right Then
      lngChan = 1
    End If
    'SCOUT
    Dim lngCount As Int32
    Dim lngIndex As Int32
    lngCount = 0
    ' Samples are interleaved, so stepping by 2 from lngChan stays on one channel. The end bound
    ' keeps lngIndex + 2 inside the array: with UBound 9, left stops at 6 comparing with 8, and
    ' right stops at 7 comparing with 9.
    For lngIndex = lngChan To UBound(srcSamples) - 3 + lngChan Step 2
      If ptrOriginalDescriptions(lngIndex) <> ptrOriginalDescriptions(lngIndex + 2) Then
        lngCount += 1
      End If
    Next
    ' With no change of description the whole channel is one kind of sample, and the fallback is
    ' returned.
    If lngCount < 1 Then
      GoTo DefaultEnd
    End If
    Dim ptrStacking() As udtPeak
    Dim llCountPeaks As Int32
    ' Entry 0 is kept for the summary. n changes cut the channel into n + 1 parts, which are
    ' stored at 1 to n + 1.
    ReDim ptrStacking(lngCount + 1)
    llCountPeaks = 1
    ptrStacking(llCountPeaks).a_xFrom = lngChan
    Dim llR As Int32
    For llR = lngChan To UBound(srcSamples) - 3 + lngChan Step 2
      ' Each change closes the current part at llR, the last sample before the change. The part's
      ' style comes from that sample's description.
      If ptrOriginalDescriptions(llR) <> ptrOriginalDescriptions(llR + 2) Then
        ptrStacking(llCountPeaks).e_yStyle = udtBumpStyle.f_Unknown
        If ptrOriginalDescriptions(llR) = udtSampleDescription.a_Positive Then
          ptrStacking(llCountPeaks).e_yStyle = udtBumpStyle.b_PeakPos
        ElseIf ptrOriginalDescriptions(llR) = udtSampleDescription.c_ZeroFlatlining Then
          ptrStacking(llCountPeaks).e_yStyle = udtBumpStyle.c_SilenceZero
        Else
          ptrStacking(llCountPeaks).e_yStyle = udtBumpStyle.d_TroughNeg
          ' A negative part right after a positive one is folded into the previous entry: the
          ' counter steps back, that entry becomes a cycle, and the b_xTo set below stretches it
          ' over the negative part. A cycle is not merged again, so the next negative part starts
          ' its own entry.
          If includeCycles Then
            If llCountPeaks > 1 Then
              If ptrStacking(llCountPeaks - 1).e_yStyle = udtBumpStyle.b_PeakPos Then
                'address as a full cycle
                llCountPeaks -= 1
                ptrStacking(llCountPeaks).e_yStyle = udtBumpStyle.a_CyclePosNeg
              End If
            End If
          End If
        End If
        ptrStacking(llCountPeaks).b_xTo = llR
        llCountPeaks += 1
        ' The next part starts on the next sample of the same channel.
        ptrStacking(llCountPeaks).a_xFrom = llR + 2
      End If
    Next
    ' The last part runs to the channel's end, UBound - 1 for left and UBound for right, which
    ' presumes an even count of interleaved samples.
    ptrStacking(llCountPeaks).b_xTo = UBound(srcSamples) - (1 - lngChan)
    If ptrOriginalDescriptions(ptrStacking(llCountPeaks).b_xTo) = udtSampleDescription.a_Positive Then
      ptrStacking(llCountPeaks).e_yStyle = udtBumpStyle.b_PeakPos
    ElseIf ptrOriginalDescriptions(ptrStacking(llCountPeaks).b_xTo) = udtSampleDescription.c_ZeroFlatlining Then
      ptrStacking(llCountPeaks).e_yStyle = udtBumpStyle.c_SilenceZero
    Else
      ptrStacking(llCountPeaks).e_yStyle = udtBumpStyle.d_TroughNeg
    End If
    'CLIP TO NEED
    If includeCycles Then
      If llCountPeaks > 0 Then
        ReDim Preserve ptrStacking(llCountPeaks)
      End If
    End If
    'DOMINANT STYLE
    Dim yDominant As udtBumpStyle
    '
    Dim ldCyclesAll As Double
    Dim dblCyclesPlus As Double
    Dim dblCyclesZero As Double
    Dim dblCyclesNegs As Double
    Dim dblCyclesBoth As Double
    yDominant = udtBumpStyle.f_Unknown
    '
    ldCyclesAll = 0
    dblCyclesPlus = 0
    dblCyclesZero = 0
    dblCyclesNegs = 0
    dblCyclesBoth = 0
    '
    For llCountPeaks = 1 To UBound(ptrStacking)
      With ptrStacking(llCountPeaks)
        If .e_yStyle = udtBumpStyle.a_CyclePosNeg Then
          ldCyclesAll += 1
          dblCyclesBoth += 1
        ElseIf .e_yStyle = udtBumpStyle.b_PeakPos Then
          ldCyclesAll += 1
          dblCyclesPlus += 1
        ElseIf .e_yStyle = udtBumpStyle.d_TroughNeg Then
          ldCyclesAll += 1
          dblCyclesNegs += 1
        Else
          ldCyclesAll += 1
          dblCyclesZero += 1
        End If
      End With
    Next llCountPeaks
    If ldCyclesAll > 0 Then
      dblCyclesPlus /= ldCyclesAll
      dblCyclesZero /= ldCyclesAll
      dblCyclesNegs /= ldCyclesAll
      dblCyclesBoth /= ldCyclesAll
      If dblCyclesPlus > dblCyclesZero And dblCyclesPlus > dblCyclesNegs And dblCyclesPlus > dblCyclesBoth Then
        yDominant = udtBumpStyle.b_PeakPos
      ElseIf dblCyclesZero > dblCyclesPlus And dblCyclesZero > dblCyclesNegs And dblCyclesZero > dblCyclesBoth Then
        yDominant = udtBumpStyle.c_SilenceZero
      ElseIf dblCyclesNegs > dblCyclesPlus And dblCyclesNegs > dblCyclesZero And dblCyclesNegs > dblCyclesBoth Then
        yDominant = udtBumpStyle.d_TroughNeg
      ElseIf dblCyclesBoth > dblCyclesPlus And dblCyclesBoth > dblCyclesZero And dblCyclesBoth > dblCyclesNegs Then
        yDominant = udtBumpStyle.a_CyclePosNeg
      Else
        yDominant = udtBumpStyle.f_Unknown
      End If
    End If

    'CHECK THAT THE RMS TABLE HAS BEEN PROPERLY LOADED
    If fnIsReadyTableRms() = False Then
      GoTo DefaultEnd
    End If
    Dim ml As Int32
    Dim volSpot As Int32
    Dim volHypothetical As Double
    Dim volAbsMaxAllPeaks As Double
    Dim xSpotAllPeaks As Int32
    Dim rmsSum As Double
    Dim rmsDenom As Double
    Dim rmsLoud As Double
    Dim rmsCount As Int32
    Dim rmsCountAll As Int32
    volAbsMaxAllPeaks = 0
    rmsDenom = 0
    rmsCountAll = 0
    ' The overall loudest position starts at the first part, so it still points inside the channel
    ' when every sample is zero.
    xSpotAllPeaks = ptrStacking(1).a_xFrom
    For llCountPeaks = 1 To UBound(ptrStacking)
      rmsCount = 0
      rmsSum = 0
      rmsLoud = 0
      ml = ptrStacking(llCountPeaks).a_xFrom
      ' Zero samples are skipped. Silence therefore does not lower a part's RMS, and an all-zero
      ' part takes the else branch below.
      For volSpot = ptrStacking(llCountPeaks).a_xFrom To ptrStacking(llCountPeaks).b_xTo Step 2
        If srcSamples(volSpot) <> 0 Then
          ' Adding 32768 maps the signed sample (-32768 to 32767) onto a table index from 0 to
          ' 65535. The table value is used as a squared level: the part's RMS is the square root
          ' of the mean value, and its peak is the square root of the largest value.
          volHypothetical = TableRms(srcSamples(volSpot) + 32768)
          rmsCount += 1
          rmsSum += volHypothetical
          ' Strictly greater keeps the first of equally loud samples as the part's loudest
          ' position.
          If volHypothetical > rmsLoud Then
            rmsLoud = volHypothetical
            ml = volSpot
          End If
        End If
      Next volSpot
      If rmsCount > 0 Then
        '
        ptrStacking(llCountPeaks).f_yRms = Math.Sqrt(rmsSum / rmsCount)
        ptrStacking(llCountPeaks).c_xMaxMin = ml
        ptrStacking(llCountPeaks).d_yAbsMax = Math.Sqrt(rmsLoud)
        '
        rmsDenom += rmsSum
        ' Raw sums and counts are carried across parts. The summary RMS is then taken over all
        ' non-zero samples, not averaged from the part RMS values.
        rmsCountAll += rmsCount
        If ptrStacking(llCountPeaks).d_yAbsMax > volAbsMaxAllPeaks Then
          volAbsMaxAllPeaks = ptrStacking(llCountPeaks).d_yAbsMax
          xSpotAllPeaks = ptrStacking(llCountPeaks).c_xMaxMin
        End If
      Else
        ptrStacking(llCountPeaks).f_yRms = 0
        ptrStacking(llCountPeaks).c_xMaxMin = ptrStacking(llCountPeaks).a_xFrom
        ptrStacking(llCountPeaks).d_yAbsMax = 0
      End If
    Next llCountPeaks
    '
    fnFractals(ptrStacking, iRateHz, 2)

    'THE FIRST ENTRY HOLDS THE SUMMARY
    With ptrStacking(0)
      ' fnFractals has already run on the measured parts at this point. The summary spans the
      ' whole channel, the same range as the fallback entry.
      .a_xFrom = lngChan
      .b_xTo = UBound(srcSamples) - 1 + lngChan
      .c_xMaxMin = xSpotAllPeaks
      .d_yAbsMax = volAbsMaxAllPeaks
      .e_yStyle = yDominant
      .f_yRms = 0
      If rmsCountAll > 0 Then
        .f_yRms = Math.Sqrt(rmsDenom / rmsCountAll)
      End If
      If .f_yRms <= 0 Then
        .e_yStyle = udtBumpStyle.c_SilenceZero
      End If
      .g_isFractal = False
      '
      .h_avgBpm = 240
      If UBound(ptrStacking) > 0 Then
        Dim lngBpmCount As Int32
        Dim dblBpmSum As Double
        lngBpmCount = 0
        dblBpmSum = 0
        For llCountPeaks = 1 To UBound(ptrStacking)
          If ptrStacking(llCountPeaks).h_avgBpm > 30 And ptrStacking(llCountPeaks).h_avgBpm < 300 Then
            lngBpmCount += 1
            dblBpmSum += ptrStacking(llCountPeaks).h_avgBpm
          End If
        Next llCountPeaks
        If lngBpmCount > 0 Then
          .h_avgBpm = dblBpmSum / lngBpmCount
        End If
      End If
      '
      .i_isPip = False
    End With

    ' Entry 0 is included, so the summary gets gain limits too, and a silent entry keeps 1 for
    ' both factors. The target linear RMS halves every 6 dB: -12 dB gives 0.5 ^ 2 = 0.25, and a
    ' part with RMS 0.05 then gets a gain of 5.
    For llCountPeaks = 0 To UBound(ptrStacking)
      With ptrStacking(llCountPeaks)
        .j_volFactorMax = 1
        If .f_yRms > 0 Then
          .j_volFactorMax = (0.5 ^ (dLoudestRmsDb / -6)) / .f_yRms
        End If
        ' The gain is capped at 16 and then lowered so that peak times gain stays at most 1. With
        ' peak 0.3, the 5 becomes 1 / 0.3, about 3.33, and k_volFactorMin is its inverse, 0.3.
        If .j_volFactorMax > 16 Then .j_volFactorMax = 16
        If (.j_volFactorMax * .d_yAbsMax) > 1 Then
          .j_volFactorMax = 1.0 / .d_yAbsMax
        End If
        .k_volFactorMin = 1.0 / .j_volFactorMax
      End With
    Next llCountPeaks
    '
    Return ptrStacking
    '
DefaultEnd:
    ' Reached by the early exits or by a runtime error. Errors while building the fallback are
    ' passed over.
    On Error Resume Next
    'ON ERROR SET DEFAULT

    Dim ptrDefault(0) As udtPeak
    With ptrDefault(0)
      .a_xFrom = 0
      .b_xTo = 0
      .c_xMaxMin = 0
      .d_yAbsMax = 0
      .e_yStyle = udtBumpStyle.f_Unknown
      .f_yRms = 0
      .g_isFractal = False
      .h_avgBpm = 0
      .i_isPip = False
      .j_volFactorMax = 1
      .k_volFactorMin = 1
      ' The fallback covers the selected channel: left from 0 to UBound - 1, right from 1 to
      ' UBound.
      .b_xTo = UBound(srcSamples) - 1
      If uChannelToScan = udtChannelSelect.b_Only_Channel_Right Then
        .a_xFrom = 1
        .b_xTo = UBound(srcSamples)
      End If
    End With
    Return ptrDefault

  End Function

  ''' <summary>
  ''' Parts here come from sign changes between neighbouring samples of one channel, with zero
  ''' counted as non-negative. Entry 0 is an ordinary part, not a summary.
  ''' </summary>
  Public Function fnPeakScanLegacy(ByRef srcSamples() As Int16, ByVal iRateHz As Int32, Optional ByVal uChannelToScan As udtChannelSelect = udtChannelSelect.a_Only_Channel_Left) As udtPeak()
    On Error GoTo DefaultEnd
    '
    Dim ptrStacking(1) As udtPeak
    Dim ptrReturn() As udtPeak
    '
    Dim i As Int32
    Dim volBumps As Int32
    Dim slivers As Double
    Dim valleySlivers As Double
    valleySlivers = 0.0#
    slivers = 0.0#
    ' Fewer than three samples, or a rate below 1, goes straight to the fallback.
    If UBound(srcSamples) + 1 < 3 Then
      GoTo DefaultEnd
    End If
    If iRateHz < 1 Then
      GoTo DefaultEnd
    End If
    ' Room for one entry per three samples.
    volBumps = (UBound(srcSamples) + 1) \ 3
    If volBumps < 1 Then
      GoTo DefaultEnd
    End If
    '
    ReDim ptrStacking(volBumps)
    i = 0
    '
    Dim volSlice As Int32
    Dim volValleys As Int32
    '
    volSlice = (UBound(ptrStacking) + 1) \ 3
    ' Serves only as a size gate. Six samples give volBumps 2 and (2 + 1) \ 3 = 1, which passes,
    ' while five give volBumps 1 and (1 + 1) \ 3 = 0, which falls back.
    If volSlice < 1 Then
      GoTo DefaultEnd
    End If
    Dim lngValleys() As Int32
    ' A channel can have a flat-line edge on two of every three frames, so the list gets as
    ' much room as the parts.
    ReDim lngValleys(volBumps)
    ' -1 marks the valley list as empty. Its entries are part indexes, not sample indexes.
    volValleys = -1
    '
    If fnIsReadyTableFloat() = False Then
      GoTo DefaultEnd
    ElseIf fnIsReadyTableRms() = False Then
      GoTo DefaultEnd
    End If
    '
    Dim chan As Int32
    chan = 0
    If uChannelToScan = udtChannelSelect.b_Only_Channel_Right Then
      chan = 1
    End If
    'NEVER FORGET AGAIN TO PROPERLY REFERENCE THE ARRAY WHEN STEREO
    With ptrStacking(0)
      ' Part 0 starts on the channel's first sample, and its extreme position starts there too.
      .a_xFrom = 0 + chan
      .c_xMaxMin = .a_xFrom
      .d_yAbsMax = 0
      .f_yRms = 0
      .g_isFractal = False
      .h_avgBpm = 0
      .i_isPip = False
      .j_volFactorMax = 1
    End With
    '
    Dim peakLastKnown As Int16
    Dim yNegsDescension As Int16
    Dim yPosAscension As Int16
    Dim yZeroSpecialCase As Int16
    Dim yNext As Int16
    ' These are per-part extreme trackers. peakLastKnown starts at -1 so a zero still counts as
    ' the highest value, and yNegsDescension starts at 0 so only negatives lower it. Every sample
    ' in one part shares a sign class, so only one tracker moves.
    peakLastKnown = -1
    yNegsDescension = 0
    Dim offSet As Boolean
    offSet = False
    Dim right As Int32
    Dim rightEnd As Int32
    rightEnd = UBound(srcSamples) - 1 + chan
    ' Each step compares the channel's previous sample with the current one, so part boundaries
    ' fall between the two.
    For right = 2 + chan To rightEnd Step 2
      yZeroSpecialCase = srcSamples(right - 2)
      yPosAscension = srcSamples(right)
      offSet = False
      ' A zero that ends a zero run (zero before, non-zero after) or starts one (non-zero before,
      ' zero after) marks the current part for trimming later. The same part can be listed twice
      ' this way.
      If yPosAscension = 0 Then
        'ZERO-SPECIAL CONDITION CAPTURE
        If yZeroSpecialCase = 0 Then
          If right + 2 <= UBound(srcSamples) Then
            yNext = srcSamples(right + 2)
            If yNext <> 0 Then
              '...flat-line end
              offSet = True
            End If
          End If
        ElseIf right + 2 <= UBound(srcSamples) Then
          yNext = srcSamples(right + 2)
          If yNext = 0 Then
            '...flat-line start
            offSet = True
          End If
        End If
        If offSet = True Then
          volValleys += 1
          lngValleys(volValleys) = i
        End If
      End If
      ' A change of sign between the previous and current sample closes the current part.
      If (yPosAscension < 0 And yZeroSpecialCase > -1) Or (yPosAscension > -1 And yZeroSpecialCase < 0) Then
        With ptrStacking(i)
          ' The previous sample is the last one of the closing part.
          .b_xTo = right - 2
          ' The previous sample finishes the closing part, and the current sample opens the next
          ' one.
          .f_yRms = .f_yRms + TableRms(yZeroSpecialCase + 32768)
          If yZeroSpecialCase > peakLastKnown Or yZeroSpecialCase < yNegsDescension Then .c_xMaxMin = .b_xTo
          ' slivers is the part's sample count on one channel: from 4 to 10 it is (6 + 2) / 2 = 4.
          ' Zero samples are counted here, unlike in the valley re-measure.
          If .c_xMaxMin >= 0 + chan Then
            '
            slivers = ((.b_xTo - .a_xFrom) + 2.0#) / 2.0#
            If slivers > 0.0# Then
              .f_yRms = Math.Sqrt(.f_yRms / slivers)
            Else
              .f_yRms = 0
            End If
            .d_yAbsMax = TableFloat(srcSamples(.c_xMaxMin) + 32768)
          End If
          ' On the last step no new part is opened, so the closing part stays the last entry.
          If right < rightEnd Then
            '
            i += 1
            ptrStacking(i).a_xFrom = right
            ptrStacking(i).d_yAbsMax = 0
            ptrStacking(i).c_xMaxMin = ptrStacking(i).a_xFrom
            ptrStacking(i).f_yRms = 0
            ptrStacking(i).g_isFractal = False
            ptrStacking(i).h_avgBpm = 0
            ptrStacking(i).i_isPip = False
            ptrStacking(i).j_volFactorMax = 1
            peakLastKnown = -1
            yNegsDescension = 0
          End If
        End With
      Else
        With ptrStacking(i)
          .b_xTo = right - 2
          .f_yRms = .f_yRms + TableRms(yZeroSpecialCase + 32768)
          If yZeroSpecialCase > peakLastKnown Then
            peakLastKnown = yZeroSpecialCase
            .c_xMaxMin = .b_xTo
          ElseIf yZeroSpecialCase < yNegsDescension Then
            yNegsDescension = yZeroSpecialCase
            .c_xMaxMin = .b_xTo
          End If
          ' The last step has no later sign change to close the part, so it is finished here. The
          ' current sample is taken in too when its Math.Sign matches the previous sample's.
          If right = rightEnd Then
            If Math.Sign(yZeroSpecialCase) = Math.Sign(yPosAscension) Then
              .b_xTo = right
              .f_yRms = .f_yRms + TableRms(yPosAscension + 32768)
              If yPosAscension > peakLastKnown Then
                peakLastKnown = yPosAscension
                .c_xMaxMin = .b_xTo
              ElseIf yPosAscension < yNegsDescension Then
                yNegsDescension = yPosAscension
                .c_xMaxMin = .b_xTo
              End If
            End If
            If .c_xMaxMin >= 0 Then
              slivers = ((.b_xTo - .a_xFrom) + 2) / 2
              If slivers > 0.0# Then
                .f_yRms = Math.Sqrt(.f_yRms / slivers)
              Else
                .f_yRms = 0.0#
              End If
              .d_yAbsMax = TableFloat(srcSamples(.c_xMaxMin) + 32768)

            End If

          End If

        End With
      End If

    Next right

    '======================================================
    If i < 0 Then
      GoTo DefaultEnd
    End If
    ' i is the last part used, so the array keeps parts 0 to i.
    ReDim Preserve ptrStacking(i)
    If volValleys >= 0 Then
      ReDim Preserve lngValleys(volValleys)
      'TRIM THE FLAT LINES OUT OF THE VALLEYS AND MEASURE THEM AGAIN
      Dim valleyFrom As Int32
      Dim valleyTo As Int32
      Dim valleyFound As Boolean
      Dim valleysMeasured As Int32
      valleyFrom = 0
      valleyTo = 0
      valleyFound = False
      valleysMeasured = 0
      ' Each listed part is scanned from its second to its second-last sample for the first
      ' flat-line edge. Zeros followed by a non-zero move the start past the zeros, and a non-zero
      ' followed by zeros moves the end before them. With zeros at 0, 2 and 4 and data from 6,
      ' a_xFrom moves from 0 to 6. A part listed twice is scanned twice, so its other end can be
      ' trimmed on the second pass.
      For volValleys = 0 To UBound(lngValleys)
        valleyFrom = ptrStacking(lngValleys(volValleys)).a_xFrom + 2
        valleyTo = ptrStacking(lngValleys(volValleys)).b_xTo - 2
        If valleyFrom <= valleyTo Then
          valleyFound = False
          For right = valleyFrom To valleyTo Step 2
            yZeroSpecialCase = srcSamples(right - 2)
            yPosAscension = srcSamples(right)
            yNext = srcSamples(right + 2)
            If yZeroSpecialCase = 0 And yPosAscension = 0 And Not (yNext = 0) Then
              ptrStacking(lngValleys(volValleys)).a_xFrom = right + 2
              valleyFound = True
              Exit For
            End If
            If Not (yZeroSpecialCase = 0) And (yPosAscension = 0 And yNext = 0) Then
              ptrStacking(lngValleys(volValleys)).b_xTo = right - 2
              valleyFound = True
              Exit For
            End If
          Next right
          If valleyFound Then
            valleyFrom = ptrStacking(lngValleys(volValleys)).a_xFrom
            valleyTo = ptrStacking(lngValleys(volValleys)).b_xTo
            With ptrStacking(lngValleys(volValleys))
              .c_xMaxMin = .a_xFrom
              .d_yAbsMax = 0
              .f_yRms = 0
              .g_isFractal = False
              .h_avgBpm = 0
              .i_isPip = False
              .j_volFactorMax = 1
              valleySlivers = 0.0#
              peakLastKnown = -1
              yNegsDescension = 0
              ' The part is re-measured over non-zero samples only, so leftover zeros add neither
              ' to the RMS sum nor to the count.
              For right = valleyFrom To valleyTo Step 2
                yZeroSpecialCase = srcSamples(right)
                If yZeroSpecialCase <> 0 Then
                  If yZeroSpecialCase > peakLastKnown Then
                    peakLastKnown = yZeroSpecialCase
                    .c_xMaxMin = right
                  ElseIf yZeroSpecialCase < yNegsDescension Then
                    yNegsDescension = yZeroSpecialCase
                    .c_xMaxMin = right
                  End If
                  .f_yRms = .f_yRms + TableRms(yZeroSpecialCase + 32768)
                  valleySlivers += 1
                End If
              Next right
              If valleySlivers > 0 Then
                .f_yRms = Math.Sqrt(.f_yRms / valleySlivers)
                .d_yAbsMax = TableFloat(srcSamples(.c_xMaxMin) + 32768)
                If .f_yRms > 0 Then
                  valleysMeasured += 1
                End If
              End If
            End With
          End If
        End If
      Next volValleys
    End If
    '
    fnFractals(ptrStacking, iRateHz, 2)
    Return ptrStacking
    '
DefaultEnd:
    On Error Resume Next
    '
    ReDim ptrReturn(0)
    With ptrReturn(0)
      .a_xFrom = 0
      .b_xTo = 0
      .c_xMaxMin = 0
      .d_yAbsMax = 0
      .f_yRms = 0
      .g_isFractal = False
      .h_avgBpm = 0
      .i_isPip = False
      .j_volFactorMax = 1
      .b_xTo = UBound(srcSamples) - 1
      If uChannelToScan = udtChannelSelect.b_Only_Channel_Right Then
        .a_xFrom = 1
        .b_xTo = UBound(srcSamples)
      End If
    End With
    '
    Return ptrReturn
    '
  End Function

#End Region


End Module
