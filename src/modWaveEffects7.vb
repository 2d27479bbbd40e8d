' Converts interleaved 16-bit stereo samples into normalized measurements and level changes: peak
' and RMS scans over one or both channels, a per-sample sign classification, and a routine that
' turns one of several loudness requests into one consistent gain or ceiling. fnProcessDynamics
' drives the main path: it forces fnPeakConstrain to measure RMS through fnRmsScan, lets it settle
' and clamp the winning request, then picks the matching volume routine and rescans the result.
' The lookup tables are module-level arrays filled lazily on first use, and each uses its last
' entry as a built flag, so a table must be filled through its fnIsReady function before it is
' read. Even indices are scanned as the left channel and odd indices as the right.
Partial Module modWaveEffects7
    ''' <summary>
    ''' Indexed by sample value plus 32768, so index 0 is -32768 and index &amp;HFFFF is 32767;
    ''' holds each value scaled to the range -1 to 1.
    ''' </summary>
    Private TableFloat(&HFFFF) As Double
    ''' <summary>
    ''' Same indexing as TableFloat; holds the square of each scaled value, so summing entries gives
    ''' the sum of squares needed for an RMS.
    ''' </summary>
    Private TableRms(&HFFFF) As Double
    ''' <summary>
    ''' Same indexing; each entry is the gain that would bring that sample's magnitude to 31/32 of
    ''' its side's full scale, with 0 stored for the zero sample.
    ''' </summary>
    Private TableFactor(&HFFFF) As Double

    Dim TableHanner() As Double
    Public MaxSensibleRmsDb As Double = -8.5


    ''' <summary>
    ''' Fills TableFloat once and reports whether it is ready; later calls return at once.
    ''' </summary>
    Private Function fnIsReadyTableFloat() As Boolean
        On Error GoTo ErrorHandler
        Dim n As Integer
        ' The last entry is the scaled value of 32767, which is exactly 1 once the table is built
        ' and 0 in a fresh array, so it serves as the ready flag.
        If TableFloat(&HFFFF) = 1 Then
            Return True
        End If
        For n = -32768 To 32767
            ' Negative values divide by 32768 and the others by 32767 so both extremes land
            ' exactly on the ends of the range: -32768 gives -1 and 32767 gives 1.
            If n < 0 Then
                TableFloat(n + 32768) = n / 32768
            Else
                TableFloat(n + 32768) = n / 32767
            End If
        Next n
        TableFloat(&HFFFF) = 1
        Return True
ErrorHandler:
        On Error Resume Next
        ' Clearing the flag makes the next call rebuild the whole table rather than trust a
        ' partial fill.
        TableFloat(&HFFFF) = 0
        Return False
    End Function

    ''' <summary>
    ''' Same lazy fill as fnIsReadyTableFloat but storing squares; fnRmsScan calls it before reading
    ''' TableRms.
    ''' </summary>
    Private Function fnIsReadyTableRms() As Boolean
        On Error GoTo ErrorHandler
        Dim n As Integer
        If TableRms(&HFFFF) = 1 Then
            Return True
        End If
        For n = -32768 To 32767
            If n < 0 Then
                ' Dividing a negative value by -32768 gives its magnitude before squaring; -32768
                ' and 32767 both map to 1, and -16384 maps to 0.25.
                TableRms(n + 32768) = (n / -32768) ^ 2
            Else
                TableRms(n + 32768) = (n / 32767) ^ 2
            End If
        Next n
        TableRms(&HFFFF) = 1
        Return True
ErrorHandler:
        On Error Resume Next
        TableRms(&HFFFF) = 0
        Return False
    End Function
    ''' <summary>
    ''' Lazily fills TableFactor, using 31/32 in its last entry as the ready flag instead of 1.
    ''' </summary>
    Private Function fnIsReadyTableFactor() As Boolean
        On Error GoTo ErrorHandler
        Dim n As Integer
        Const dblFullScaleFactor As Double = 31 / 32
        If TableFactor(&HFFFF) = dblFullScaleFactor Then
            Return True
        End If
        TableFactor(0) = dblFullScaleFactor
        ' Indices 0 to 32767 are the negative samples -32768 to -1; for example index 16384
        ' (sample -16384) gives 0.96875 / 0.5 = 1.9375, and 16384 * 1.9375 = 31744, which is 31/32
        ' of 32768.
        For n = 0 To 32767
            TableFactor(n) = dblFullScaleFactor / ((n - 32768) / -32768) 'these low negative numbers actually go all the way to 1
        Next n
        ' The zero sample has no finite gain, so it is stored as 0.
        TableFactor(32768) = 0
        For n = 32769 To 65535
            ' Positive samples scale by 32767; index 65535 (sample 32767) comes out at exactly
            ' 31/32, the same value the last entry keeps as the ready flag.
            TableFactor(n) = dblFullScaleFactor / ((n - 32768) / 32767)
        Next n
        TableFactor(&HFFFF) = dblFullScaleFactor
        Return True
ErrorHandler:
        On Error Resume Next
        Return False
    End Function

    ''' <summary>
    ''' Resolves the loudness request in dstPeak into one consistent set of values, returning True,
    ''' or False on an error, an unrecognized channel, or when no request is set. Requests are tried
    ''' in a fixed priority: ceiling as percent, ceiling as decibels, gain as percent, gain as
    ''' decibels, target RMS as percent, target RMS as decibels; the first one set wins and the
    ''' other request kinds are rewritten to match it.
    ''' </summary>
    Public Function fnPeakConstrain(ByRef srcSamples() As Short, ByRef dstPeak As udtFactor) As Boolean
        On Error GoTo ErrorHandler
        Dim dblLowest As Double, dblHighest As Double
        ' A zero or negative actual RMS means it has not been measured yet; fnProcessDynamics sets
        ' it to -1 to force this scan.
        If dstPeak.b_Volume.a_RMS_Actual.a_Percent <= 0 Then
            Select Case dstPeak.a_Channels
            Case udtLxR.a_LeftOnly
                dstPeak.b_Volume.a_RMS_Actual.a_Percent = fnRmsScan(srcSamples, udtLxR.a_LeftOnly, dstPeak.b_Volume.c_RMS_IncludeSilence).a_Percent
            Case udtLxR.b_BothSides
                dstPeak.b_Volume.a_RMS_Actual.a_Percent = fnRmsScan(srcSamples, udtLxR.b_BothSides, dstPeak.b_Volume.c_RMS_IncludeSilence).a_Percent
            Case udtLxR.c_RightOnly
                dstPeak.b_Volume.a_RMS_Actual.a_Percent = fnRmsScan(srcSamples, udtLxR.c_RightOnly, dstPeak.b_Volume.c_RMS_IncludeSilence).a_Percent
            ' Any other channel value jumps to the failure return.
            Case Else
                GoTo ErrorHandler
            End Select
            dstPeak.b_Volume.a_RMS_Actual.b_Decibels = fnMathPcentToDb(dstPeak.b_Volume.a_RMS_Actual.a_Percent)
        End If
        ' Both bounds come from the measured RMS: a ceiling may not go below dblLowest and a gain
        ' may not exceed dblHighest.
        dblLowest = fnSensibleMinCeiling(dstPeak.b_Volume.a_RMS_Actual.a_Percent)
        dblHighest = fnSensibleMaxFactor(dstPeak.b_Volume.a_RMS_Actual.a_Percent)
        ' If the scan still found no level the input is treated as silent: all levels become 0
        ' percent and -96 dB and no change is requested.
        If dstPeak.b_Volume.a_RMS_Actual.a_Percent <= 0 Then
            dstPeak.b_Volume.a_RMS_Actual.a_Percent = 0
            dstPeak.b_Volume.a_RMS_Actual.b_Decibels = -96
            dstPeak.b_Volume.b_RMS_Desired.a_Percent = 0
            dstPeak.b_Volume.b_RMS_Desired.b_Decibels = -96
            dstPeak.b_Volume.d_Amplitude_Actual.a_Percent = 0
            dstPeak.b_Volume.d_Amplitude_Actual.b_Decibels = -96
            dstPeak.c_Factor.a_Percent = 1
            dstPeak.c_Factor.b_Decibels = 0
            dstPeak.d_Brickwall.a_Percent = 1
            dstPeak.d_Brickwall.b_Decibels = 0
            Return True
        ElseIf dstPeak.d_Brickwall.a_Percent > 0 AndAlso dstPeak.d_Brickwall.a_Percent < 1 Then
            If dstPeak.d_Brickwall.a_Percent < dblLowest Then dstPeak.d_Brickwall.a_Percent = dblLowest
            dstPeak.d_Brickwall.b_Decibels = fnMathPcentToDb(dstPeak.d_Brickwall.a_Percent)
            dstPeak.b_Volume.b_RMS_Desired.a_Percent = dstPeak.b_Volume.a_RMS_Actual.a_Percent
            dstPeak.b_Volume.b_RMS_Desired.b_Decibels = dstPeak.b_Volume.a_RMS_Actual.b_Decibels
            dstPeak.c_Factor.a_Percent = 1
            dstPeak.c_Factor.b_Decibels = 0
            Return True
        ElseIf dstPeak.d_Brickwall.b_Decibels > -96 AndAlso dstPeak.d_Brickwall.b_Decibels < 0 Then
            dstPeak.d_Brickwall.a_Percent = fnMathDbToPcent(dstPeak.d_Brickwall.b_Decibels)
            If dstPeak.d_Brickwall.a_Percent < dblLowest Then dstPeak.d_Brickwall.a_Percent = dblLowest
            dstPeak.d_Brickwall.b_Decibels = fnMathPcentToDb(dstPeak.d_Brickwall.a_Percent)
            dstPeak.b_Volume.b_RMS_Desired.a_Percent = dstPeak.b_Volume.a_RMS_Actual.a_Percent
            dstPeak.b_Volume.b_RMS_Desired.b_Decibels = dstPeak.b_Volume.a_RMS_Actual.b_Decibels
            dstPeak.c_Factor.a_Percent = 1
            dstPeak.c_Factor.b_Decibels = 0
            Return True
        ElseIf dstPeak.c_Factor.a_Percent > 0 AndAlso dstPeak.c_Factor.a_Percent <> 1 Then
            If dstPeak.c_Factor.a_Percent > dblHighest Then dstPeak.c_Factor.a_Percent = dblHighest
            dstPeak.c_Factor.b_Decibels = fnMathPcentToDb(dstPeak.c_Factor.a_Percent)
            dstPeak.b_Volume.b_RMS_Desired.a_Percent = dstPeak.b_Volume.a_RMS_Actual.a_Percent * dstPeak.c_Factor.a_Percent
            dstPeak.b_Volume.b_RMS_Desired.b_Decibels = fnMathPcentToDb(dstPeak.b_Volume.b_RMS_Desired.a_Percent)
            dstPeak.d_Brickwall.a_Percent = 1
            dstPeak.d_Brickwall.b_Decibels = 0
            Return True
        ElseIf dstPeak.c_Factor.b_Decibels <> Nothing Then
            dstPeak.c_Factor.a_Percent = fnMathDbToPcent(dstPeak.c_Factor.b_Decibels)
            If dstPeak.c_Factor.a_Percent > dblHighest Then dstPeak.c_Factor.a_Percent = dblHighest
            dstPeak.c_Factor.b_Decibels = fnMathPcentToDb(dstPeak.c_Factor.a_Percent)
            dstPeak.b_Volume.b_RMS_Desired.a_Percent = dstPeak.b_Volume.a_RMS_Actual.a_Percent * dstPeak.c_Factor.a_Percent
            dstPeak.b_Volume.b_RMS_Desired.b_Decibels = fnMathPcentToDb(dstPeak.b_Volume.b_RMS_Desired.a_Percent)
            dstPeak.d_Brickwall.a_Percent = 1
            dstPeak.d_Brickwall.b_Decibels = 0
            Return True
        ElseIf dstPeak.b_Volume.b_RMS_Desired.a_Percent > 0 AndAlso dstPeak.b_Volume.b_RMS_Desired.a_Percent < 1 Then
            ' Actual RMS is above 0 here because the zero case has already returned, so the
            ' divisor is nonzero.
            dstPeak.c_Factor.a_Percent = dstPeak.b_Volume.b_RMS_Desired.a_Percent / dstPeak.b_Volume.a_RMS_Actual.a_Percent
            If dstPeak.c_Factor.a_Percent > dblHighest Then dstPeak.c_Factor.a_Percent = dblHighest
            dstPeak.c_Factor.b_Decibels = fnMathPcentToDb(dstPeak.c_Factor.a_Percent)
            dstPeak.b_Volume.b_RMS_Desired.a_Percent = dstPeak.b_Volume.a_RMS_Actual.a_Percent * dstPeak.c_Factor.a_Percent
            dstPeak.b_Volume.b_RMS_Desired.b_Decibels = fnMathPcentToDb(dstPeak.b_Volume.b_RMS_Desired.a_Percent)
            dstPeak.d_Brickwall.a_Percent = 1
            dstPeak.d_Brickwall.b_Decibels = 0
            Return True
        ElseIf dstPeak.b_Volume.b_RMS_Desired.b_Decibels < 0 Then
            dstPeak.b_Volume.b_RMS_Desired.a_Percent = fnMathDbToPcent(dstPeak.b_Volume.b_RMS_Desired.b_Decibels)
            dstPeak.c_Factor.a_Percent = dstPeak.b_Volume.b_RMS_Desired.a_Percent / dstPeak.b_Volume.a_RMS_Actual.a_Percent
            If dstPeak.c_Factor.a_Percent > dblHighest Then dstPeak.c_Factor.a_Percent = dblHighest

            dstPeak.c_Factor.b_Decibels = fnMathPcentToDb(dstPeak.c_Factor.a_Percent)
            dstPeak.b_Volume.b_RMS_Desired.a_Percent = dstPeak.b_Volume.a_RMS_Actual.a_Percent * dstPeak.c_Factor.a_Percent
            dstPeak.b_Volume.b_RMS_Desired.b_Decibels = fnMathPcentToDb(dstPeak.b_Volume.b_RMS_Desired.a_Percent)
            dstPeak.d_Brickwall.a_Percent = 1
            dstPeak.d_Brickwall.b_Decibels = 0
            Return True
        End If
' Reached also when no branch above matched, which turns "nothing requested" into a False result.
ErrorHandler:
        On Error Resume Next
        Return False
    End Function

    ''' <summary>
    ''' Applies the loudness request in dstPeak to srcSamples and returns the new buffer, or a
    ''' one-element array holding 0 on failure. fnPeakConstrain first settles and clamps the
    ''' request; this function then follows the same priority to pick either a limit-then-normalize
    ''' pass or a gain change, and finally rescans the result to record its RMS and peak back into
    ''' dstPeak.
    ''' </summary>
    Public Function fnProcessDynamics(ByRef srcSamples() As Short, ByRef dstPeak As udtFactor, ByRef intSampRateHz As Integer) As Short()
        On Error GoTo ErrorHandler
        ' The ceiling is captured before fnPeakConstrain may raise it to its lower bound, so the
        ' later normalize step still targets the level the caller asked for.
        Dim tmpBuffer() As Short = {Nothing}, dblBrickLimit As Double = dstPeak.d_Brickwall.a_Percent
        ' Forces fnPeakConstrain to measure the input again instead of reusing a stored value.
        dstPeak.b_Volume.a_RMS_Actual.a_Percent = -1
        If dstPeak.d_Brickwall.b_Decibels > -96 AndAlso dstPeak.d_Brickwall.b_Decibels < 0 Then dblBrickLimit = fnMathDbToPcent(dstPeak.d_Brickwall.b_Decibels)
        If fnPeakConstrain(srcSamples, dstPeak) = False Then GoTo ErrorHandler
        ' The ceiling path limits at the possibly clamped ceiling, then normalizes to the
        ' requested level held in dblBrickLimit.
        If dstPeak.d_Brickwall.a_Percent > 0 AndAlso dstPeak.d_Brickwall.a_Percent < 1 Then
            tmpBuffer = fnVolumeLimit(srcSamples, dstPeak.d_Brickwall.a_Percent, dstPeak.a_Channels)
            tmpBuffer = fnVolumeNormalize(tmpBuffer, dblBrickLimit, dstPeak.a_Channels, True)
        ElseIf dstPeak.d_Brickwall.b_Decibels > -96 AndAlso dstPeak.d_Brickwall.b_Decibels < 0 Then
            tmpBuffer = fnVolumeLimit(srcSamples, dstPeak.d_Brickwall.a_Percent, dstPeak.a_Channels)
            tmpBuffer = fnVolumeNormalize(tmpBuffer, dblBrickLimit, dstPeak.a_Channels, True)
        ElseIf dstPeak.c_Factor.a_Percent > 0 AndAlso dstPeak.c_Factor.a_Percent <> 1 Then
            tmpBuffer = fnVolumeChangeModified(srcSamples, dstPeak.c_Factor.a_Percent, True, False, False, intSampRateHz, dstPeak.a_Channels)
        ElseIf dstPeak.c_Factor.b_Decibels <> Nothing Then
            tmpBuffer = fnVolumeChangeModified(srcSamples, dstPeak.c_Factor.a_Percent, True, False, False, intSampRateHz, dstPeak.a_Channels)
        ElseIf dstPeak.b_Volume.b_RMS_Desired.a_Percent > 0 AndAlso dstPeak.b_Volume.b_RMS_Desired.a_Percent < 1 Then
            tmpBuffer = fnVolumeChangeModified(srcSamples, dstPeak.c_Factor.a_Percent, True, False, False, intSampRateHz, dstPeak.a_Channels)
        ElseIf dstPeak.b_Volume.b_RMS_Desired.b_Decibels < 0 Then
            tmpBuffer = fnVolumeChangeModified(srcSamples, dstPeak.c_Factor.a_Percent, True, False, False, intSampRateHz, dstPeak.a_Channels)
        End If
        ' The rescan ignores silence and writes the peak of the new buffer into d_Amplitude_Actual
        ' through the ByRef argument.
        dstPeak.b_Volume.a_RMS_Actual = fnRmsScan(tmpBuffer, dstPeak.a_Channels, False, dstPeak.b_Volume.d_Amplitude_Actual.a_Percent)
        dstPeak.b_Volume.d_Amplitude_Actual.b_Decibels = fnMathPcentToDb(dstPeak.b_Volume.d_Amplitude_Actual.a_Percent)
        Return tmpBuffer
ErrorHandler:
        On Error Resume Next
        Return {Nothing}
    End Function
    ''' <summary>
    ''' Returns the largest absolute sample level of the chosen channel scaled to 0..1, or 0 for an
    ''' unknown channel.
    ''' </summary>
    Public Function fnMaximumScan(ByRef srcSamples() As Short, Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides) As Double
        On Error GoTo ErrorHandler
        ' Highest starts at the minimum and lowest at the maximum so the first sample examined
        ' replaces both.
        Dim intHighest As Short = -32768, intLowest As Short = 32767, sngMaxLeft As Double, sngMaxRight As Double
        Dim dblMax As Double, n As Integer
        Select Case uChannels
            Case udtLxR.a_LeftOnly 'only process the left channel
                ' Left samples sit at even indices; stopping at UBound - 1 skips a trailing
                ' unpaired sample in an odd-length buffer.
                For n = 0 To UBound(srcSamples) - 1 Step 2  'only process the left channel
                    If srcSamples(n) > intHighest Then
                        intHighest = srcSamples(n)
                    End If
                    If srcSamples(n) < intLowest Then
                        intLowest = srcSamples(n)
                    End If
                Next n
            Case udtLxR.b_BothSides 'process both left and right channels
                For n = 0 To UBound(srcSamples)
                    If srcSamples(n) > intHighest Then
                        intHighest = srcSamples(n)
                    End If
                    If srcSamples(n) < intLowest Then
                        intLowest = srcSamples(n)
                    End If
                Next n
            Case udtLxR.c_RightOnly 'only process the right channel
                For n = 1 To UBound(srcSamples) Step 2   'only process the right channel
                    If srcSamples(n) > intHighest Then
                        intHighest = srcSamples(n)
                    End If
                    If srcSamples(n) < intLowest Then
                        intLowest = srcSamples(n)
                    End If
                Next n
            Case Else
                GoTo ErrorHandler
        End Select
        ' Despite their names, these two hold the positive-side peak and the negative-side peak of
        ' the same scan, not two channels.
        sngMaxLeft = 0
        sngMaxRight = 0
        ' An empty buffer leaves highest at -32768 and lowest at 32767, so both sides stay 0 and
        ' the result is 0.
        If intHighest >= 0 Then
            sngMaxLeft = intHighest / &H7FFF
        End If
        If intLowest < 0 Then
            ' Negative peaks divide by -32768 so -32768 gives 1.0; for example highest 16383 and
            ' lowest -32768 give about 0.49998 and 1.0, and 1.0 is returned.
            sngMaxRight = intLowest / -&H8000
        End If
        dblMax = sngMaxRight
        If sngMaxLeft > sngMaxRight Then
            dblMax = sngMaxLeft
        End If
        Return dblMax

ErrorHandler:
        On Error Resume Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the RMS level of the chosen channel as percent and decibels, and through
    ''' dblMaxAmplitude its peak level; on failure both fields and the peak are 0. For both channels
    ''' each side gets its own RMS and the louder one is returned.
    ''' </summary>
    Public Function fnRmsScan(ByRef srcSamples() As Short, Optional ByVal uChannelToScan As udtLxR = udtLxR.b_BothSides, Optional ByVal includeSilence As Boolean = False, Optional ByRef dblMaxAmplitude As Double = Nothing) As udtDbPercent
        On Error GoTo ErrorHandler
        Dim dblMaxLeft As Double, dblMaxRight As Double, dblBoth As Double, intCount As Integer, intCount2 As Integer, n As Integer
        Dim intFindSilence As Short, intHighest As Short = -32768, intLowest As Short = 32767, dblAmpLeft As Double, dblAmpRight As Double
        ' At least two samples are required; fewer go straight to the zero result.
        If UBound(srcSamples) + 1 < 2 Then GoTo ErrorHandler
        ' The threshold decides which samples enter the sum: with silence excluded only samples
        ' above 0 count, with it included samples of 0 and above count.
        If includeSilence = True Then
            intFindSilence = -1
        Else
            intFindSilence = 0
        End If
        If fnIsReadyTableRms() = False Then GoTo ErrorHandler
        Select Case uChannelToScan
            Case udtLxR.a_LeftOnly 'only process the left channel
                intCount = 0
                dblMaxLeft = 0
                For n = 0 To UBound(srcSamples) - 1 Step 2  'only process the left channel
                    ' Samples at or below the threshold add nothing to the sum or count and only
                    ' update the lowest value, so the peak tracks the highest counted sample and
                    ' the lowest uncounted one.
                    If srcSamples(n) > intFindSilence Then
                        ' For example two left samples of 16384 each add about 0.25002, so the
                        ' mean is 0.25002 and the RMS about 0.50002.
                        dblMaxLeft += TableRms(srcSamples(n) + 32768)
                        intCount += 1
                        If srcSamples(n) > intHighest Then
                            intHighest = srcSamples(n)
                        End If
                    ElseIf srcSamples(n) < intLowest Then
                        intLowest = srcSamples(n)
                    End If
                Next n
                dblAmpLeft = 0
                If intHighest > 0 Then dblAmpLeft = intHighest / &H7FFF
                dblAmpRight = 0
                If intLowest < 0 Then dblAmpRight = intLowest / -&H8000
                dblMaxAmplitude = dblAmpRight
                If dblAmpLeft > dblAmpRight Then dblMaxAmplitude = dblAmpLeft
                ' With no counted sample this case falls out of the Select into the failure code,
                ' which also resets the peak just computed to 0.
                If intCount >= 1 Then
                    dblMaxLeft = Math.Sqrt(dblMaxLeft / intCount)
                    fnRmsScan.a_Percent = dblMaxLeft
                    fnRmsScan.b_Decibels = fnMathPcentToDb(dblMaxLeft)
                    Return fnRmsScan
                End If
            Case udtLxR.b_BothSides 'process both left and right channels
                intCount = 0
                dblMaxLeft = 0
                For n = 0 To UBound(srcSamples) - 1 Step 2
                    If srcSamples(n) > intFindSilence Then
                        dblMaxLeft += TableRms(srcSamples(n) + 32768)
                        intCount += 1
                        If srcSamples(n) > intHighest Then
                            intHighest = srcSamples(n)
                        End If
                    ElseIf srcSamples(n) < intLowest Then
                        intLowest = srcSamples(n)
                    End If
                Next n
                ' Unlike the single-channel cases, a side with no counted samples gives 0 here and
                ' the function still returns normally.
                If intCount > 0 Then
                    dblMaxLeft = Math.Sqrt(dblMaxLeft / intCount)
                Else
                    dblMaxLeft = 0
                End If
                intCount2 = 0
                dblMaxRight = 0
                For n = 1 To UBound(srcSamples) Step 2
                    If srcSamples(n) > intFindSilence Then
                        dblMaxRight += TableRms(srcSamples(n) + 32768)
                        intCount2 += 1
                        If srcSamples(n) > intHighest Then
                            intHighest = srcSamples(n)
                        End If
                    ElseIf srcSamples(n) < intLowest Then
                        intLowest = srcSamples(n)
                    End If
                Next n
                If intCount2 > 0 Then
                    dblMaxRight = Math.Sqrt(dblMaxRight / intCount2)
                Else
                    dblMaxRight = 0
                End If
                ' The louder channel's RMS is reported, not an average of both.
                dblBoth = dblMaxLeft
                If dblMaxRight > dblMaxLeft Then dblBoth = dblMaxRight
                dblAmpLeft = 0
                If intHighest > 0 Then dblAmpLeft = intHighest / &H7FFF
                dblAmpRight = 0
                If intLowest < 0 Then dblAmpRight = intLowest / -&H8000
                dblMaxAmplitude = dblAmpRight
                If dblAmpLeft > dblAmpRight Then dblMaxAmplitude = dblAmpLeft
                fnRmsScan.a_Percent = dblBoth
                fnRmsScan.b_Decibels = fnMathPcentToDb(dblBoth)
                Return fnRmsScan
            Case udtLxR.c_RightOnly 'only process the right channel
                intCount2 = 0
                dblMaxRight = 0
                For n = 1 To UBound(srcSamples) Step 2    'only process the right channel
                    If srcSamples(n) > intFindSilence Then
                        dblMaxRight += TableRms(srcSamples(n) + 32768)
                        intCount2 += 1
                        If srcSamples(n) > intHighest Then
                            intHighest = srcSamples(n)
                        End If
                    ElseIf srcSamples(n) < intLowest Then
                        intLowest = srcSamples(n)
                    End If
                Next n
                dblAmpLeft = 0
                If intHighest > 0 Then dblAmpLeft = intHighest / &H7FFF
                dblAmpRight = 0
                If intLowest < 0 Then dblAmpRight = intLowest / -&H8000
                dblMaxAmplitude = dblAmpRight
                If dblAmpLeft > dblAmpRight Then dblMaxAmplitude = dblAmpLeft
                If intCount2 >= 1 Then
                    dblMaxRight = Math.Sqrt(dblMaxRight / intCount2)
                    fnRmsScan.a_Percent = dblMaxRight
                    fnRmsScan.b_Decibels = fnMathPcentToDb(dblMaxRight)
                    Return fnRmsScan
                End If
            Case Else
                GoTo ErrorHandler
        End Select
' The failure result reports 0 decibels rather than -96, so it is the zero percent that shows no
' level was found.
ErrorHandler:
        On Error Resume Next
        dblMaxAmplitude = 0
        fnRmsScan.a_Percent = 0
        fnRmsScan.b_Decibels = 0
        Return fnRmsScan
    End Function

    ''' <summary>
    ''' Labels every sample of one channel as positive, negative, flat zero, or a zero crossing,
    ''' from its sign and the signs of its neighbours in the same channel. The result has one entry
    ''' per input index; only the chosen channel's indices are written and the rest keep the enum's
    ''' default value. A buffer of fewer than six samples or an error yields a one-element flat-zero
    ''' array.
    ''' </summary>
    Public Function fnDescribeSamples(ByRef srcSamples() As Short, ByVal uChannelToScan As udtChannelSelect, Optional ByVal booOnly3types As Boolean = True) As udtSampleDescription()
        On Error GoTo ErrorHandler
        Dim n As Integer, first As Integer, prev As Short, thiz As Short, nexe As Short
        ' Six samples give each channel at least three points: a first, a middle and a last.
        If UBound(srcSamples) < 5 Then GoTo ErrorHandler
        Dim dstPoint() As udtSampleDescription = New udtSampleDescription(UBound(srcSamples)) {}
        first = 0
        ' Only the right selection moves to odd indices; any other value scans the even ones.
        If uChannelToScan = udtChannelSelect.b_Only_Channel_Right Then
            first = 1
        End If
        prev = 0
        thiz = 0
        nexe = 0
        ' Neighbours are two indices away so they belong to the same channel; the first and last
        ' sample of the channel are left out here and labelled afterwards.
        For n = first + 2 To UBound(srcSamples) - 3 + first Step 2
            prev = srcSamples(n - 2)
            thiz = srcSamples(n)
            nexe = srcSamples(n + 2)
            ' A nonzero sample takes its own sign; a zero takes the sign of same-sign neighbours,
            ' is flat next to another zero, and is a crossing between opposite signs, so the run
            ' -5, 0, 7 gives b_ZeroCrossingUpward.
            If prev > 0 Then
                ' -- [+] =====================================================================================
                If thiz > 0 Then       '  present sample [1] is positive
                    If nexe > 0 Then     '  next sample is also positive
                        dstPoint(n) = udtSampleDescription.a_Positive
                    ElseIf nexe = 0 Then
                        dstPoint(n) = udtSampleDescription.a_Positive
                    Else        '  a_Negative
                        dstPoint(n) = udtSampleDescription.a_Positive
                    End If
                ElseIf thiz = 0 Then   '  present sample is zero
                    If nexe > 0 Then     '  next sample is positive
                        dstPoint(n) = udtSampleDescription.a_Positive
                    ElseIf nexe = 0 Then '  sequence: [+,0,0]
                        dstPoint(n) = udtSampleDescription.c_ZeroFlatlining
                    Else        '  sequence: [+,0,N]
                        dstPoint(n) = udtSampleDescription.d_ZeroCrossingDownward
                        ' With booOnly3types a downward crossing counts as the positive side it
                        ' leaves and an upward crossing as the negative side, so only three labels
                        ' appear.
                        If booOnly3types = True Then dstPoint(n) = udtSampleDescription.a_Positive
                    End If
                Else        '  present sample [1] is negative
                    If nexe > 0 Then     '  next sample is positive
                        dstPoint(n) = udtSampleDescription.e_Negative
                    ElseIf nexe = 0 Then '  sequence: [+,N,0]
                        dstPoint(n) = udtSampleDescription.e_Negative
                    Else        '  sequence: [+,N,N]

                        dstPoint(n) = udtSampleDescription.e_Negative
                    End If
                End If
            ElseIf prev = 0 Then
                ' -- [0] ===================================================================================
                If thiz > 0 Then       '  present sample is positive
                    If nexe > 0 Then     '  next sample is also positive
                        dstPoint(n) = udtSampleDescription.a_Positive
                    ElseIf nexe = 0 Then '  next sample is zero
                        dstPoint(n) = udtSampleDescription.a_Positive
                    Else        '  sequence: [0,+,N]
                        dstPoint(n) = udtSampleDescription.a_Positive
                    End If
                ElseIf thiz = 0 Then   '  present sample is zero
                    If nexe > 0 Then     '  [0,0,raising]
                        dstPoint(n) = udtSampleDescription.c_ZeroFlatlining
                    ElseIf nexe = 0 Then '  sequence: [0,0,0]
                        dstPoint(n) = udtSampleDescription.c_ZeroFlatlining
                    Else        '  sequence: [0,0,N]
                        dstPoint(n) = udtSampleDescription.c_ZeroFlatlining
                    End If
                Else        '  present sample is negative [0,N,x]
                    If nexe > 0 Then     '  [0,N,raising]
                        dstPoint(n) = udtSampleDescription.e_Negative
                    ElseIf nexe = 0 Then '  sequence: [0,N,0]
                        dstPoint(n) = udtSampleDescription.e_Negative
                    Else        '  sequence: [0,N,N]
                        dstPoint(n) = udtSampleDescription.e_Negative
                    End If
                End If
            Else
                ' -- [N] ===================================================================================
                If thiz > 0 Then       '  present sample is positive
                    If nexe > 0 Then     '  next sample is also positive
                        dstPoint(n) = udtSampleDescription.a_Positive
                    ElseIf nexe = 0 Then '  next sample is zero
                        dstPoint(n) = udtSampleDescription.a_Positive
                    Else        '  sequence: [N,+,N]
                        dstPoint(n) = udtSampleDescription.a_Positive
                    End If
                ElseIf thiz = 0 Then   '  present sample is zero
                    If nexe > 0 Then     '  [N,0,raising]
                        dstPoint(n) = udtSampleDescription.b_ZeroCrossingUpward
                        If booOnly3types = True Then dstPoint(n) = udtSampleDescription.e_Negative
                    ElseIf nexe = 0 Then '  sequence: [N,0,0]
                        dstPoint(n) = udtSampleDescription.c_ZeroFlatlining
                    Else        '  sequence: [N,0,N]
                        dstPoint(n) = udtSampleDescription.e_Negative
                    End If
                Else        '  present sample is negative [N,N,x]
                    If nexe > 0 Then     '  [N,N,raising]
                        dstPoint(n) = udtSampleDescription.e_Negative
                    ElseIf nexe = 0 Then '  sequence: [N,N,0]
                        dstPoint(n) = udtSampleDescription.e_Negative
                    Else        '  sequence: [N,N,N]
                        dstPoint(n) = udtSampleDescription.e_Negative
                    End If
                End If
            End If
        Next n
        ' The first point has no earlier neighbour, so its label uses only itself and the next
        ' sample of the channel.
        dstPoint(first) = dstPoint(first + 2)
        prev = srcSamples(first)
        If prev > 0 Then
            dstPoint(first) = udtSampleDescription.a_Positive
        ElseIf prev = 0 Then
            dstPoint(first) = udtSampleDescription.c_ZeroFlatlining
            thiz = srcSamples(first + 2)
            If thiz > 0 Then
                dstPoint(first) = udtSampleDescription.b_ZeroCrossingUpward
                If booOnly3types = True Then dstPoint(first) = udtSampleDescription.e_Negative
            ElseIf thiz = 0 Then
                dstPoint(first) = udtSampleDescription.c_ZeroFlatlining
            Else
                dstPoint(first) = udtSampleDescription.d_ZeroCrossingDownward
                If booOnly3types = True Then dstPoint(first) = udtSampleDescription.a_Positive
            End If
        Else
            dstPoint(first) = udtSampleDescription.e_Negative
        End If
        ' The last point uses itself and the previous sample of the channel; in an 8-sample buffer
        ' that is index 6 for the left channel and 7 for the right.
        dstPoint(UBound(dstPoint) - 1 + first) = dstPoint(UBound(dstPoint) - 3 + first)
        nexe = srcSamples(UBound(srcSamples) - 1 + first)
        If nexe > 0 Then
            dstPoint(UBound(dstPoint) - 1 + first) = udtSampleDescription.a_Positive
        ElseIf nexe = 0 Then
            dstPoint(UBound(dstPoint) - 1 + first) = udtSampleDescription.c_ZeroFlatlining
            thiz = srcSamples(UBound(srcSamples) - 3 + first)
            ' Here thiz is the sample before, so a positive one means the wave is falling.
            If thiz > 0 Then
                dstPoint(UBound(dstPoint) - 1 + first) = udtSampleDescription.d_ZeroCrossingDownward
                If booOnly3types = True Then dstPoint(UBound(dstPoint) - 1 + first) = udtSampleDescription.a_Positive
            ElseIf thiz = 0 Then
                dstPoint(UBound(dstPoint) - 1 + first) = udtSampleDescription.c_ZeroFlatlining
            Else
                dstPoint(UBound(dstPoint) - 1 + first) = udtSampleDescription.b_ZeroCrossingUpward
                If booOnly3types = True Then dstPoint(UBound(dstPoint) - 1 + first) = udtSampleDescription.e_Negative
            End If
        Else
            dstPoint(UBound(dstPoint) - 1 + first) = udtSampleDescription.e_Negative
        End If
        Return dstPoint
ErrorHandler:
        On Error Resume Next
        ' Assigning the function name sets the value returned when End Function is reached.
        fnDescribeSamples = New udtSampleDescription() {udtSampleDescription.c_ZeroFlatlining}
    End Function

End Module
