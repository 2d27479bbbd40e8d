' Four stereo effects on interleaved 16-bit sample arrays: channel smoothing, dither, peak
' restoration and a cross-channel delay reverb. Left samples sit at even indices and right samples
' at odd ones, which is why every channel loop steps by 2 from 0 or 1. Each function copies the
' input into a new array, processes that copy, and returns it unchanged when the strength or level
' argument is outside (0, 1] or the measured level is zero. Smoothing, peak restoration and reverb
' measure each channel's level before and after processing and rescale the processed channel back
' to its original level. With Option Strict Off, the Double blends are narrowed back to Short
' implicitly.
Option Strict Off
Option Explicit On

Partial Module modWaveEffects7

    ''' <summary>
    ''' Smooths one or both channels by averaging each sample with its same-channel neighbours over
    ''' several sweeps. It then blends the smoothed signal with the source and rescales the result
    ''' so the channel's RMS percent from fnRmsScan matches the value measured before smoothing.
    ''' </summary>
    Public Function fnSmoothLegacy( _
        ByRef srcSamples() As Short, _
        Optional ByVal dblStrength As Double = 0.5, _
        Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, _
        Optional ByVal intSampleRate As Integer = 44100) As Short()

        On Error GoTo ErrorHandler

        'channel smoother, 2005

        Dim uResults() As Short
        ' ReDim to the same upper bound, followed by a whole-array byte copy, gives an independent
        ' copy of the input. A Nothing input fails in UBound and goes to the error handler.
        ReDim uResults(UBound(srcSamples))
        Buffer.BlockCopy(srcSamples, 0, uResults, 0, Buffer.ByteLength(srcSamples))

        ' Strength outside (0, 1] is a no-op that returns the unchanged copy.
        If dblStrength <= 0 Then
            fnSmoothLegacy = uResults
            Exit Function
        End If

        If dblStrength > 1 Then
            fnSmoothLegacy = uResults
            Exit Function
        End If

        ' Smoothed weight is capped at two thirds. With the default 0.5 it becomes 0.3333, the
        ' source weight dblMix2 becomes 0.6667, and the pass count is 5 + Round(1.667) = 7.
        dblStrength = 0.6666666666666666 * dblStrength

        Dim dblMix2 As Double
        dblMix2 = (1 - dblStrength)

        Dim intBaseMultiplier As Integer
        intBaseMultiplier = 5 + CInt(Math.Round(dblStrength * 5, 0))

        Dim dblLeftRmsA As Double
        Dim dblLeftRmsB As Double
        Dim dblRatio As Double
        Dim dblRightRmsA As Double
        Dim dblRightRmsB As Double

        Dim i As Integer
        Dim x As Integer

        Dim uDbPercent As udtDbPercent

        Select Case uChannels

            Case udtLxR.a_LeftOnly

                ' A silent channel (RMS percent 0) is left alone, which also avoids dividing by
                ' zero in the later level ratio.
                uDbPercent = fnRmsScan(uResults, udtLxR.a_LeftOnly, False, 0.0#)
                dblLeftRmsA = uDbPercent.a_Percent
                If dblLeftRmsA > 0 Then

                    ' Each pass sweeps forward and then backward, in place, so updated values feed
                    ' the next average. The first and last left samples are never rewritten.
                    ' Halving each neighbour before adding keeps the sum inside Short range: 32767
                    ' \ 2 + 32767 \ 2 = 32766.
                    For i = 1 To intBaseMultiplier
                        For x = 2 To UBound(uResults) - 3 Step 2
                            uResults(x) = (uResults(x - 2) \ 2) + (uResults(x + 2) \ 2)
                        Next x
                        For x = UBound(uResults) - 3 To 2 Step -2
                            uResults(x) = (uResults(x - 2) \ 2) + (uResults(x + 2) \ 2)
                        Next x
                    Next i

                    ' Blends against srcSamples rather than the previous result, so the untouched
                    ' source always contributes at least one third.
                    For x = 0 To UBound(uResults) - 1 Step 2
                        uResults(x) = (uResults(x) * dblStrength) + (srcSamples(x) * dblMix2)
                    Next x

                    uDbPercent = fnRmsScan(uResults, udtLxR.a_LeftOnly, False, 0.0#)
                    dblLeftRmsB = uDbPercent.a_Percent
                    dblRatio = 1
                    If dblLeftRmsB > 0 Then
                        ' Ratio of the original level to the smoothed level. For example, 0.20
                        ' before and 0.16 after gives 1.25, which fnProcessDynamics applies to the
                        ' left channel.
                        dblRatio = dblLeftRmsA / dblLeftRmsB
                        If dblRatio <> 1 Then
                            Dim uDynFactor As udtFactor
                            uDynFactor.a_Channels = udtLxR.a_LeftOnly
                            uDynFactor.c_Factor.a_Percent = dblRatio
                            Dim uTmp() As Short
                            uTmp = fnProcessDynamics(uResults, uDynFactor, intSampleRate)
                            ' Only the left indices are copied back from the dynamics output, so
                            ' the right channel keeps whatever this function has already done to
                            ' it.
                            For x = 0 To UBound(uResults) - 1 Step 2
                                uResults(x) = uTmp(x)
                            Next x
                        End If
                    End If

                End If

            Case udtLxR.b_BothSides

                uDbPercent = fnRmsScan(uResults, udtLxR.a_LeftOnly, False, 0.0#)
                dblLeftRmsA = uDbPercent.a_Percent
                If dblLeftRmsA > 0 Then

                    For i = 1 To intBaseMultiplier
                        For x = 2 To UBound(uResults) - 3 Step 2
                            uResults(x) = (uResults(x - 2) \ 2) + (uResults(x + 2) \ 2)
                        Next x
                        For x = UBound(uResults) - 3 To 2 Step -2
                            uResults(x) = (uResults(x - 2) \ 2) + (uResults(x + 2) \ 2)
                        Next x
                    Next i

                    For x = 0 To UBound(uResults) - 1 Step 2
                        uResults(x) = (uResults(x) * dblStrength) + (srcSamples(x) * dblMix2)
                    Next x

                    uDbPercent = fnRmsScan(uResults, udtLxR.a_LeftOnly, False, 0.0#)
                    dblLeftRmsB = uDbPercent.a_Percent
                    dblRatio = 1
                    If dblLeftRmsB > 0 Then
                        dblRatio = dblLeftRmsA / dblLeftRmsB
                        If dblRatio <> 1 Then
                            Dim uDynFactor As udtFactor
                            uDynFactor.a_Channels = udtLxR.a_LeftOnly
                            uDynFactor.c_Factor.a_Percent = dblRatio
                            Dim uTmp() As Short
                            uTmp = fnProcessDynamics(uResults, uDynFactor, intSampleRate)
                            For x = 0 To UBound(uResults) - 1 Step 2
                                uResults(x) = uTmp(x)
                            Next x
                        End If
                    End If

                End If

                ' The right channel is measured after the left one has been processed, which is
                ' harmless because fnRmsScan is asked for the right channel only.
                uDbPercent = fnRmsScan(uResults, udtLxR.c_RightOnly, False, 0.0#)
                dblRightRmsA = uDbPercent.a_Percent
                If dblRightRmsA > 0 Then

                    For i = 1 To intBaseMultiplier
                        ' The right-channel sweep runs from 3 to UBound-2, so indices 1 and UBound
                        ' stay fixed as the ends of the averaging.
                        For x = 3 To UBound(uResults) - 2 Step 2
                            uResults(x) = (uResults(x - 2) \ 2) + (uResults(x + 2) \ 2)
                        Next x
                        For x = UBound(uResults) - 2 To 3 Step -2
                            uResults(x) = (uResults(x - 2) \ 2) + (uResults(x + 2) \ 2)
                        Next x
                    Next i

                    For x = 1 To UBound(uResults) Step 2
                        uResults(x) = (uResults(x) * dblStrength) + (srcSamples(x) * dblMix2)
                    Next x

                    uDbPercent = fnRmsScan(uResults, udtLxR.c_RightOnly, False, 0.0#)
                    dblRightRmsB = uDbPercent.a_Percent
                    dblRatio = 1
                    If dblRightRmsB > 0 Then
                        dblRatio = dblRightRmsA / dblRightRmsB
                        If dblRatio <> 1 Then
                            Dim uDynFactor As udtFactor
                            uDynFactor.a_Channels = udtLxR.c_RightOnly
                            uDynFactor.c_Factor.a_Percent = dblRatio
                            Dim uTmp() As Short
                            uTmp = fnProcessDynamics(uResults, uDynFactor, intSampleRate)
                            For x = 1 To UBound(uResults) Step 2
                                uResults(x) = uTmp(x)
                            Next x
                        End If
                    End If

                End If

            ' Same steps as the right half of the both-sides case.
            Case udtLxR.c_RightOnly

                uDbPercent = fnRmsScan(uResults, udtLxR.c_RightOnly, False, 0.0#)
                dblRightRmsA = uDbPercent.a_Percent
                If dblRightRmsA > 0 Then

                    For i = 1 To intBaseMultiplier
                        For x = 3 To UBound(uResults) - 2 Step 2
                            uResults(x) = (uResults(x - 2) \ 2) + (uResults(x + 2) \ 2)
                        Next x
                        For x = UBound(uResults) - 2 To 3 Step -2
                            uResults(x) = (uResults(x - 2) \ 2) + (uResults(x + 2) \ 2)
                        Next x
                    Next i

                    For x = 1 To UBound(uResults) Step 2
                        uResults(x) = (uResults(x) * dblStrength) + (srcSamples(x) * dblMix2)
                    Next x

                    uDbPercent = fnRmsScan(uResults, udtLxR.c_RightOnly, False, 0.0#)
                    dblRightRmsB = uDbPercent.a_Percent
                    dblRatio = 1
                    If dblRightRmsB > 0 Then
                        dblRatio = dblRightRmsA / dblRightRmsB
                        If dblRatio <> 1 Then
                            Dim uDynFactor As udtFactor
                            uDynFactor.a_Channels = udtLxR.c_RightOnly
                            uDynFactor.c_Factor.a_Percent = dblRatio
                            Dim uTmp() As Short
                            uTmp = fnProcessDynamics(uResults, uDynFactor, intSampleRate)
                            For x = 1 To UBound(uResults) Step 2
                                uResults(x) = uTmp(x)
                            Next x
                        End If
                    End If

                End If

        End Select

        fnSmoothLegacy = uResults
        Exit Function

' Any runtime error, including a failed narrowing or index, returns a one-element array rather
' than the partial result.
ErrorHandler:
        On Error Resume Next

        fnSmoothLegacy = New Short(0) {}

    End Function

    ''' <summary>
    ''' Adds random noise of about ±256 to each sample of the chosen channels, skips samples where
    ''' the noise would push past 96.875% of full scale, and blends the result with the source by
    ''' dblDitherLevel.
    ''' </summary>
    Public Function fnDither( _
        ByRef srcSamples() As Short, _
        Optional ByVal dblDitherLevel As Double = 1.0#, _
        Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides) As Short()

        On Error GoTo ErrorHandler

        Dim dblMix1 As Double = 0#
        Dim dblMix2 As Double = 0#

        Dim uResults() As Short
        ReDim uResults(UBound(srcSamples))
        Buffer.BlockCopy(srcSamples, 0, uResults, 0, Buffer.ByteLength(srcSamples))

        Const dblPeakPercent As Double = 96.875

        Dim shtPositiveMax As Short
        ' Peak bounds work out to 31743 (32767 × 0.96875 = 31743.03, rounded) and -31744.
        shtPositiveMax = Math.Round(32767 * (dblPeakPercent / 100), 0)
        Dim shtNegativeMin As Short
        shtNegativeMin = Math.Round(-32768 * (dblPeakPercent / 100), 0)

        Dim newSample As Short
        Dim intPositiveTest As Short
        Dim intNegativeTest As Short
        Dim intSampleRange As Short
        ' Noise range: Rnd(1) in [0, 1) times 511, minus the fence of 255, spans [-255, 256)
        ' before rounding to Short.
        intSampleRange = 511
        Dim intFence As Short
        intFence = intSampleRange \ 2

        Dim j As Integer

        ' A level outside (0, 1] leaves the copy untouched.
        If dblDitherLevel > 0 Then
            If dblDitherLevel <= 1 Then
                dblMix1 = dblDitherLevel
                dblMix2 = 1.0# - dblMix1

                Select Case uChannels

                    Case udtLxR.a_LeftOnly

                        For j = 0 To UBound(uResults) - 1 Step 2
                            newSample = Rnd(1) * intSampleRange - intFence
                            ' Comparing the sample with the bound minus the noise avoids a Short
                            ' addition that could overflow. With noise 100, the positive test is
                            ' 31643, so a sample of 31700 gets no noise but is still blended
                            ' below.
                            intPositiveTest = shtPositiveMax - newSample
                            intNegativeTest = shtNegativeMin - newSample
                            If uResults(j) < intPositiveTest Then
                                If uResults(j) > intNegativeTest Then
                                    uResults(j) = uResults(j) + newSample
                                End If
                            End If
                            ' Blend with the source. A level of 1 keeps the full dither, and 0.25
                            ' keeps a quarter of it.
                            uResults(j) = srcSamples(j) * dblMix2 + (uResults(j) * dblMix1)
                        Next j

                    Case udtLxR.b_BothSides

                        For j = 0 To UBound(uResults) - 1 Step 2
                            newSample = Rnd(1) * intSampleRange - intFence
                            intPositiveTest = shtPositiveMax - newSample
                            intNegativeTest = shtNegativeMin - newSample
                            If uResults(j) < intPositiveTest Then
                                If uResults(j) > intNegativeTest Then
                                    uResults(j) = uResults(j) + newSample
                                End If
                            End If
                            uResults(j) = srcSamples(j) * dblMix2 + (uResults(j) * dblMix1)
                        Next j

                        For j = 1 To UBound(uResults) Step 2
                            newSample = Rnd(1) * intSampleRange - intFence
                            intPositiveTest = shtPositiveMax - newSample
                            intNegativeTest = shtNegativeMin - newSample
                            If uResults(j) < intPositiveTest Then
                                If uResults(j) > intNegativeTest Then
                                    uResults(j) = uResults(j) + newSample
                                End If
                            End If
                            uResults(j) = srcSamples(j) * dblMix2 + (uResults(j) * dblMix1)
                        Next j

                    Case udtLxR.c_RightOnly

                        For j = 1 To UBound(uResults) Step 2
                            newSample = Rnd(1) * intSampleRange - intFence
                            intPositiveTest = shtPositiveMax - newSample
                            intNegativeTest = shtNegativeMin - newSample
                            If uResults(j) < intPositiveTest Then
                                If uResults(j) > intNegativeTest Then
                                    uResults(j) = uResults(j) + newSample
                                End If
                            End If
                            uResults(j) = srcSamples(j) * dblMix2 + (uResults(j) * dblMix1)
                        Next j

                End Select

            End If
        End If

        fnDither = uResults
        Exit Function

ErrorHandler:
        On Error Resume Next

        fnDither = New Short(0) {}

    End Function

    ''' <summary>
    ''' Replaces every sample inside the peak spans found by fnPeakScan with full scale of the
    ''' source's sign, and blends that with the source by dblStrength. It can optionally widen the
    ''' stereo image, then restores each channel's original level through fnVolumeChangeModified.
    ''' </summary>
    Public Function fnPeakRestoration( _
        ByRef srcSamples() As Short, _
        ByVal intSampleRate As Integer, _
        Optional ByVal dblStrength As Double = 0.5, _
        Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, _
        Optional ByVal booWiden As Boolean = False) As Short()

        On Error GoTo ErrorHandler

        '04/21/2005

        Dim uPeaksA As udtPeak()
        uPeaksA = fnPeakScan( _
                  srcSamples, intSampleRate, _
                  udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)

        Dim uPeaksC As udtPeak()
        uPeaksC = fnPeakScan( _
                  srcSamples, intSampleRate, _
                  udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)

        Dim dblLeftRmsA As Double
        ' Element 0 of each peak array supplies the channel level used as the reference. An empty
        ' array fails here and reaches the error handler.
        dblLeftRmsA = uPeaksA(0).f_yRms
        Dim dblRightRMSA As Double
        dblRightRMSA = uPeaksC(0).f_yRms

        Dim uResults() As Short

        ' If either channel is silent, the unchanged copy is returned even when only the other
        ' channel was requested.
        If dblLeftRmsA <= 0.0# Or dblRightRMSA <= 0.0# Then
            ReDim uResults(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, uResults, 0, Buffer.ByteLength(srcSamples))
            fnPeakRestoration = uResults
            Exit Function
        End If

        Dim uPeaksB As udtPeak()
        Dim dblLeftRmsB As Double = 0.0#
        Dim uPeaksD As udtPeak()
        Dim dblRightRmsB As Double = 0.0#

        Dim dblLeft As Double
        Dim dblRatio As Double
        Dim dblRight As Double
        Dim x As Integer

        Dim uTmp() As Short
        Dim intTmp As Integer = 0

        ReDim uResults(UBound(srcSamples))
        Buffer.BlockCopy(srcSamples, 0, uResults, 0, Buffer.ByteLength(srcSamples))

        If dblStrength <= 0.0# Then
            fnPeakRestoration = uResults
            Exit Function
        End If

        If dblStrength > 1.0# Then
            fnPeakRestoration = uResults
            Exit Function
        End If

        ' dblRight is the source weight for both channels, despite its name.
        dblRight = 1.0# - dblStrength

        Dim i As Integer

        If uChannels = udtLxR.a_LeftOnly _
        Or uChannels = udtLxR.b_BothSides Then
            For i = 0 To UBound(uPeaksA)
                ' Only spans whose end index is at least 2 beyond their start are filled. For
                ' example, 10 to 11 gives 0 and is skipped, while 10 to 12 gives 1 and is filled.
                intTmp = (uPeaksA(i).b_xTo - uPeaksA(i).a_xFrom) \ 2
                If intTmp > 0 Then
                    ' Stepping by 2 from a_xFrom means the span's starting parity decides which
                    ' channel's samples are overwritten.
                    For x = uPeaksA(i).a_xFrom To uPeaksA(i).b_xTo Step 2
                        ' Positive source samples go to 32767; zero and negative ones go to
                        ' -32768.
                        If srcSamples(x) > 0 Then
                            uResults(x) = 32767
                        Else
                            uResults(x) = -32768
                        End If
                    Next x
                End If
            Next i
            ' Example at strength 0.5: a source sample of 20000 inside a peak becomes 0.5 × 32767
            ' + 0.5 × 20000 = 26383.5, which is narrowed to 26384.
            For x = 0 To UBound(uResults) - 1 Step 2
                uResults(x) = _
                (uResults(x) * dblStrength) _
                + (srcSamples(x) * dblRight)
            Next x
        End If

        If uChannels = udtLxR.b_BothSides _
        Or uChannels = udtLxR.c_RightOnly Then
            For i = 0 To UBound(uPeaksC)
                intTmp = (uPeaksC(i).b_xTo - uPeaksC(i).a_xFrom) \ 2
                If intTmp > 0 Then
                    For x = uPeaksC(i).a_xFrom To uPeaksC(i).b_xTo Step 2
                        If srcSamples(x) > 0 Then
                            uResults(x) = 32767
                        Else
                            uResults(x) = -32768
                        End If
                    Next x
                End If
            Next i
            For x = 1 To UBound(uResults) Step 2
                uResults(x) = _
                (uResults(x) * dblStrength) _
                + (srcSamples(x) * dblRight)
            Next x
        End If

        ' Halves each channel and subtracts a third of the other channel's half. L=12000, R=6000
        ' gives L = 6000 - 1000 = 5000 and R = 3000 - 2000 = 1000. Magnitudes stay below two
        ' thirds of full scale, and the lost level is restored below.
        If booWiden = True Then
            Dim a_Left As Short
            Dim a_Right As Short
            Dim b_Left As Short
            Dim b_Right As Short
            For x = 0 To UBound(uResults) - 1 Step 2
                a_Left = uResults(x) \ 2
                a_Right = uResults(x + 1) \ 2
                b_Left = -a_Right \ 3
                b_Right = -a_Left \ 3
                uResults(x) = a_Left + b_Left
                uResults(x + 1) = a_Right + b_Right
            Next x
        End If

        ' Level restoration always runs on both channels whatever uChannels is, because widening
        ' can change either one.
        uPeaksB = fnPeakScan( _
                  uResults, intSampleRate, _
                  udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)
        dblLeftRmsB = uPeaksB(0).f_yRms

        dblLeft = 1.0#
        If dblLeftRmsB > 0.0# Then
            dblLeft = dblLeftRmsA / dblLeftRmsB
            If dblLeft <> 1.0# Then
                ' Only the left indices of the returned array are copied back; the right indices
                ' are handled by the next block.
                uTmp = fnVolumeChangeModified( _
                       uResults, dblLeft, True, False, False, intSampleRate, udtLxR.a_LeftOnly)
                For x = 0 To UBound(uResults) - 1 Step 2
                    uResults(x) = uTmp(x)
                Next x
            End If
        End If

        uPeaksD = fnPeakScan( _
                  uResults, intSampleRate, _
                  udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)
        dblRightRmsB = uPeaksD(0).f_yRms

        dblRatio = 1.0#
        If dblRightRmsB > 0.0# Then
            dblRatio = dblRightRMSA / dblRightRmsB
            If dblRatio <> 1.0# Then
                uTmp = fnVolumeChangeModified( _
                       uResults, dblRatio, True, False, False, intSampleRate, udtLxR.c_RightOnly)
                For x = 1 To UBound(uResults) Step 2
                    uResults(x) = uTmp(x)
                Next x
            End If
        End If

        fnPeakRestoration = uResults
        Exit Function

ErrorHandler:
        On Error Resume Next

        fnPeakRestoration = New Short(0) {}

    End Function

    ''' <summary>
    ''' Builds a ping-pong style delay: each left sample is fed from an earlier right sample and
    ''' each right sample from an earlier left sample, in place, so echoes recirculate. The result
    ''' is blended with the source by dblStrength and each channel is rescaled to its pre-reverb RMS
    ''' percent.
    ''' </summary>
    Public Function fnReverbX( _
        ByRef srcSamples() As Short, _
        ByVal intSampleRate As Integer, _
        ByVal dblBpmAverage As Double, _
        Optional ByVal dblStrength As Double = 0.5) As Short()

        On Error GoTo ErrorHandler

        Dim dblBpm As Double = dblBpmAverage

        '02/21/2005
        'add delay

        '02/16/2005

        Dim dblMix2 As Double

        '--- estimate delay for one beat at BPM, rounded to whole stereo samples
        Dim dblTempo As Double = 0.22
        ' One beat in seconds: 60 / bpm. Without a positive BPM the fixed 0.22 s is used.
        If dblBpm > 0 Then
            dblTempo = 60.0# / dblBpm
        End If

        Dim dblReverbAmt As Double = 0.666

        Dim uResults() As Short
        ReDim uResults(UBound(srcSamples))
        Buffer.BlockCopy(srcSamples, 0, uResults, 0, Buffer.ByteLength(srcSamples))

        ' Sample rates below 1 are raised to 1 so the delay is computed from a positive rate.
        If intSampleRate < 1 Then
            intSampleRate = 1
        End If

        ' The beat is converted to interleaved indices and kept even so the offsets stay
        ' channel-aligned. At 120 BPM and 44100 Hz, 0.5 × 88200 = 44100 indices, which is 22050
        ' frames.
        Dim delaySamples As Integer = Math.Floor((dblTempo * (intSampleRate * 2.0#)) / 2) * 2

        ' The clamps keep the feedback amount just inside (0, 1); the fixed 0.666 passes unchanged
        ' and then scales to 0.332334.
        If dblReverbAmt < 3.051850947599719E-05 Then dblReverbAmt = 3.051850947599719E-05
        If dblReverbAmt > 0.999969481490524 Then dblReverbAmt = 0.999969481490524

        dblReverbAmt = dblReverbAmt * 0.499

        ' Each side gets 85–100% of the base amount, and the larger one is reset to the full base.
        ' For example, factors 0.9 and 0.95 give L = 0.2991 and R = 0.3323.
        Dim dblReverbAmtL As Double = dblReverbAmt * ((Rnd() * 0.15) + 0.85)
        Dim dblReverbAmtR As Double = dblReverbAmt * ((Rnd() * 0.15) + 0.85)

        If dblReverbAmtL > dblReverbAmtR Then
            dblReverbAmtL = dblReverbAmt
        ElseIf dblReverbAmtL < dblReverbAmtR Then
            dblReverbAmtR = dblReverbAmt
        Else
            dblReverbAmtL = dblReverbAmt
            dblReverbAmtR = dblReverbAmt
        End If

        ' Each delay is 90–100% of the beat, floored to an even count, and the longer one is reset
        ' to the full beat. One channel therefore echoes a little earlier than the other.
        Dim intXdelayL As Integer = Math.Floor(((Rnd() * 0.1) + 0.9) * delaySamples / 2) * 2
        Dim intXdelayR As Integer = Math.Floor(((Rnd() * 0.1) + 0.9) * delaySamples / 2) * 2

        If intXdelayR > intXdelayL Then
            intXdelayR = delaySamples
        ElseIf intXdelayR < intXdelayL Then
            intXdelayL = delaySamples
        Else
            intXdelayR = delaySamples
            intXdelayL = delaySamples
        End If

        ' Zero delays, or delays reaching the end of the array, return the unchanged copy. Because
        ' one delay always equals delaySamples, these checks also bound the main loop's start.
        If intXdelayL < 1 Then
            fnReverbX = uResults : Exit Function
        End If

        If intXdelayR < 1 Then
            fnReverbX = uResults : Exit Function
        End If

        If intXdelayR >= UBound(srcSamples) - 1 Then
            fnReverbX = uResults : Exit Function
        End If

        If intXdelayL >= UBound(srcSamples) Then
            fnReverbX = uResults : Exit Function
        End If

        Dim i As Integer

        If dblStrength > 0 Then
            If dblStrength <= 1 Then

                dblMix2 = 1.0# - dblStrength

                Dim uDbPercent As udtDbPercent
                Dim dblLevelLeft As Double
                Dim dblLevelRight As Double
                Dim dblLevel As Double

                uDbPercent = fnRmsScan(uResults, udtLxR.a_LeftOnly, False, 0.0#)
                dblLevelLeft = uDbPercent.a_Percent

                uDbPercent = fnRmsScan(uResults, udtLxR.c_RightOnly, False, 0.0#)
                dblLevelRight = uDbPercent.a_Percent

                dblLevel = (dblLevelLeft + dblLevelRight) / 2

                ' An average level of 0 means both channels are silent, so there is nothing to
                ' process or rescale.
                If dblLevel > 0 Then

                    ' Before a full delay has elapsed there is no delayed sample, so the first
                    ' frame's opposite-channel sample is used instead. uResults(0) is itself
                    ' rewritten at i=0 before the right channel reads it.
                    For i = 0 To delaySamples - 1 Step 2
                        uResults(i) = (uResults(i) * (1.0# - dblReverbAmtL)) + (uResults(1) * dblReverbAmtL)
                        uResults(i + 1) = (uResults(i + 1) * (1.0# - dblReverbAmtR)) + (uResults(0) * dblReverbAmtR)
                    Next i

                    ' Both delays are at most delaySamples, so the read index is never below 0 for
                    ' the left feed or 1 for the right feed. Since i + 1 ≤ UBound, the whole loop
                    ' stays in bounds.
                    For i = delaySamples To UBound(uResults) - 1 Step 2
                        '02/21/2005
                        uResults(i) = (uResults(i) * (1.0# - dblReverbAmtL)) + (uResults(i - intXdelayR + 1) * dblReverbAmtL)
                        uResults(i + 1) = (uResults(i + 1) * (1.0# - dblReverbAmtR)) + (uResults(i - intXdelayL) * dblReverbAmtR)
                    Next i

                    ' Blends every index of both channels with the source at dblStrength.
                    For i = 0 To UBound(uResults)
                        uResults(i) = (uResults(i) * dblStrength) + (srcSamples(i) * dblMix2)
                    Next i

                    Dim dblRatioLeft As Double
                    Dim dblRatioRight As Double
                    Dim dblPercentLeft As Double
                    Dim dblPercentRight As Double
                    Dim uTmp() As Short

                    uDbPercent = fnRmsScan(uResults, udtLxR.a_LeftOnly, False, 0.0#)
                    dblPercentLeft = uDbPercent.a_Percent

                    uDbPercent = fnRmsScan(uResults, udtLxR.c_RightOnly, False, 0.0#)
                    dblPercentRight = uDbPercent.a_Percent

                    dblRatioLeft = 1
                    If dblPercentLeft > 0 Then
                        ' Rescales each channel back to the level measured before the delay was
                        ' added, and copies only that channel's indices from the dynamics output.
                        dblRatioLeft = dblLevelLeft / dblPercentLeft
                        If dblRatioLeft <> 1 Then
                            Dim uDynFactor As udtFactor
                            uDynFactor.a_Channels = udtLxR.a_LeftOnly
                            uDynFactor.c_Factor.a_Percent = dblRatioLeft
                            uTmp = fnProcessDynamics(uResults, uDynFactor, intSampleRate)
                            For i = 0 To UBound(uResults) - 1 Step 2
                                uResults(i) = uTmp(i)
                            Next i
                        End If
                    End If

                    dblRatioRight = 1
                    If dblPercentRight > 0 Then
                        dblRatioRight = dblLevelRight / dblPercentRight
                        If dblRatioRight <> 1 Then
                            Dim uDynFactor As udtFactor
                            uDynFactor.a_Channels = udtLxR.c_RightOnly
                            uDynFactor.c_Factor.a_Percent = dblRatioRight
                            uTmp = fnProcessDynamics(uResults, uDynFactor, intSampleRate)
                            For i = 1 To UBound(uResults) Step 2
                                uResults(i) = uTmp(i)
                            Next i
                        End If
                    End If

                End If

            End If

        End If

        fnReverbX = uResults
        Exit Function

ErrorHandler:
        On Error Resume Next

        fnReverbX = New Short(0) {}

    End Function

End Module
