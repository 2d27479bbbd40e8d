' Processes interleaved 16-bit stereo sample arrays, where even indices hold the left channel and
' odd indices the right. It covers a cosine fade-out, a weighted mix of two equal-length buffers,
' a mono mixdown, splitting one channel into zero-crossing cycles and half-cycles, linear/decibel
' conversion, and a square-wave blend effect. The effect relies on the module's fnPeakScan and
' fnVolumeChangeModified to put each channel back to its original RMS. Each sample function builds
' its output in a fresh array. On failure a sample function returns a one-element array, and a
' crossing function returns one zero-amplitude entry spanning the whole input.
Partial Module modWaveEffects7
    ''' <summary>
    ''' Channel selector used by the Select Case blocks below: -1 works on even (left) indices, 0 on
    ''' both, +1 on odd (right) indices.
    ''' </summary>
    Public Enum udtLxR As Integer
        a_LeftOnly = -1
        b_BothSides = 0
        c_RightOnly = +1
    End Enum

    Public Enum udtSampleDescription As Integer
        a_Positive = +2
        b_ZeroCrossingUpward = +1
        c_ZeroFlatlining = 0
        d_ZeroCrossingDownward = -1
        e_Negative = -2
    End Enum

    Public Enum udtBumpStyle As Integer
        a_CyclePosNeg = +2
        b_PeakPos = +1
        c_SilenceZero = 0
        d_TroughNeg = -1
        e_CycleNegPos = -2
        f_Unknown = -3
    End Enum

    ''' <summary>
    ''' One level held in both forms; fnMathPcentToDb and fnMathDbToPcent convert between the two
    ''' fields, where 1.0 corresponds to 0 dB.
    ''' </summary>
    Public Structure udtDbPercent
        Public a_Percent As Double
        Public b_Decibels As Double
    End Structure

    Public Structure udtVolume
        Public a_RMS_Actual As udtDbPercent
        Public b_RMS_Desired As udtDbPercent
        Public c_RMS_IncludeSilence As Boolean
        Public d_Amplitude_Actual As udtDbPercent
    End Structure

    Public Structure udtFactor
        Public a_Channels As udtLxR
        Public b_Volume As udtVolume
        Public c_Factor As udtDbPercent
        Public d_Brickwall As udtDbPercent
    End Structure

    Public Structure udtArrayTagBoo
        Public a_ItemValue As Boolean
        Public b_ItemIndex As Integer
    End Structure
    Public Structure udtArrayTagInt
        Public a_ItemValue As Integer
        Public b_ItemIndex As Integer
    End Structure
    Public Structure udtArrayTagSht
        Public a_ItemValue As Short
        Public b_ItemIndex As Integer
    End Structure
    Public Structure udtArrayTagSng
        Public a_ItemValue As Single
        Public b_ItemIndex As Integer
    End Structure

    Public Structure udtArrayTagDbl
        Public a_ItemValue As Double
        Public b_ItemIndex As Integer
    End Structure

    ''' <summary>
    ''' fnPseudoEffect reads a_xFrom and b_xTo from every element, and f_yRms only from element 0,
    ''' which it treats as the channel RMS.
    ''' </summary>
    Public Structure udtPeak
        Public a_xFrom As Integer
        Public b_xTo As Integer
        Public c_xMaxMin As Integer
        Public d_yAbsMax As Double
        Public e_yStyle As udtBumpStyle
        Public f_yRms As Double
        Public g_isFractal As Boolean
        Public h_avgBpm As Double
        Public i_isPip As Boolean
        Public j_volFactorMax As Double
        Public k_volFactorMin As Double
    End Structure

    ''' <summary>
    ''' One cycle or half-cycle of a single channel: a_Index_From and b_Index_To are
    ''' interleaved-array indices, c_Amplitude is the peak as a fraction of full scale, and
    ''' d_Amp_Max and e_Amp_Min are the raw extremes.
    ''' </summary>
    Private Structure udtCrossingXY
        Public a_Index_From As Integer
        Public b_Index_To As Integer
        Public c_Amplitude As Double
        Public d_Amp_Max As Int16
        Public e_Amp_Min As Int16
    End Structure

    Public Enum udtChannelSelect As Integer
        a_Only_Channel_Left
        b_Only_Channel_Right
    End Enum

    ''' <summary>
    ''' Fades the tail of the buffer to silence. dblPercent is a fraction of the frame count; zero
    ''' or less falls back to one sixth, and the span is capped so the fade never covers more than
    ''' half the frames.
    ''' </summary>
    Public Function fnFadeOut(ByRef srcSamples() As Short, Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, Optional ByVal dblPercent As Double = 0) As Short()
        On Error GoTo ErrorHandler
        Dim dblDefaultPcentLength As Double = 1 / 6
        Dim intCalcLength As Integer
        Dim intItem As Integer
        Dim intIndexTo As Integer
        Dim intIndexFrom As Integer
        Dim dblAngle As Double
        Dim dblStep As Double
        Dim dblRefSinx As Double
        Dim dblVolFactor As Double
        Dim shtSamplesDest() As Short
        Dim intSamples As Integer


        ' Last left-channel index, which assumes an even-length interleaved array.
        intIndexTo = UBound(srcSamples) - 1
        intSamples = (UBound(srcSamples) + 1) \ 2
        ' Length is counted in array elements (two per frame); for example 600 frames at 0.1 gives
        ' 120 elements, i.e. 60 frames.
        intCalcLength = Math.Round(intSamples * dblPercent * 2, 0)
        If intCalcLength <= 0 Then intCalcLength = Math.Round(intSamples * dblDefaultPcentLength * 2, 0)
        If intCalcLength > intSamples Then intCalcLength = intSamples 'for extra safety
        ' An odd length is shortened by one element so the fade starts on a left sample.
        intIndexFrom = 2 + intIndexTo - intCalcLength + (intCalcLength Mod 2)

        ' The gain curve is 1 - cos(2π·ref): at ref 0.5 it equals 2, and it falls toward 0 as ref
        ' approaches 1, advancing 1/intCalcLength per frame.
        dblAngle = 2 * Math.PI
        dblStep = 1 / intCalcLength
        dblRefSinx = 1 / 2
        dblVolFactor = 0


        ' Buffer.ByteLength counts bytes, so the whole Short array is copied into the output and
        ' the source is only read.
        ReDim shtSamplesDest(UBound(srcSamples))
        Buffer.BlockCopy(srcSamples, 0, shtSamplesDest, 0, Buffer.ByteLength(srcSamples)) 'make a copy to modify

        Select Case uChannels
            Case udtLxR.a_LeftOnly
                ' Halving each sample before multiplying by a factor of at most 2 keeps the result
                ' within Short range. Example: 12 elements at 0.5 gives length 6 and start index
                ' 6, so indices 6 and 8 get gains 1.0 and 0.75.
                For intItem = intIndexFrom To intIndexTo - 1 Step 2
                    dblVolFactor = (-Math.Cos(dblAngle * dblRefSinx) + 1)
                    dblRefSinx += dblStep
                    shtSamplesDest(intItem) = (shtSamplesDest(intItem) \ 2) * dblVolFactor
                Next intItem
                ' The final left sample is not reached by the loop and is set to zero here
                ' instead.
                intItem = UBound(shtSamplesDest) - 1
                shtSamplesDest(intItem) = 0 '--- forced zero-crossing
                shtSamplesDest(intItem - 2) = shtSamplesDest(intItem - 2) / 3 '--- 3rd-last sample should be reduced to a third to reduce harshness

            Case udtLxR.b_BothSides
                ' Both channels of a frame share one factor, so the stereo balance is kept through
                ' the fade.
                For intItem = intIndexFrom To intIndexTo - 1 Step 2
                    dblVolFactor = (-Math.Cos(dblAngle * dblRefSinx) + 1)
                    dblRefSinx += dblStep
                    shtSamplesDest(intItem) = (shtSamplesDest(intItem) \ 2) * dblVolFactor
                    shtSamplesDest(intItem + 1) = (shtSamplesDest(intItem + 1) \ 2) * dblVolFactor
                Next intItem
                intItem = UBound(shtSamplesDest)
                shtSamplesDest(intItem) = 0 '--- force zero-crossing
                shtSamplesDest(intItem - 1) = 0 '--- force zero-crossing
                shtSamplesDest(intItem - 2) = shtSamplesDest(intItem - 2) / 3 '--- 3rd-last sample should be reduced to a third
                shtSamplesDest(intItem - 3) = shtSamplesDest(intItem - 3) / 3 '--- 4th-last sample should be reduced to a third

            Case udtLxR.c_RightOnly
                ' Starting one past intIndexFrom and running to intIndexTo lands the loop on the
                ' odd (right) indices of the same frames.
                For intItem = intIndexFrom + 1 To intIndexTo Step 2
                    dblVolFactor = (-Math.Cos(dblAngle * dblRefSinx) + 1)
                    dblRefSinx += dblStep
                    shtSamplesDest(intItem) = (shtSamplesDest(intItem) \ 2) * dblVolFactor
                Next intItem
                intItem = UBound(shtSamplesDest)
                shtSamplesDest(intItem) = 0 '--- forced zero-crossing
                shtSamplesDest(intItem - 2) = shtSamplesDest(intItem - 2) / 3 '--- 3rd-last sample should be reduced to a third

            ' An undefined selector value returns the one-element failure array.
            Case Else
                GoTo ErrorHandler
        End Select
        fnFadeOut = shtSamplesDest

        Exit Function
' A one-element array holding 0 marks failure, including index errors on very short inputs.
ErrorHandler:
        On Error Resume Next
        ReDim shtSamplesDest(0)
        fnFadeOut = shtSamplesDest
    End Function

    ''' <summary>
    ''' Weights two equal-length buffers and sums them. intIndexFromA, intIndexFromB and intItems
    ''' are not read by the body.
    ''' </summary>
    Public Function fnMixSamples(ByRef srcSamplesA() As Short, ByRef srcSamplesB() As Short, Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, Optional ByVal dblPercentA As Double = 1, Optional ByVal dblPercentB As Double = 1, Optional ByVal intIndexFromA As Integer = 0, Optional ByVal intIndexFromB As Integer = 0, Optional ByVal intItems As Integer = 0) As Short()
        On Error GoTo ErrorHandler
        Dim shtSamplesDest() As Short
        Dim intItem As Integer
        Dim intSampleFramesA As Integer
        Dim intSampleFramesB As Integer

        ' Only buffers with the same frame count are mixed; any other pair drops to the
        ' ErrorHandler label after the If block.
        intSampleFramesA = (UBound(srcSamplesA) + 1) \ 2
        intSampleFramesB = (UBound(srcSamplesB) + 1) \ 2
        If intSampleFramesA = intSampleFramesB Then
            ' Clipping each weight to 1 and halving it keeps the sum in range, e.g. 32767·0.5 +
            ' 32767·0.5 = 32767.
            If dblPercentA > 1 Then dblPercentA = 1
            If dblPercentB > 1 Then dblPercentB = 1
            dblPercentA /= 2
            dblPercentB /= 2
            ' After halving, a weight below 0.00003 counts as silent. The other buffer is then
            ' copied unscaled when its halved weight exceeds 0.00006; otherwise the result is all
            ' zeros.
            If dblPercentA < 0.00003 Then
                If dblPercentB > 0.00006 Then
                    ReDim shtSamplesDest(UBound(srcSamplesB))
                    Buffer.BlockCopy(srcSamplesB, 0, shtSamplesDest, 0, Buffer.ByteLength(srcSamplesB))
                    ' Left-only zeros the odd (right) indices; any other non-both value zeros the
                    ' even (left) ones.
                    If uChannels <> udtLxR.b_BothSides Then
                        If uChannels = udtLxR.a_LeftOnly Then
                            For intItem = 1 To UBound(shtSamplesDest) Step 2
                                shtSamplesDest(intItem) = 0
                            Next intItem
                        Else
                            For intItem = 0 To UBound(shtSamplesDest) - 1 Step 2
                                shtSamplesDest(intItem) = 0
                            Next intItem
                        End If
                    End If
                Else
                    ReDim shtSamplesDest(UBound(srcSamplesA))
                End If
                fnMixSamples = shtSamplesDest
                Exit Function
            ElseIf dblPercentB < 0.00003 Then
                If dblPercentA > 0.00006 Then
                    ReDim shtSamplesDest(UBound(srcSamplesB))
                    Buffer.BlockCopy(srcSamplesA, 0, shtSamplesDest, 0, Buffer.ByteLength(srcSamplesA))
                    If uChannels <> udtLxR.b_BothSides Then
                        If uChannels = udtLxR.a_LeftOnly Then
                            For intItem = 1 To UBound(shtSamplesDest) Step 2
                                shtSamplesDest(intItem) = 0
                            Next intItem
                        Else
                            For intItem = 0 To UBound(shtSamplesDest) - 1 Step 2
                                shtSamplesDest(intItem) = 0
                            Next intItem
                        End If
                    End If
                Else
                    ReDim shtSamplesDest(UBound(srcSamplesB))
                End If
                fnMixSamples = shtSamplesDest
                Exit Function
            Else
                Dim shtMixALookup() As Short
                Dim shtMixBLookup() As Short
                Dim booUsingLookups As Boolean

                ReDim shtMixALookup(0)
                ReDim shtMixBLookup(0)
                booUsingLookups = False
                ' Above 196605 frames, two 65536-entry tables indexed by sample + 32768 replace
                ' per-sample floating multiplies with two lookups and an add.
                If intSampleFramesA > 3 * 65536 - 3 Then
                    ReDim shtMixALookup(65536 - 1)
                    ReDim shtMixBLookup(65536 - 1)
                    ' Entry v + 32768 holds v·weight for v ≥ 0; a negative value -(k+1) maps to
                    ' the negated entry for k, so sample -1 maps to 0.
                    For intItem = 0 To 32767
                        shtMixALookup(intItem + 32768) = intItem * dblPercentA
                        shtMixBLookup(intItem + 32768) = intItem * dblPercentB
                        shtMixALookup(32767 - intItem) = -shtMixALookup(intItem + 32768)
                        shtMixBLookup(32767 - intItem) = -shtMixBLookup(intItem + 32768)
                    Next intItem
                    booUsingLookups = True
                End If

                ' The fresh array starts at zero, so in single-channel modes the unselected
                ' channel comes out silent.
                ReDim shtSamplesDest(UBound(srcSamplesA))
                Select Case uChannels
                    Case udtLxR.a_LeftOnly
                        If booUsingLookups Then
                            For intItem = 0 To UBound(srcSamplesA) - 1 Step 2
                                shtSamplesDest(intItem) = shtMixALookup(srcSamplesA(intItem) + 32768) + shtMixBLookup(srcSamplesB(intItem) + 32768)
                            Next intItem
                        Else
                            For intItem = 0 To UBound(srcSamplesA) - 1 Step 2
                                shtSamplesDest(intItem) = srcSamplesA(intItem) * dblPercentA + srcSamplesB(intItem) * dblPercentB
                            Next intItem
                        End If
                    Case udtLxR.b_BothSides
                        If booUsingLookups Then
                            For intItem = 0 To UBound(srcSamplesA)
                                shtSamplesDest(intItem) = shtMixALookup(srcSamplesA(intItem) + 32768) + shtMixBLookup(srcSamplesB(intItem) + 32768)
                                shtSamplesDest(intItem) = shtSamplesDest(intItem)
                            Next intItem
                        Else
                            For intItem = 0 To UBound(srcSamplesA)
                                shtSamplesDest(intItem) = srcSamplesA(intItem) * dblPercentA + srcSamplesB(intItem) * dblPercentB
                            Next intItem
                        End If
                    Case udtLxR.c_RightOnly
                        If booUsingLookups Then
                            For intItem = 1 To UBound(srcSamplesA) Step 2
                                shtSamplesDest(intItem) = shtMixALookup(srcSamplesA(intItem) + 32768) + shtMixBLookup(srcSamplesB(intItem) + 32768)
                            Next intItem
                        Else
                            For intItem = 1 To UBound(srcSamplesA) Step 2
                                shtSamplesDest(intItem) = srcSamplesA(intItem) * dblPercentA + srcSamplesB(intItem) * dblPercentB
                            Next intItem
                        End If
                    Case Else
                        GoTo ErrorHandler
                End Select
                fnMixSamples = shtSamplesDest
                Exit Function
            End If
        End If

' Also reached when the frame counts differ.
ErrorHandler:
        On Error Resume Next
        ReDim shtSamplesDest(0)
        fnMixSamples = shtSamplesDest
    End Function

    ''' <summary>
    ''' Replaces each frame by the mean of its two channels and writes that mean to both sides; on
    ''' failure it returns the one-element zero array.
    ''' </summary>
    Public Function fnMixdown(ByRef srcSamples() As Short) As Short()
        On Error GoTo ErrorHandler
        Dim intItem As Integer
        Dim shtSamplesDest() As Short

        ReDim shtSamplesDest(UBound(srcSamples))
        Buffer.BlockCopy(srcSamples, 0, shtSamplesDest, 0, Buffer.ByteLength(srcSamples))
        For intItem = 0 To UBound(shtSamplesDest) - 1 Step 2
            ' Halving each side before adding avoids Short overflow. VB's \ truncates toward zero,
            ' so left 101 and right -3 give 50 + (-1) = 49.
            shtSamplesDest(intItem) = shtSamplesDest(intItem) \ 2 + shtSamplesDest(intItem + 1) \ 2
            shtSamplesDest(intItem + 1) = shtSamplesDest(intItem)
        Next intItem

        fnMixdown = shtSamplesDest
        Exit Function

ErrorHandler:
        On Error Resume Next
        ReDim shtSamplesDest(0)
        fnMixdown = shtSamplesDest
    End Function

    ''' <summary>
    ''' fnCrossingsPeakwise builds on this result. Each returned entry spans one upward crossing up
    ''' to the frame before the next upward crossing in the chosen channel.
    ''' </summary>
    Private Function fnCrossingsWavewise(ByRef srcSamples() As Short, Optional ByVal uSelectedSide As udtChannelSelect = udtChannelSelect.a_Only_Channel_Left) As udtCrossingXY()
        '*************************************************************************************
        '--- Divides input wave into crossing points (sections of wave moving positive then negative AND vice versa)
        '    output is a UDT crossing point array
        '*************************************************************************************

        On Error GoTo ErrorHandler
        Dim intCrossingsPossible As Integer
        Dim intIndexFrom As Integer
        Dim intIndexTo As Integer
        Dim intCrossIndex As Integer

        Dim intItem As Integer
        Dim udtCrossXY() As udtCrossingXY
        Dim dblSampleNegative As Double
        Dim dblSamplePositive As Double
        Dim dblValuePiVolFactor As Double
        Dim udtCrossings() As udtCrossingXY

        ' Frames + 1 slots is an upper bound on the number of crossings.
        ReDim udtCrossXY((UBound(srcSamples) + 1) \ 2)

        Select Case uSelectedSide
            Case udtChannelSelect.a_Only_Channel_Left
                intIndexFrom = 0
                intIndexTo = UBound(srcSamples) - 1
            Case udtChannelSelect.b_Only_Channel_Right
                intIndexFrom = 1
                intIndexTo = UBound(srcSamples)
            Case Else
                GoTo ErrorHandler
        End Select
        ' Rejects inputs too short to hold one frame on each side of a test point.
        If intIndexFrom >= intIndexTo Then GoTo ErrorHandler 'escape this function

        ' An upward crossing is a previous same-channel sample below zero, the current one at or
        ' above zero, and the next one above zero. If none is found, a_Index_From is left at the
        ' last tested index, which the check below rejects.
        For intItem = intIndexFrom + 2 To intIndexTo - 2 Step 2
            udtCrossXY(0).a_Index_From = intItem
            If srcSamples(intItem - 2) < 0 Then
                If srcSamples(intItem) >= 0 Then
                    If srcSamples(intItem + 2) > 0 Then Exit For '--- Look for very first cycle and binds to it
                End If
            End If
        Next intItem
        If udtCrossXY(0).a_Index_From + 2 >= intIndexTo - 2 Then GoTo ErrorHandler 'escape this function

        intCrossingsPossible = 0 'transition samples will start here
        ' Each later upward crossing fills slots 1 to n in order.
        For intItem = udtCrossXY(0).a_Index_From + 2 To intIndexTo - 2 Step 2
            If srcSamples(intItem - 2) < 0 Then
                If srcSamples(intItem) >= 0 Then
                    If srcSamples(intItem + 2) > 0 Then
                        intCrossingsPossible += 1
                        udtCrossXY(intCrossingsPossible).a_Index_From = intItem
                    End If
                End If
            End If
        Next intItem

        If intCrossingsPossible < 1 Then GoTo ErrorHandler 'escape this function
        ReDim Preserve udtCrossXY(intCrossingsPossible)
        ' Each cycle ends two elements (one frame) before the next crossing. The last slot has no
        ' successor and is dropped, e.g. crossings at 2, 10 and 18 give cycles 2..8 and 10..16.
        For intItem = 0 To UBound(udtCrossXY) - 1
            udtCrossXY(intItem).b_Index_To = udtCrossXY(intItem + 1).a_Index_From - 2
        Next intItem
        ReDim Preserve udtCrossXY(intCrossingsPossible - 1)

        ReDim udtCrossings(UBound(udtCrossXY))
        intCrossIndex = -1
        ' Both extremes start at 0, so a sample can raise the max or lower the min but never both,
        ' which is why the min test sits in the Else.
        For intCrossingsPossible = 0 To UBound(udtCrossXY)
            udtCrossXY(intCrossingsPossible).c_Amplitude = 0
            udtCrossXY(intCrossingsPossible).d_Amp_Max = 0
            udtCrossXY(intCrossingsPossible).e_Amp_Min = 0
            For intItem = udtCrossXY(intCrossingsPossible).a_Index_From To udtCrossXY(intCrossingsPossible).b_Index_To Step 2
                If srcSamples(intItem) > udtCrossXY(intCrossingsPossible).d_Amp_Max Then
                    udtCrossXY(intCrossingsPossible).d_Amp_Max = srcSamples(intItem)
                Else
                    If srcSamples(intItem) < udtCrossXY(intCrossingsPossible).e_Amp_Min Then
                        udtCrossXY(intCrossingsPossible).e_Amp_Min = srcSamples(intItem)
                    End If
                End If
            Next intItem
            ' Each extreme is scaled against its own full-scale side; for example a max of 16384
            ' gives about 0.5, and the larger of the two scaled values is the cycle amplitude.
            dblSamplePositive = udtCrossXY(intCrossingsPossible).d_Amp_Max / Int16.MaxValue
            dblSampleNegative = udtCrossXY(intCrossingsPossible).e_Amp_Min / Int16.MinValue
            dblValuePiVolFactor = dblSamplePositive
            If dblSampleNegative > dblValuePiVolFactor Then dblValuePiVolFactor = dblSampleNegative
            If dblValuePiVolFactor > 0 Then
                'cannot allow cycles from zero as it creates false RMS, which kills attempts to handle fades because the start and end level of fades become inaccurate
                udtCrossXY(intCrossingsPossible).c_Amplitude = dblValuePiVolFactor

                intCrossIndex += 1
                udtCrossings(intCrossIndex).a_Index_From = udtCrossXY(intCrossingsPossible).a_Index_From
                udtCrossings(intCrossIndex).b_Index_To = udtCrossXY(intCrossingsPossible).b_Index_To
                udtCrossings(intCrossIndex).c_Amplitude = udtCrossXY(intCrossingsPossible).c_Amplitude
                udtCrossings(intCrossIndex).d_Amp_Max = udtCrossXY(intCrossingsPossible).d_Amp_Max
                udtCrossings(intCrossIndex).e_Amp_Min = udtCrossXY(intCrossingsPossible).e_Amp_Min
            End If
        Next intCrossingsPossible
        ' At least two non-silent cycles are needed; a single one falls through to the
        ' whole-buffer fallback.
        If intCrossIndex > 0 Then
            ReDim Preserve udtCrossings(intCrossIndex)
            fnCrossingsWavewise = udtCrossings
            Exit Function
        End If

' The fallback entry spans index 0 to the end with zero amplitude, which callers can detect.
ErrorHandler:
        On Error Resume Next
        ReDim udtCrossings(0)
        udtCrossings(0).a_Index_From = 0
        udtCrossings(0).b_Index_To = UBound(srcSamples)
        udtCrossings(0).c_Amplitude = 0
        udtCrossings(0).d_Amp_Max = 0
        udtCrossings(0).e_Amp_Min = 0
        fnCrossingsWavewise = udtCrossings
    End Function

    ''' <summary>
    ''' Splits each wave cycle into a positive half at an even slot and a negative half at the
    ''' following odd slot, so n cycles give 2n entries.
    ''' </summary>
    Private Function fnCrossingsPeakwise(ByRef srcSamples() As Short, Optional ByVal uSelectedSide As udtChannelSelect = udtChannelSelect.a_Only_Channel_Left) As udtCrossingXY()
        On Error GoTo ErrorHandler
        Dim udtSourceCrossXY() As udtCrossingXY
        Dim udtTempCrossXY() As udtCrossingXY

        Dim intIndex As Integer
        Dim intLastIndex As Integer
        Dim intItem As Integer

        Select Case uSelectedSide
            Case udtChannelSelect.a_Only_Channel_Left
            Case udtChannelSelect.b_Only_Channel_Right
            Case Else
                GoTo ErrorHandler
        End Select

        udtSourceCrossXY = fnCrossingsWavewise(srcSamples, uSelectedSide)
        ' A single-entry result is the wavewise fallback, so it is passed on as this function's
        ' own fallback.
        If UBound(udtSourceCrossXY) = 0 Then GoTo ErrorHandler 'escape this function

        ' The odd slot is first given the cycle end; the backward scan below then moves its start.
        ReDim udtTempCrossXY((UBound(udtSourceCrossXY) + 1) * 2 - 1)
        intIndex = -2
        For intLastIndex = 0 To UBound(udtSourceCrossXY)
            intIndex += 2
            intItem = intIndex + 1
            udtTempCrossXY(intIndex).a_Index_From = udtSourceCrossXY(intLastIndex).a_Index_From
            udtTempCrossXY(intItem).b_Index_To = udtSourceCrossXY(intLastIndex).b_Index_To

            Dim i As Integer
            Dim shtMaxPos As Short
            Dim shtMaxNeg As Short
            Dim dblPeakPos As Double
            Dim dblPeakNeg As Double

            shtMaxPos = 0
            shtMaxNeg = 0
            dblPeakPos = 0
            dblPeakNeg = 0
            ' Scans forward from the cycle start while samples are non-negative, tracking the
            ' positive run's end and its max; the first negative sample fixes the amplitude.
            For i = udtTempCrossXY(intIndex).a_Index_From To udtTempCrossXY(intItem).b_Index_To Step 2
                If srcSamples(i) >= 0 Then
                    udtTempCrossXY(intIndex).b_Index_To = i
                    If srcSamples(udtTempCrossXY(intIndex).b_Index_To) > shtMaxPos Then shtMaxPos = srcSamples(udtTempCrossXY(intIndex).b_Index_To)
                Else
                    dblPeakPos = shtMaxPos / Int16.MaxValue
                    udtTempCrossXY(intIndex).c_Amplitude = dblPeakPos
                    udtTempCrossXY(intIndex).d_Amp_Max = shtMaxPos
                    udtTempCrossXY(intIndex).e_Amp_Min = 0
                    Exit For
                End If
            Next i

            ' Scans backward from the cycle end while samples are negative, moving the start back
            ' and tracking the min; samples between the two runs belong to neither half.
            For i = udtTempCrossXY(intItem).b_Index_To To udtTempCrossXY(intIndex).a_Index_From Step -2
                If srcSamples(i) < 0 Then
                    udtTempCrossXY(intItem).a_Index_From = i
                    If srcSamples(udtTempCrossXY(intItem).a_Index_From) < shtMaxNeg Then shtMaxNeg = srcSamples(udtTempCrossXY(intItem).a_Index_From)
                Else
                    dblPeakNeg = shtMaxNeg / Int16.MinValue
                    udtTempCrossXY(intItem).c_Amplitude = dblPeakNeg
                    udtTempCrossXY(intItem).d_Amp_Max = 0
                    udtTempCrossXY(intItem).e_Amp_Min = shtMaxNeg
                    Exit For
                End If
            Next i

        Next intLastIndex

        ' After the loop intItem is the last odd slot (2n - 1), so the Preserve keeps every slot.
        If intItem > 0 Then
            ReDim Preserve udtTempCrossXY(intItem)
            fnCrossingsPeakwise = udtTempCrossXY
            Exit Function
        End If

ErrorHandler:
        On Error Resume Next
        ReDim udtTempCrossXY(0)
        udtTempCrossXY(0).a_Index_From = 0
        udtTempCrossXY(0).b_Index_To = UBound(srcSamples)
        udtTempCrossXY(0).c_Amplitude = 0
        udtTempCrossXY(0).d_Amp_Max = 0
        udtTempCrossXY(0).e_Amp_Min = 0
        fnCrossingsPeakwise = udtTempCrossXY
    End Function

    ''' <summary>
    ''' Uses exactly 6 dB per halving rather than 20·log10. For example 0.1 gives about -19.93 dB, 1
    ''' gives 0, and zero or negative input gives the -96 floor.
    ''' </summary>
    Public Function fnMathPcentToDb(ByVal dblPercent As Double) As Double
        '*************************************************************************************
        '--- Accepts a percentage value to convert to decibels in relationship to an assumed percentage value of 100% (a.k.a. "1")
        '*************************************************************************************

        On Error GoTo ErrorHandler
        If dblPercent > 0 Then
            'want answers where 0.5=-6(dB), 0.25=-12(dB), 1/8=-18(dB), etc.
            fnMathPcentToDb = -6 * (Math.Log(dblPercent) / Math.Log(1 / 2))
            Exit Function
        End If

ErrorHandler:
        On Error Resume Next
        fnMathPcentToDb = -96
    End Function

    ''' <summary>
    ''' Inverse of fnMathPcentToDb: +6 dB gives 2.0, and -96 or lower gives 0, which matches that
    ''' function's floor.
    ''' </summary>
    Public Function fnMathDbToPcent(ByVal dblDecibels As Double) As Double
        '*************************************************************************************
        '--- Accepts a decibel value to convert to a percentage in relationship to an assumed percentage value of 100% (a.k.a. "1")
        '*************************************************************************************
        On Error GoTo ErrorHandler

        If dblDecibels > -96 Then
            'want answers where -6(dB)=50%, -12(dB)=25%, -18(db)=12.5%
            fnMathDbToPcent = (1 / 2) ^ (dblDecibels / -6)
            Exit Function
        End If

ErrorHandler:
        On Error Resume Next
        fnMathDbToPcent = 0
    End Function

    ''' <summary>
    ''' Returns the gain that would lift the given RMS fraction to MaxSensibleRmsDb in linear terms,
    ''' capped at 16. It can fall below 1 when the current RMS is already higher, and a non-positive
    ''' input returns 1.
    ''' </summary>
    Public Function fnSensibleMaxFactor(ByVal dblCurrentPcentRMS As Double) As Double
        On Error GoTo ErrorHandler
        If dblCurrentPcentRMS <= 0 Then GoTo ErrorHandler 'escape this function

        Dim dblMaxNowDb As Double
        Dim dblMaxNowPcent As Double
        Dim byaMaxFactor As Double
        Dim dblTestFactor As Double

        dblMaxNowDb = MaxSensibleRmsDb
        dblMaxNowPcent = fnMathDbToPcent(dblMaxNowDb)
        byaMaxFactor = 16
        dblTestFactor = dblMaxNowPcent / dblCurrentPcentRMS
        If dblTestFactor > byaMaxFactor Then dblTestFactor = byaMaxFactor
        fnSensibleMaxFactor = dblTestFactor '--- returns at most 16
        Exit Function

ErrorHandler:
        On Error Resume Next
        fnSensibleMaxFactor = 1
    End Function

    ''' <summary>
    ''' The reciprocal of fnSensibleMaxFactor, e.g. a factor of 5 gives 0.2. It exceeds 1 when that
    ''' factor is below 1.
    ''' </summary>
    Public Function fnSensibleMinCeiling(ByVal dblCurrentPcentRMS As Double) As Double
        On Error GoTo ErrorHandler
        If dblCurrentPcentRMS <= 0 Then GoTo ErrorHandler 'escape this function

        Dim dblTestFactor As Double

        dblTestFactor = fnSensibleMaxFactor(dblCurrentPcentRMS)
        If dblTestFactor <= 0 Then GoTo ErrorHandler
        fnSensibleMinCeiling = 1 / dblTestFactor '--- returns at least 1/16
        Exit Function

ErrorHandler:
        On Error Resume Next
        fnSensibleMinCeiling = 1 '--- unity (to not affect volume when fail)
    End Function

    ''' <summary>
    ''' Pushes the samples inside each detected peak to full scale, blends the result with the dry
    ''' signal by dblStrength, and can optionally cross-feed the channels. Each channel is then
    ''' scaled back to its original RMS.
    ''' </summary>
    Public Function fnPseudoEffect(ByRef srcSamples() As Short, ByVal intSampleRate As Integer, Optional ByVal dblStrength As Double = 1 / 2, Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, Optional ByVal booWiden As Boolean = False) As Short()
        On Error GoTo ErrorHandler
        Dim dblFactorLeft As Double
        Dim dblFactorRight As Double
        Dim dblDryMix As Double
        Dim dblRmsNewLeft As Double
        Dim dblRmsLeft As Double
        Dim dblRmsNewRight As Double
        Dim dblRmsRight As Double
        Dim shtSamplesVol() As Short
        Dim shtSamplesDest() As Short
        Dim intItem As Integer
        Dim udtPeaksLeft() As udtPeak
        Dim udtPeaksNewLeft() As udtPeak
        Dim udtPeaksRight() As udtPeak
        Dim udtPeaksNewRight() As udtPeak
        Dim intHalfLength As Integer
        Dim intPeak As Integer
        Dim shtLeft As Short
        Dim shtRight As Short
        Dim shtCrossLeft As Short
        Dim shtCrossRight As Short

        ' Element 0's f_yRms is taken as each channel's RMS before any change.
        udtPeaksLeft = fnPeakScan(srcSamples, intSampleRate, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)
        udtPeaksRight = fnPeakScan(srcSamples, intSampleRate, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)
        dblRmsLeft = udtPeaksLeft(0).f_yRms
        dblRmsRight = udtPeaksRight(0).f_yRms
        ' A silent or unmeasurable channel on either side returns an unchanged copy.
        If dblRmsLeft <= 0 Or dblRmsRight <= 0 Then
            ReDim shtSamplesDest(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, shtSamplesDest, 0, Buffer.ByteLength(srcSamples))
            Return shtSamplesDest
        End If

        dblRmsNewLeft = 0
        dblRmsNewRight = 0
        intHalfLength = 0
        ReDim shtSamplesDest(UBound(srcSamples))
        Buffer.BlockCopy(srcSamples, 0, shtSamplesDest, 0, Buffer.ByteLength(srcSamples)) 'make a copy to modify
        ' A dblStrength outside the range (0, 1] skips all processing and returns the unchanged
        ' copy.
        If dblStrength > 0 Then
            If dblStrength <= 1 Then
                dblDryMix = 1 - dblStrength

                If uChannels = udtLxR.a_LeftOnly Or uChannels = udtLxR.b_BothSides Then
                    For intPeak = 0 To UBound(udtPeaksLeft)
                        ' Peaks spanning fewer than two elements are left as they are.
                        intHalfLength = (udtPeaksLeft(intPeak).b_xTo - udtPeaksLeft(intPeak).a_xFrom) \ 2
                        If intHalfLength > 0 Then
                            For intItem = udtPeaksLeft(intPeak).a_xFrom To udtPeaksLeft(intPeak).b_xTo Step 2
                                ' A zero sample counts as not positive and goes to -32768.
                                If srcSamples(intItem) > 0 Then
                                    shtSamplesDest(intItem) = 32767
                                Else
                                    shtSamplesDest(intItem) = -32768
                                End If
                            Next intItem
                        End If
                    Next intPeak
                    ' Outside the peaks the output still equals the source, so the blend returns
                    ' the source there. Inside, strength 0.5 on a source of 1000 gives 32767·0.5 +
                    ' 1000·0.5, which rounds to 16884.
                    For intItem = 0 To UBound(shtSamplesDest) - 1 Step 2
                        shtSamplesDest(intItem) = shtSamplesDest(intItem) * dblStrength + srcSamples(intItem) * dblDryMix
                    Next intItem
                End If

                If uChannels = udtLxR.b_BothSides Or uChannels = udtLxR.c_RightOnly Then
                    For intPeak = 0 To UBound(udtPeaksRight)
                        intHalfLength = (udtPeaksRight(intPeak).b_xTo - udtPeaksRight(intPeak).a_xFrom) \ 2
                        If intHalfLength > 0 Then
                            For intItem = udtPeaksRight(intPeak).a_xFrom To udtPeaksRight(intPeak).b_xTo Step 2
                                If srcSamples(intItem) > 0 Then
                                    shtSamplesDest(intItem) = 32767
                                Else
                                    shtSamplesDest(intItem) = -32768
                                End If
                            Next intItem
                        End If
                    Next intPeak
                    For intItem = 1 To UBound(shtSamplesDest) Step 2
                        shtSamplesDest(intItem) = shtSamplesDest(intItem) * dblStrength + srcSamples(intItem) * dblDryMix
                    Next intItem
                End If

                ' Each side is halved and then loses a third of the other halved side; for example
                ' L = R = 600 gives 300 - 100 = 200 on both.
                If booWiden Then
                    For intItem = 0 To UBound(shtSamplesDest) - 1 Step 2
                        shtLeft = shtSamplesDest(intItem) \ 2
                        shtRight = shtSamplesDest(intItem + 1) \ 2
                        shtCrossLeft = 0 - shtRight \ 3
                        shtCrossRight = 0 - shtLeft \ 3
                        shtSamplesDest(intItem) = shtLeft + shtCrossLeft
                        shtSamplesDest(intItem + 1) = shtRight + shtCrossRight
                    Next intItem
                End If

                ' Rescans the processed left channel and scales it by old RMS / new RMS, copying
                ' back only even indices so the right channel is untouched.
                udtPeaksNewLeft = fnPeakScan(shtSamplesDest, intSampleRate, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)
                dblRmsNewLeft = udtPeaksNewLeft(0).f_yRms
                dblFactorLeft = 1
                If dblRmsNewLeft > 0 Then
                    dblFactorLeft = dblRmsLeft / dblRmsNewLeft
                    If dblFactorLeft <> 1 Then
                        shtSamplesVol = fnVolumeChangeModified(shtSamplesDest, dblFactorLeft, True, False, False, intSampleRate, udtLxR.a_LeftOnly)
                        For intItem = 0 To UBound(shtSamplesDest) - 1 Step 2
                            shtSamplesDest(intItem) = shtSamplesVol(intItem)
                        Next intItem
                    End If
                End If

                ' The right channel is measured on the buffer that already holds the rescaled left
                ' side, and only odd indices are copied back.
                udtPeaksNewRight = fnPeakScan(shtSamplesDest, intSampleRate, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)
                dblRmsNewRight = udtPeaksNewRight(0).f_yRms
                dblFactorRight = 1
                If dblRmsNewRight > 0 Then
                    dblFactorRight = dblRmsRight / dblRmsNewRight
                    If dblFactorRight <> 1 Then
                        shtSamplesVol = fnVolumeChangeModified(shtSamplesDest, dblFactorRight, True, False, False, intSampleRate, udtLxR.c_RightOnly)
                        For intItem = 1 To UBound(shtSamplesDest) Step 2
                            shtSamplesDest(intItem) = shtSamplesVol(intItem)
                        Next intItem
                    End If
                End If
            End If
        End If
        fnPseudoEffect = shtSamplesDest
        Exit Function

' Any runtime error returns the one-element zero array.
ErrorHandler:
        On Error Resume Next
        ReDim shtSamplesDest(0)
        fnPseudoEffect = shtSamplesDest
    End Function
End Module
