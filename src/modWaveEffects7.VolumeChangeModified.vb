Option Strict Off
Option Explicit On

Imports System
Partial Module modWaveEffects7

  ''' <summary>
  ''' Scales, limits or RMS-normalises 16-bit interleaved samples and returns a new array. The
  ''' caller's array is never written, even though it is passed ByRef. The flags are checked in the
  ''' order factor, limiter, RMS target, so the first True one wins; with none set, an unchanged
  ''' copy is returned.
  ''' </summary>
  Public Function fnVolumeChangeModified( _
        ByRef srcSamples As Short(), _
    Optional ByVal dblValue As Double = 1, _
    Optional ByVal booIsFactor As Boolean = True, _
    Optional ByVal booIsLimiter As Boolean = False, _
    Optional ByVal booIsRmsTarget As Boolean = False, _
    Optional ByVal intSampleRateHz As Integer = 44100, _
    Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides _
    ) As Short()
    'NOTES:
    'When booIsFactor = True, dblValue multiplies DCoffset-corrected sample values.
    '  IF dblValue > 1, then this procedure can cause clipping and distortion.
    'When booIsLimiter = True, dblValue is treated as a peak maximum for the output signal.
    '  dblValue is assumed to be positive = a peak maximum of negative sample values.
    'Outputs same number of samples as input.
    'Valid for stereo or mono WAVs.
    'For slave-channel samples remaining at their old values after the main-channel values were updated,
    'see procedure fnVolumeChange for one combination of the peak scan and volume change procedures.

    On Error GoTo IgnoringError

    ' Keeps the rate handed to fnPeakScan at 1 or more.
    If intSampleRateHz < 1 Then intSampleRateHz = 1

    Dim K As Integer = 0
    Dim J As Integer = 0
    Dim dblGain As Double = 0
    Dim dblGainSaturation As Double = 0
    ' This is 1/16, about -24 dB; in limiter mode a segment is never attenuated below this gain.
    Dim dblGainFloorLimit As Double = 0.0625
    Dim dblGainLimiterTarget As Double = 0
    Dim dblSrcRmsAll As Double = 0
    Dim uPeak() As udtPeak = New udtPeak(0) {}
    Dim uPeakL() As udtPeak = New udtPeak(0) {}
    Dim uPeakR() As udtPeak = New udtPeak(0) {}

    'begin by copying the in-out buffer to workspace:
    Dim srcSamples2(UBound(srcSamples)) As Short
    ' ByteLength counts bytes, two per Short, so the whole buffer is copied. All later writes go
    ' to this copy.
    System.Buffer.BlockCopy(srcSamples, 0, srcSamples2, 0, System.Buffer.ByteLength(srcSamples))

    'verify that the passed in value is a factor, a maximum or a target:
    If Not (booIsFactor) Then
      'if it isn't a factor (the original intention), find out if it is
      'a max or a target:
      If Not (booIsLimiter) Then
        If Not (booIsRmsTarget) Then
          'if it isn't a factor (the original default intention),
          'if it isn't Max or Target, then do nothing.
          Return srcSamples2
        End If
      End If
    End If

    'fall through == a flag argument was passed that directs us on to the appropriate volume procedure:
    'find out what kind of volume procedure we are supposed to execute here:
    If booIsFactor Then

      'are we changing wave volume by a factor?
      If dblValue = 1 Then
        'yes, we are changing volume by a factor of 1 = exactly no volume change:
        Return srcSamples2
      End If

      ' A negative factor also lands here. It skips both the table and the zero fast track, and
      ' the scaled samples change sign.
      If dblValue < 1 Then

        'we are changing volume by a factor less than 1 = lowering current volume of the wave:

        Dim Created65536WordLookupTable As Boolean = False
        Dim lookupTable(0 To 0) As Int16
        ' The table has 65536 entries, so it is built only when 0 < factor < 1 and the buffer
        ' holds at least 131072 words, twice the table size.
        If (dblValue > 0) And (UBound(srcSamples2) > 131070) Then
          'we want to lower volumeby <1 but no completely
          'and the array is large enough to warrant a precalculated lookup table:
          ReDim lookupTable(0 To 65535)
          For K = 0 To 65535
            ' Entry K holds the scaled value of sample K - 32768, and CShort rounds to nearest
            ' with ties to even. With factor 0.5, K = 0 gives -16384 and K = 32769 (sample 1)
            ' gives 0.
            lookupTable(K) = CShort((dblValue * (K - 32768)))
          Next K
          Created65536WordLookupTable = True
        End If

        ' Samples are interleaved: even indices are left, odd indices are right. The left-only
        ' loops stop at UBound - 1, so a trailing unpaired word at an even index is left as is.
        If uChannels = udtLxR.a_LeftOnly Then

          'multiply sample values by a factor of less than 1 = lowering volume of the wave:
          'decrease the volume of the left channel only here
          If dblValue = 0 Then
            'fast track:
            For K = 0 To UBound(srcSamples2) - 1 Step 2
              srcSamples2(K) = 0
            Next K
            Return srcSamples2
          End If

          If Created65536WordLookupTable Then
            For K = 0 To UBound(srcSamples2) - 1 Step 2
              ' Adding 32768, an Integer literal, makes the sum an Integer, so it cannot overflow
              ' a Short. It maps -32768..32767 onto table indices 0..65535 and must match the K -
              ' 32768 used to fill the table.
              srcSamples2(K) = lookupTable(srcSamples2(K) + 32768)
            Next K
            Return srcSamples2
          Else
            For K = 0 To UBound(srcSamples2) - 1 Step 2
              srcSamples2(K) = CShort(srcSamples2(K) * dblValue)
            Next K
            Return srcSamples2
          End If

        ElseIf uChannels = udtLxR.c_RightOnly Then

          'multiply sample values by a factor of less than 1 = lowering volume of the wave:
          'decrease the volume of the right channel only here
          If dblValue = 0 Then
            'fast track:
            For K = 1 To UBound(srcSamples2) Step 2
              srcSamples2(K) = 0
            Next K
            Return srcSamples2
          End If

          If Created65536WordLookupTable Then
            For K = 1 To UBound(srcSamples2) Step 2
              srcSamples2(K) = lookupTable(srcSamples2(K) + 32768)
            Next K
            Return srcSamples2
          Else
            For K = 1 To UBound(srcSamples2) Step 2
              srcSamples2(K) = CShort(srcSamples2(K) * dblValue)
            Next K
            Return srcSamples2
          End If

        Else 'If uChannels = 0 Then

          'multiply sample values by a factor of less than 1 = lowering volume of the wave:
          'decrease the volume of both channels here
          If dblValue = 0 Then
            'fast track:
            For K = 0 To UBound(srcSamples2)
              srcSamples2(K) = 0
            Next K
            Return srcSamples2
          End If

          If Created65536WordLookupTable Then
            For K = 0 To UBound(srcSamples2)
              srcSamples2(K) = lookupTable(srcSamples2(K) + 32768)
            Next K
          Else
            For K = 0 To UBound(srcSamples2)
              srcSamples2(K) = CShort(srcSamples2(K) * dblValue)
            Next K
          End If
          Return srcSamples2

        End If

      Else

        'we are INCREASING audio volume by a factor greater than 1,
        'which CAN cause severe distortion and clipping,
        'up to seriously damaging the signal:

        'prevent distortion by damaging all samples in a wave:
        'find a max peak in the target channel memory area:
        If uChannels = udtLxR.a_LeftOnly Then

          'multiply sample values by a factor of more than 1 = increasing volume of the wave:
          'increase the volume of the left channel only here
          uPeak = fnPeakScan(srcSamples2, intSampleRateHz, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)

          ' Element 0 of the scan result is not a segment; segments start at index 1. With no
          ' segment this branch ends without returning, control falls into IgnoringError, and an
          ' unchanged copy of the input comes back.
          If UBound(uPeak) >= 1 Then

            'now change the volume of the target channel, but only up to the last sample
            'that was verified to be OK via BuildLengthMap:
            For J = 1 To UBound(uPeak)
              dblGain = 1
              dblGainSaturation = 1
              If uPeak(J).d_yAbsMax <> 0 Then
                'When a PCM16 sample = 0 on both channels, the signal has an amplitude
                'of zero.
                dblGain = 1 / uPeak(J).d_yAbsMax
                ' A segment peak of exactly 1 gives gain 1, and the segment is left untouched.
                If dblGain <> 1 Then
                  ' A quiet segment is raised at most 16 times. With peak 0.01 and factor 4 the
                  ' gain stays 4, but with factor 40 it stops at 16.
                  If dblGain > 16 Then dblGain = 16
                  dblGainSaturation = dblValue          'setting a gain factor
                  If dblGainSaturation > dblGain Then dblGainSaturation = dblGain

                  ' The gain ends up as the smallest of dblValue, 1 / d_yAbsMax, 16 and 0.975 /
                  ' d_yAbsMax. Example: peak 0.5 and factor 3 give 2 from the peak, then 0.975 /
                  ' 0.5 = 1.95, so the segment peak lands at 0.975 of full scale.
                  If (uPeak(J).d_yAbsMax * dblGainSaturation) > 0.975 Then
                    dblGainSaturation = 0.975 / uPeak(J).d_yAbsMax
                  End If

                End If

                ' If the capped gain works out to 1, the segment is skipped.
                If dblGainSaturation <> 1 Then
                  ' Stepping by 2 stays on one channel only if a_xFrom has that channel's parity:
                  ' even for left, odd for right. Segment bounds come from fnPeakScan and are used
                  ' as they stand.
                  For K = uPeak(J).a_xFrom To uPeak(J).b_xTo Step 2
                    'While the actual scanning of samples to determine peaks is done using
                    'unsigned or absolute values,
                    'existing values in samples can remain in sign (+ or -) and in
                    'magnitudes less than or equal to the new max peak magnitude on that channel.
                    'Only on a brand-new sample would ALL of its PCM words be queried.
                    srcSamples2(K) = CShort((srcSamples2(K) * dblGainSaturation))
                  Next K
                End If

              End If

            Next J
            Return srcSamples2

          End If 'UBound(uPeak) >= 1

        ElseIf uChannels = udtLxR.c_RightOnly Then

          'multiply sample values by a factor of more than 1 = increasing volume of the wave:
          'increase the volume of the right channel only here
          uPeak = fnPeakScan(srcSamples2, intSampleRateHz, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)

          If UBound(uPeak) >= 1 Then

            'now change the volume of the target channel, but only up to the last sample
            'that was verified to be OK via BuildLengthMap:
            For J = 1 To UBound(uPeak)
              dblGain = 1
              dblGainSaturation = 1
              If uPeak(J).d_yAbsMax <> 0 Then
                'When a PCM16 sample = 0 on both channels, the signal has an amplitude
                'of zero.
                dblGain = 1 / uPeak(J).d_yAbsMax
                If dblGain <> 1 Then
                  If dblGain > 16 Then dblGain = 16
                  dblGainSaturation = dblValue          'setting a gain factor
                  If dblGainSaturation > dblGain Then dblGainSaturation = dblGain

                  If (uPeak(J).d_yAbsMax * dblGainSaturation) > 0.975 Then
                    dblGainSaturation = 0.975 / uPeak(J).d_yAbsMax
                  End If

                End If

                If dblGainSaturation <> 1 Then
                  For K = uPeak(J).a_xFrom To uPeak(J).b_xTo Step 2
                    'While the actual scanning of samples to determine peaks is done using
                    'unsigned or absolute values,
                    'existing values in samples can remain in sign (+ or -) and in
                    'magnitudes less than or equal to the new max peak magnitude on that channel.
                    'Only on a brand-new sample would ALL of its PCM words be queried.
                    srcSamples2(K) = CShort((srcSamples2(K) * dblGainSaturation))
                  Next K
                End If
              End If

            Next J
            Return srcSamples2

          End If 'UBound(uPeak) >= 1

        Else 'If uChannels = 0 Then

          'multiply sample values by a factor of more than 1 = increasing volume of the wave:
          'increase the volume of both channels here
          uPeak = fnPeakScan(srcSamples2, intSampleRateHz, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)

          ' Each channel is scanned and scaled on its own, so left and right may be raised by
          ' different gains in each segment. The right scan runs on the buffer after the left
          ' words were changed.
          If UBound(uPeak) > 0 Then

            'now change the volume of the target channel, but only up to the last sample
            'that was verified to be OK via BuildLengthMap:
            For J = 1 To UBound(uPeak)
              dblGain = 1
              dblGainSaturation = 1
              If uPeak(J).d_yAbsMax <> 0 Then
                'When a PCM16 sample = 0 on both channels, the signal has an amplitude
                'of zero.
                dblGain = 1 / uPeak(J).d_yAbsMax
                If dblGain <> 1 Then
                  If dblGain > 16 Then dblGain = 16
                  dblGainSaturation = dblValue          'setting a gain factor
                  If dblGainSaturation > dblGain Then dblGainSaturation = dblGain

                  If (uPeak(J).d_yAbsMax * dblGainSaturation) > 0.975 Then
                    dblGainSaturation = 0.975 / uPeak(J).d_yAbsMax
                  End If

                End If

                If dblGainSaturation <> 1 Then
                  For K = uPeak(J).a_xFrom To uPeak(J).b_xTo Step 2
                    'While the actual scanning of samples to determine peaks is done using
                    'unsigned or absolute values,
                    'existing values in samples can remain in sign (+ or -) and in
                    'magnitudes less than or equal to the new max peak magnitude on that channel.
                    'Only on a brand-new sample would ALL of its PCM words be queried.
                    srcSamples2(K) = CShort((srcSamples2(K) * dblGainSaturation))
                  Next K
                End If
              End If

            Next J
          End If

          uPeak = fnPeakScan(srcSamples2, intSampleRateHz, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)

          If UBound(uPeak) > 0 Then

            'now change the volume of the target channel, but only up to the last sample
            'that was verified to be OK via BuildLengthMap:
            For J = 1 To UBound(uPeak)
              dblGain = 1
              dblGainSaturation = 1
              If uPeak(J).d_yAbsMax <> 0 Then
                'When a PCM16 sample = 0 on both channels, the signal has an amplitude
                'of zero.
                dblGain = 1 / uPeak(J).d_yAbsMax
                If dblGain <> 1 Then
                  If dblGain > 16 Then dblGain = 16
                  dblGainSaturation = dblValue          'setting a gain factor
                  If dblGainSaturation > dblGain Then dblGainSaturation = dblGain

                  If (uPeak(J).d_yAbsMax * dblGainSaturation) > 0.975 Then
                    dblGainSaturation = 0.975 / uPeak(J).d_yAbsMax
                  End If

                End If

                If dblGainSaturation <> 1 Then
                  For K = uPeak(J).a_xFrom To uPeak(J).b_xTo Step 2
                    'While the actual scanning of samples to determine peaks is done using
                    'unsigned or absolute values,
                    'existing values in samples can remain in sign (+ or -) and in
                    'magnitudes less than or equal to the new max peak magnitude on that channel.
                    'Only on a brand-new sample would ALL of its PCM words be queried.
                    srcSamples2(K) = CShort((srcSamples2(K) * dblGainSaturation))
                  Next K
                End If
              End If

            Next J

          End If 'UBound(uPeak) > 0

          Return srcSamples2

        End If 'If uChannels = 1 Then

      End If 'dblValue < 1 Then

    'end of "lowering volume - increasing volume" section
    'dblValue is NOT a volume factor here
    ElseIf booIsLimiter Then

      'change lowest volume factor here according to field testing on April 20 2013:
      'dblGainFloorLimit = 0.00390625 = 48dB loudness suppression (!)
      'dblGainFloorLimit = 0.0156250  = 36dB
      'dblGainFloorLimit = 0.0625     = 24dB
      'dblGainFloorLimit = 0.25       = 12dB

      If dblValue >= 1 Then
        ' A peak target at or above 1 needs no limiting, so the copy is returned unchanged.
        Return srcSamples2
      End If

      If dblValue <= 0 Then
        ' A non-positive target silences the selected channels through factor mode with factor 0.
        ' The nested call goes only one level deep because it passes booIsFactor = True.
        Return fnVolumeChangeModified(srcSamples2, 0, True, False, False, intSampleRateHz, uChannels)
      End If

      dblGainLimiterTarget = dblGainFloorLimit

      If uChannels = udtLxR.a_LeftOnly Then

        'limit the maximum volume of the left channel only here
        uPeakL = fnPeakScan(srcSamples2, intSampleRateHz, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)

        If UBound(uPeakL) >= 1 Then

          'limiter-mode volume change (avoiding clipping and distortion:
          For J = 1 To UBound(uPeakL)

            ' Only segments whose peak exceeds dblValue are lowered (gain < 1). Example: target
            ' 0.5 and peak 0.8 give gain 0.625 and a new peak of 0.5. With target 0.02 and peak
            ' 0.9, the gain of 0.022 is raised to the 0.0625 floor, so that segment ends at about
            ' 0.056, still above target.
            If uPeakL(J).d_yAbsMax <> 0 Then
              'When a PCM16 sample = 0 on both channels, the signal has an amplitude
              'of zero.
              dblGain = dblValue / uPeakL(J).d_yAbsMax
              'now change the gain limit on the target channel, but only up to the last sample
              'that was verified to be OK via BuildLengthMap:
              If dblGain < 1 Then
                If dblGain < dblGainLimiterTarget Then dblGain = dblGainLimiterTarget
                For K = uPeakL(J).a_xFrom To uPeakL(J).b_xTo Step 2
                  'While the actual scanning of samples to determine peaks is done using
                  'unsigned or absolute values,
                  'existing values in samples can remain in sign (+ or -) and in
                  'magnitudes less than or equal to the new max peak magnitude on that channel.
                  'Only on a brand-new sample would ALL of its PCM words be queried.
                  srcSamples2(K) = CShort((srcSamples2(K) * dblGain))
                Next K
              End If
            End If
          Next J

          Return srcSamples2

        End If 'UBound(uPeakL) >= 1

      ElseIf uChannels = udtLxR.c_RightOnly Then

        'limit the maximum volume of the right channel only here
        uPeakR = fnPeakScan(srcSamples2, intSampleRateHz, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)

        If UBound(uPeakR) >= 1 Then

          'volume change (avoiding clipping and distortion:
          For J = 1 To UBound(uPeakR)

            If uPeakR(J).d_yAbsMax <> 0 Then
              'When a PCM16 sample = 0 on both channels, the signal has an amplitude
              'of zero.
              dblGain = dblValue / uPeakR(J).d_yAbsMax
              'now change the gain limit on the target channel, but only up to the last sample
              'that was verified to be OK via BuildLengthMap:
              If dblGain < 1 Then
                If dblGain < dblGainLimiterTarget Then dblGain = dblGainLimiterTarget
                For K = uPeakR(J).a_xFrom To uPeakR(J).b_xTo Step 2
                  'While the actual scanning of samples to determine peaks is done using
                  'unsigned or absolute values,
                  'existing values in samples can remain in sign (+ or -) and in
                  'magnitudes less than or equal to the new max peak magnitude on that channel.
                  'Only on a brand-new sample would ALL of its PCM words be queried.
                  srcSamples2(K) = CShort((srcSamples2(K) * dblGain))
                Next K
              End If
            End If
          Next J

          Return srcSamples2

        End If

      Else 'If uChannels = 0 Then

        'limit the maximum volume of both the left and right channels here
        uPeakL = fnPeakScan(srcSamples2, intSampleRateHz, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)

        ' As in factor mode, the left channel is limited first and the right channel is scanned
        ' afterwards; each keeps its own per-segment gains.
        If UBound(uPeakL) > 0 Then

          'limiter-mode volume change (avoiding clipping and distortion:
          For J = 1 To UBound(uPeakL)

            If uPeakL(J).d_yAbsMax <> 0 Then
              'When a PCM16 sample = 0 on both channels, the signal has an amplitude
              'of zero.
              dblGain = dblValue / uPeakL(J).d_yAbsMax
              'now change the gain limit on the target channel, but only up to the last sample
              'that was verified to be OK via BuildLengthMap:
              If dblGain < 1 Then
                If dblGain < dblGainLimiterTarget Then dblGain = dblGainLimiterTarget
                For K = uPeakL(J).a_xFrom To uPeakL(J).b_xTo Step 2
                  'While the actual scanning of samples to determine peaks is done using
                  'unsigned or absolute values,
                  'existing values in samples can remain in sign (+ or -) and in
                  'magnitudes less than or equal to the new max peak magnitude on that channel.
                  'Only on a brand-new sample would ALL of its PCM words be queried.
                  srcSamples2(K) = CShort((srcSamples2(K) * dblGain))
                Next K
              End If
            End If
          Next J
        End If

        uPeakR = fnPeakScan(srcSamples2, intSampleRateHz, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)

        If UBound(uPeakR) > 0 Then

          'limiter-mode volume change (avoiding clipping and distortion:
          For J = 1 To UBound(uPeakR)

            If uPeakR(J).d_yAbsMax <> 0 Then
              'When a PCM16 sample = 0 on both channels, the signal has an amplitude
              'of zero.
              dblGain = dblValue / uPeakR(J).d_yAbsMax
              'now change the gain limit on the target channel, but only up to the last sample
              'that was verified to be OK via BuildLengthMap:
              If dblGain < 1 Then
                If dblGain < dblGainLimiterTarget Then dblGain = dblGainLimiterTarget
                For K = uPeakR(J).a_xFrom To uPeakR(J).b_xTo Step 2
                  'While the actual scanning of samples to determine peaks is done using
                  'unsigned or absolute values,
                  'existing values in samples can remain in sign (+ or -) and in
                  'magnitudes less than or equal to the new max peak magnitude on that channel.
                  'Only on a brand-new sample would ALL of its PCM words be queried.
                  srcSamples2(K) = CShort((srcSamples2(K) * dblGain))
                Next K
              End If
            End If

          Next J

        End If

        Return srcSamples2

      End If 'If uChannels = 1 Then

    Else

      ' A non-positive RMS target silences the selected channels.
      If dblValue <= 0 Then
        Return fnVolumeChangeModified(srcSamples2, 0, True, False, False, intSampleRateHz, uChannels)
      End If

      'change the volume of the wave to a target rms percentage
      'clip it at some safe level here when a higher gain figure is requested:
      dblGainSaturation = fnMathDbToPcent(MaxSensibleRmsDb)
      ' A target above the level derived from MaxSensibleRmsDb is lowered to that level.
      If dblValue > dblGainSaturation Then
        dblValue = dblGainSaturation
      End If

      'Start assuming that there are matching numbers of samples on each channel.
      dblSrcRmsAll = 0
      Dim dblSrcRmsL As Double = 0
      Dim dblSrcRmsR As Double = 0
      Dim dblSrcRmsLSsq As Double = 0 'OK, as sum of squares.
      Dim dblSrcRmsRSsq As Double = 0 'OK, as sum of squares.

      If uChannels = udtLxR.a_LeftOnly Then

        'fetch the current RMS figure from a high-resolution scan of the left channel only here
        uPeakL = fnPeakScan(srcSamples2, intSampleRateHz, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)

        ' Without any segment the RMS is not read, and the input comes back unchanged via
        ' IgnoringError.
        If UBound(uPeakL) < 1 Then
          GoTo IgnoringError
        End If
        ' Element 0's f_yRms is taken as the channel's current RMS, and the target / RMS ratio
        ' then goes through factor mode. Example: target 0.1 and RMS 0.05 give factor 2. A factor
        ' above 1 is held back per segment, so the final RMS can stay below target.
        dblSrcRmsL = uPeakL(0).f_yRms

        If dblSrcRmsL > 0 Then
          If dblValue < dblSrcRmsL Then
            Return fnVolumeChangeModified(srcSamples2, dblValue / dblSrcRmsL, True, False, False, intSampleRateHz, udtLxR.a_LeftOnly)
          Else
            Return fnVolumeChangeModified(srcSamples2, dblValue / dblSrcRmsL, True, False, False, intSampleRateHz, udtLxR.a_LeftOnly)
          End If
        Else
          ' A channel with RMS of 0 or less is set to silence.
          Return fnVolumeChangeModified(srcSamples2, 0, True, False, False, intSampleRateHz, udtLxR.a_LeftOnly)
        End If

      ElseIf uChannels = udtLxR.c_RightOnly Then

        'fetch the current RMS figure from a high-resolution scan of the right channel only here
        uPeakR = fnPeakScan(srcSamples2, intSampleRateHz, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)

        If UBound(uPeakR) < 1 Then
          GoTo IgnoringError
        End If
        dblSrcRmsR = uPeakR(0).f_yRms

        If dblSrcRmsR > 0 Then
          If dblValue < dblSrcRmsR Then
            Return fnVolumeChangeModified(srcSamples2, dblValue / dblSrcRmsR, True, False, False, intSampleRateHz, udtLxR.c_RightOnly)
          Else
            Return fnVolumeChangeModified(srcSamples2, dblValue / dblSrcRmsR, True, False, False, intSampleRateHz, udtLxR.c_RightOnly)
          End If
        Else
          Return fnVolumeChangeModified(srcSamples2, 0, True, False, False, intSampleRateHz, udtLxR.c_RightOnly)
        End If

      Else 'If uChannels = 0 Then

        'fetch current RMS figures from a high-resolution scan of both left and right channel here
        'also cannot assume that there is an equal number of samples on each channel
        'or that whatever "dirt" that is there from that distortion that no one hears
        'enters the equation here.
        uPeakL = fnPeakScan(srcSamples2, intSampleRateHz, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)
        dblSrcRmsL = 0
        ' A channel scan with no segments counts as RMS 0.
        If UBound(uPeakL) > 0 Then dblSrcRmsL = uPeakL(0).f_yRms

        uPeakR = fnPeakScan(srcSamples2, intSampleRateHz, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)
        dblSrcRmsR = 0
        If UBound(uPeakR) > 0 Then dblSrcRmsR = uPeakR(0).f_yRms

        ' When both channels read 0 the input is returned unchanged, unlike the single-channel
        ' branches, which zero the channel.
        If dblSrcRmsL <= 0 And dblSrcRmsR <= 0 Then
          Return srcSamples2
        End If

        'Let these scan values pass the larger of the two channels through if they can vary
        'from channel to channel:
        dblSrcRmsAll = 0
        ' One factor, taken from the louder channel, is applied to both. The louder channel
        ' reaches the target and the quieter one keeps its level relative to it while the factor
        ' is below 1; above 1, the per-segment guards act on each channel separately.
        If dblSrcRmsL >= dblSrcRmsR Then
          dblSrcRmsAll = dblSrcRmsL
        Else
          dblSrcRmsAll = dblSrcRmsR
        End If

        If dblSrcRmsAll <= 0 Then Return srcSamples2

        If dblValue < dblSrcRmsAll Then
          If dblValue <= 0 Then
            Return fnVolumeChangeModified(srcSamples2, 0, True, False, False, intSampleRateHz, udtLxR.b_BothSides)
          Else
            Return fnVolumeChangeModified(srcSamples2, dblValue / dblSrcRmsAll, True, False, False, intSampleRateHz, udtLxR.b_BothSides)
          End If
        Else
          Return fnVolumeChangeModified(srcSamples2, dblValue / dblSrcRmsAll, True, False, False, intSampleRateHz, udtLxR.b_BothSides)
        End If

      End If

    End If

    'error condition OR cannot decode requested volume change change mode
IgnoringError:
    ' Reached on any runtime error and also when a branch falls through. The result is rebuilt
    ' from srcSamples, so any partial changes made in srcSamples2 are discarded. An input shorter
    ' than two words comes back as a single 0.
    On Error Resume Next
    Dim srcSamples3(0 To 0) As Short
    If UBound(srcSamples) > 0 Then
      ReDim srcSamples3(UBound(srcSamples))
      System.Buffer.BlockCopy(srcSamples, 0, srcSamples3, 0, System.Buffer.ByteLength(srcSamples))
    End If
    Return srcSamples3

  End Function

End Module
