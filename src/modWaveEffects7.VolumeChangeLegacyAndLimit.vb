' Scales the volume of interleaved 16-bit sample buffers and caps their peaks, treating even
' indices as the left channel and odd indices as the right one. fnVolumeChangeLegacy either
' multiplies samples directly or, for gains above 1 with protection on, applies one factor per
' half-wave drawn from TableFactor. fnVolumeLimit uses the same half-wave segmentation to pull
' down only the half-waves whose peak exceeds a limit. Both work on a BlockCopy duplicate, so the
' caller's array is left unchanged, and both jitter their per-half-wave factor with Rnd. Any
' runtime error, and several unhandled cases, make either function return a one-element zero
' array.
Partial Module modWaveEffects7

    ''' <summary>
    ''' Returns a rescaled copy of srcSamples. A factor of 1 gives a plain copy, and a factor below
    ''' 1 multiplies every selected sample. Above 1, booUseProtection picks between a per-half-wave
    ''' factor capped by TableFactor and a plain multiply hard-clipped to [-32440, 32439]. uChannels
    ''' selects even, odd or all indices.
    ''' </summary>
    Public Function fnVolumeChangeLegacy(ByRef srcSamples() As Short, Optional ByVal dblFactor As Double = 1, Optional ByVal booUseProtection As Boolean = False, Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides) As Short()
        ' Any runtime error jumps to L2, which returns a one-element array instead of a partly
        ' processed buffer. This includes a product that does not fit in a Short.
        On Error GoTo L2

        Dim dstSamples() As Short
        ' When built, holds the scaled value of every possible Short sample v at index v + 32768,
        ' so its 65536 entries cover -32768..32767.
        Dim shtLookupTable() As Short
        Dim booTableBuilt As Boolean

        ' Every branch runs after this check, so even a factor of 1 or below 1 yields the
        ' one-element result when the table is not ready, though those paths never read
        ' TableFactor.
        If fnIsReadyTableFactor() = False Then GoTo L2

        Dim i, ii As Integer
        Dim x, n As Integer
        Dim y, z As Integer
        Dim shtHighest, shtLowest As Short
        Dim dblChunks As Double
        Dim rTotal As Double
        Dim sngFactor As Double
        Dim sngFloor As Short
        Dim sngCeiling As Short

        ii = UBound(srcSamples) + 1
        ReDim dstSamples(UBound(srcSamples))
        ' ByteLength counts two bytes per Short, so the whole buffer is duplicated and all later
        ' writes land only in dstSamples.
        Buffer.BlockCopy(srcSamples, 0, dstSamples, 0, Buffer.ByteLength(srcSamples))

        ' A NaN factor fails all three comparisons (= 1, < 1, > 1) and falls through to L2.
        If dblFactor = 1 Then 'if ever we get here ...
            fnVolumeChangeLegacy = dstSamples
            Exit Function
        End If

        ' Zero and negative factors also take this branch: 0 silences the selected samples and a
        ' negative factor flips their sign. Below -1 a large sample overflows, e.g. -2 × 20000 =
        ' -40000, which ends in L2.
        If dblFactor < 1 Then 'volume decline
            ReDim shtLookupTable(0)
            booTableBuilt = False
            'build the lookup table
            If UBound(srcSamples) > 200000 Then
                ReDim shtLookupTable(65535)
                For i = 0 To 65535
                    ' The Double-to-Short conversion rounds to the nearest value, ties to even.
                    ' With factor 0.5, index 0 (sample -32768) gives -16384, index 32769 (sample
                    ' 1) gives 0.5 → 0, and index 32771 (sample 3) gives 1.5 → 2.
                    shtLookupTable(i) = dblFactor * (i - 32768)
                Next
                booTableBuilt = True
            End If

            Select Case uChannels
                Case udtLxR.a_LeftOnly
                    If booTableBuilt Then
                        ' Left only visits even indices up to UBound - 1. With an odd element
                        ' count, the last even element at UBound is left at its copied value.
                        For i = 0 To UBound(dstSamples) - 1 Step 2
                            ' The sum is evaluated as Integer, so adding 32768 to -32768..32767
                            ' yields 0..65535 without Short overflow.
                            dstSamples(i) = shtLookupTable(dstSamples(i) + 32768)
                        Next
                    Else
                        For i = 0 To UBound(dstSamples) - 1 Step 2
                            dstSamples(i) = dblFactor * dstSamples(i)
                        Next
                    End If
                Case udtLxR.b_BothSides
                    If booTableBuilt Then
                        ' Both sides visits every index regardless of parity.
                        For i = 0 To UBound(dstSamples)
                            dstSamples(i) = shtLookupTable(dstSamples(i) + 32768)
                        Next
                    Else
                        For i = 0 To UBound(dstSamples)
                            dstSamples(i) = dblFactor * dstSamples(i)
                        Next
                    End If
                Case udtLxR.c_RightOnly
                    If booTableBuilt Then
                        ' Right only visits odd indices from 1 through UBound.
                        For i = 1 To UBound(dstSamples) Step 2
                            dstSamples(i) = shtLookupTable(dstSamples(i) + 32768)
                        Next
                    Else
                        For i = 1 To UBound(dstSamples) Step 2
                            dstSamples(i) = dblFactor * dstSamples(i)
                        Next
                    End If
                Case Else
                    ' An unrecognised channel value returns the one-element fallback.
                    GoTo L2
            End Select

            fnVolumeChangeLegacy = dstSamples
            Exit Function
        End If

        If dblFactor > 1 Then 'volume increase
            '////////////////////////////////////////////////////////// RECOVER IS ON
            If booUseProtection = True Then
                ' The two clamps keep dblChunks within [0.98823…, 0.99607…], and the current
                ' constant already lies inside that range. rTotal is its gap to 1 (about 0.00784),
                ' so dblChunks + rTotal * Rnd() lies in [dblChunks, 1) and trims a factor by under
                ' 0.8 percent.
                dblChunks = 0.9921568627450981
                If dblChunks < 0.9882352941176471 Then dblChunks = 0.9882352941176471
                If dblChunks > 0.996078431372549 Then dblChunks = 0.996078431372549
                rTotal = 1 - dblChunks

                Select Case uChannels
                    Case udtLxR.a_LeftOnly
                        ' Finds the first left-channel sign change, treating zero as non-negative.
                        ' Comparing y with y + 2 keeps both samples in the same channel. Stopping
                        ' at UBound - 3 keeps y + 2 on an even index no greater than UBound - 1.
                        z = -1
                        For y = 0 To UBound(dstSamples) - 3 Step 2
                            If dstSamples(y) < 0 Then
                                If dstSamples(y + 2) > -1 Then
                                    z = y + 2
                                    Exit For
                                End If
                            ElseIf dstSamples(y) > -1 Then
                                If dstSamples(y + 2) < 0 Then
                                    z = y + 2
                                    Exit For
                                End If
                            End If
                        Next
                        ' A left channel that never changes sign, or a buffer under four elements,
                        ' returns the one-element array rather than a copy.
                        If z < 0 Then GoTo L2

                        ' n marks where the current half-wave starts. Samples before z belong to
                        ' the partial first half-wave and are never scaled.
                        n = z
                        For y = z To UBound(dstSamples) - 3 Step 2
                            If dstSamples(y) < 0 Then
                                If dstSamples(y + 2) > -1 Then
                                    ' y is the last sample of a negative run because the next left
                                    ' sample is zero or positive, so n..x is exactly one
                                    ' half-wave.
                                    x = y
                                    ' Starting from 0 keeps the minimum at or below 0, so the
                                    ' TableFactor index stays within 0..32768.
                                    shtLowest = 0
                                    For i = n To x Step 2
                                        If dstSamples(i) < shtLowest Then
                                            shtLowest = dstSamples(i)
                                        End If
                                    Next
                                    ' The half-wave's peak, offset by 32768, selects its
                                    ' multiplier from TableFactor.
                                    sngFactor = TableFactor(shtLowest + 32768)

                                    ' The requested gain wins whenever it is smaller, and only a
                                    ' table value gets jittered. With dblFactor 2, a table value
                                    ' of 1.5 becomes e.g. 1.5 × 0.995 = 1.4925, while a table
                                    ' value of 3 yields exactly 2.
                                    If dblFactor < sngFactor Then
                                        sngFactor = dblFactor
                                    Else
                                        sngFactor = sngFactor * (dblChunks + rTotal * Rnd())
                                    End If

                                    ' One factor covers the whole half-wave, so its shape is
                                    ' scaled uniformly. A product outside the Short range raises
                                    ' an error and ends in L2.
                                    For i = n To x Step 2
                                        dstSamples(i) = sngFactor * dstSamples(i)
                                    Next
                                    ' The next half-wave begins right after x, so segments are
                                    ' contiguous. Samples after the last sign change stay unscaled
                                    ' because a half-wave is only closed when a following sign
                                    ' change is seen.
                                    n = x + 2
                                End If
                            ElseIf dstSamples(y) > -1 Then
                                If dstSamples(y + 2) < 0 Then
                                    x = y
                                    ' The run holds only zero or positive values, so -1 is
                                    ' replaced by its first sample and the index below stays
                                    ' within 32768..65535.
                                    shtHighest = -1

                                    For i = n To x Step 2
                                        If dstSamples(i) > shtHighest Then
                                            shtHighest = dstSamples(i)
                                        End If
                                    Next

                                    ' Positive peaks always read the upper half of TableFactor.
                                    sngFactor = TableFactor(shtHighest + 32768)

                                    If dblFactor < sngFactor Then
                                        sngFactor = dblFactor
                                    Else
                                        sngFactor = sngFactor * (dblChunks + rTotal * Rnd())
                                    End If

                                    For i = n To x Step 2
                                        dstSamples(i) = sngFactor * dstSamples(i)
                                    Next
                                    n = x + 2
                                End If
                            End If
                        Next

                    ' The left channel is processed first, then the right channel independently,
                    ' each with its own half-waves and factors.
                    Case udtLxR.b_BothSides
                        '-----------------------------------------------------LEFT
                        z = -1
                        For y = 0 To UBound(dstSamples) - 3 Step 2
                            If dstSamples(y) < 0 Then
                                If dstSamples(y + 2) > -1 Then
                                    z = y + 2
                                    Exit For
                                End If
                            ElseIf dstSamples(y) > -1 Then
                                If dstSamples(y + 2) < 0 Then
                                    z = y + 2
                                    Exit For
                                End If
                            End If
                        Next
                        ' Returning here discards nothing yet, but the right pass below can still
                        ' abandon the finished left channel.
                        If z < 0 Then GoTo L2

                        n = z
                        For y = z To UBound(dstSamples) - 3 Step 2
                            If dstSamples(y) < 0 Then
                                If dstSamples(y + 2) > -1 Then
                                    x = y
                                    shtLowest = 0
                                    For i = n To x Step 2
                                        If dstSamples(i) < shtLowest Then
                                            shtLowest = dstSamples(i)
                                        End If
                                    Next

                                    ' Same lookup as the left-only case; each half-wave gets a
                                    ' fresh Rnd draw, so equal peaks can receive slightly
                                    ' different factors.
                                    sngFactor = TableFactor(shtLowest + 32768)

                                    If dblFactor < sngFactor Then
                                        sngFactor = dblFactor
                                    Else
                                        sngFactor = sngFactor * (dblChunks + rTotal * Rnd())
                                    End If

                                    For i = n To x Step 2
                                        dstSamples(i) = sngFactor * dstSamples(i)
                                    Next
                                    n = x + 2
                                End If
                            ElseIf dstSamples(y) > -1 Then
                                If dstSamples(y + 2) < 0 Then
                                    x = y
                                    shtHighest = -1
                                    For i = n To x Step 2
                                        If dstSamples(i) > shtHighest Then
                                            shtHighest = dstSamples(i)
                                        End If
                                    Next
                                    sngFactor = TableFactor(shtHighest + 32768)

                                    If dblFactor < sngFactor Then
                                        sngFactor = dblFactor
                                    Else
                                        sngFactor = sngFactor * (dblChunks + rTotal * Rnd())
                                    End If

                                    For i = n To x Step 2
                                        dstSamples(i) = sngFactor * dstSamples(i)
                                    Next
                                    n = x + 2
                                End If
                            End If
                        Next

                        '-----------------------------------------------------RIGHT
                        z = -1
                        ' The right scan starts at index 1. The bound UBound - 2 keeps y + 2 on an
                        ' odd index no greater than UBound.
                        For y = 1 To UBound(dstSamples) - 2 Step 2
                            If dstSamples(y) < 0 Then
                                If dstSamples(y + 2) > -1 Then
                                    z = y + 2
                                    Exit For
                                End If
                            ElseIf dstSamples(y) > -1 Then
                                If dstSamples(y + 2) < 0 Then
                                    z = y + 2
                                    Exit For
                                End If
                            End If
                        Next
                        ' A right channel with no sign change discards the already scaled left
                        ' channel and returns the one-element array.
                        If z < 0 Then GoTo L2

                        n = z
                        For y = z To UBound(dstSamples) - 2 Step 2
                            If dstSamples(y) < 0 Then
                                If dstSamples(y + 2) > -1 Then
                                    x = y

                                    shtLowest = 0
                                    For i = n To x Step 2
                                        If dstSamples(i) < shtLowest Then
                                            shtLowest = dstSamples(i)
                                        End If
                                    Next

                                    ' A negative peak of -32768 reads index 0, the lowest entry
                                    ' TableFactor is asked for.
                                    sngFactor = TableFactor(shtLowest + 32768)

                                    If dblFactor < sngFactor Then
                                        sngFactor = dblFactor
                                    Else
                                        ' Jitter is drawn per half-wave, never per sample.
                                        sngFactor = sngFactor * (dblChunks + rTotal * Rnd())
                                    End If

                                    For i = n To x Step 2
                                        dstSamples(i) = sngFactor * dstSamples(i)
                                    Next
                                    n = x + 2
                                End If
                            ElseIf dstSamples(y) > -1 Then
                                If dstSamples(y + 2) < 0 Then
                                    x = y
                                    shtHighest = -1
                                    For i = n To x Step 2
                                        If dstSamples(i) > shtHighest Then
                                            shtHighest = dstSamples(i)
                                        End If
                                    Next
                                    sngFactor = TableFactor(shtHighest + 32768)

                                    If dblFactor < sngFactor Then
                                        sngFactor = dblFactor
                                    Else
                                        sngFactor = sngFactor * (dblChunks + rTotal * Rnd())
                                    End If

                                    For i = n To x Step 2
                                        dstSamples(i) = sngFactor * dstSamples(i)
                                    Next
                                    n = x + 2
                                End If
                            End If
                        Next

                    ' Mirrors the right half of the both-sides case; even indices keep their
                    ' copied values.
                    Case udtLxR.c_RightOnly
                        z = -1
                        For y = 1 To UBound(dstSamples) - 2 Step 2
                            If dstSamples(y) < 0 Then
                                If dstSamples(y + 2) > -1 Then
                                    z = y + 2
                                    Exit For
                                End If
                            ElseIf dstSamples(y) > -1 Then
                                If dstSamples(y + 2) < 0 Then
                                    z = y + 2
                                    Exit For
                                End If
                            End If
                        Next
                        If z < 0 Then GoTo L2

                        n = z
                        For y = z To UBound(dstSamples) - 2 Step 2
                            If dstSamples(y) < 0 Then
                                If dstSamples(y + 2) > -1 Then
                                    x = y
                                    shtLowest = 0
                                    For i = n To x Step 2
                                        If dstSamples(i) < shtLowest Then
                                            shtLowest = dstSamples(i)
                                        End If
                                    Next
                                    sngFactor = TableFactor(shtLowest + 32768)

                                    If dblFactor < sngFactor Then
                                        sngFactor = dblFactor
                                    Else
                                        sngFactor = sngFactor * (dblChunks + rTotal * Rnd())
                                    End If

                                    For i = n To x Step 2
                                        dstSamples(i) = sngFactor * dstSamples(i)
                                    Next
                                    n = x + 2
                                End If
                            ElseIf dstSamples(y) > -1 Then
                                If dstSamples(y + 2) < 0 Then
                                    x = y
                                    shtHighest = -1
                                    For i = n To x Step 2
                                        If dstSamples(i) > shtHighest Then
                                            shtHighest = dstSamples(i)
                                        End If
                                    Next
                                    sngFactor = TableFactor(shtHighest + 32768)

                                    If dblFactor < sngFactor Then
                                        sngFactor = dblFactor
                                    Else
                                        sngFactor = sngFactor * (dblChunks + rTotal * Rnd())
                                    End If

                                    For i = n To x Step 2
                                        dstSamples(i) = sngFactor * dstSamples(i)
                                    Next
                                    n = x + 2
                                End If
                            End If
                        Next

                    Case Else
                        ' An unrecognised channel value returns the one-element fallback.
                        GoTo L2
                End Select

                '/////////////////////////////////////////////////////////// RECOVER IS OFF
            Else
                ' With the factor capped at 255, the largest product is 32768 × 255 = 8,355,840,
                ' which fits in an Integer.
                If dblFactor > 255 Then dblFactor = 255

                ' The Integer holds the product before clipping, so results beyond the Short range
                ' are compared instead of raising an overflow.
                Dim tempValue As Integer
                ' The ceiling and floor sit inside the Short extremes, so every scaled sample ends
                ' up within [-32440, 32439].
                sngCeiling = 32439
                sngFloor = -32440
                ' This Select has no Case Else, so an unrecognised channel value returns the
                ' unscaled copy, unlike the protected branch.
                Select Case uChannels
                    Case udtLxR.a_LeftOnly
                        For i = 0 To UBound(dstSamples) - 1 Step 2
                            'Overflow NOT allowed (it shouldn't really be
                            tempValue = dstSamples(i)
                            ' The Double product is rounded on assignment to the Integer. For
                            ' example, 20000 × 2 = 40000 is clipped to 32439, while -100 × 3 =
                            ' -300 is kept.
                            tempValue = tempValue * dblFactor
                            If tempValue > sngCeiling Then
                                dstSamples(i) = sngCeiling
                            ElseIf tempValue < sngFloor Then
                                dstSamples(i) = sngFloor
                            Else
                                dstSamples(i) = tempValue
                            End If
                        Next

                    Case udtLxR.b_BothSides
                        For i = 0 To UBound(dstSamples)
                            tempValue = dstSamples(i)
                            tempValue = tempValue * dblFactor

                            If tempValue > sngCeiling Then
                                dstSamples(i) = sngCeiling
                            ElseIf tempValue < sngFloor Then
                                dstSamples(i) = sngFloor
                            Else
                                dstSamples(i) = tempValue
                            End If
                        Next

                    Case udtLxR.c_RightOnly
                        ' Odd indices only; even samples keep their copied values.
                        For i = 1 To UBound(dstSamples) Step 2
                            tempValue = dstSamples(i)
                            tempValue = tempValue * dblFactor
                            If tempValue > sngCeiling Then
                                dstSamples(i) = sngCeiling
                            ElseIf tempValue < sngFloor Then
                                dstSamples(i) = sngFloor
                            Else
                                dstSamples(i) = tempValue
                            End If
                        Next
                End Select
            End If

            ' Reached by both increase modes, including the protected mode when every channel had
            ' a sign change.
            fnVolumeChangeLegacy = dstSamples
            Exit Function
        End If

L2:
        ' Resume Next keeps the fallback itself from raising. ReDim to 0 leaves a single element
        ' holding 0.
        On Error Resume Next
        ReDim dstSamples(0)
        fnVolumeChangeLegacy = dstSamples
    End Function

    ''' <summary>
    ''' Returns a copy in which each half-wave whose peak exceeds the limit is scaled so its peak
    ''' lands just under that limit, while half-waves within the limit are untouched. The partial
    ''' half-waves before the first and after the last sign change of each processed channel are set
    ''' to zero.
    ''' </summary>
    Public Function fnVolumeLimit(ByRef srcSamples() As Short, Optional ByVal dblCeiling As Double = 1, Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides) As Short()
        ' Errors, including a limit that overflows Short, jump to L1 and return a one-element
        ' array.
        On Error GoTo L1

        Dim i, ii As Integer
        Dim x, n As Integer
        Dim y, z As Integer
        Dim shtLimitPos, shtLimitNeg As Short
        Dim shtHighest, shtLowest As Short
        Dim dblChunks As Double
        Dim rTotal As Double
        Dim sngFactor As Double
        Dim dstSamples() As Short

        ii = UBound(srcSamples) + 1
        ReDim dstSamples(UBound(srcSamples))
        Buffer.BlockCopy(srcSamples, 0, dstSamples, 0, Buffer.ByteLength(srcSamples))

        ' dblChunks first serves as headroom (the clamp leaves 0.96875 unchanged). With dblCeiling
        ' 1, the positive limit is 32767 × 0.96875 = 31742.97 → 31743 and the negative limit is
        ' -31744. A ceiling above about 1.032 overflows, e.g. 1.04 gives -33013.76, and ends in
        ' L1.
        dblChunks = 0.96875
        If dblChunks > 0.96875 Then dblChunks = 0.96875

        shtLimitPos = 32767 * dblChunks * dblCeiling
        shtLimitNeg = -32768 * dblChunks * dblCeiling
        ' dblChunks is reused here as the lower jitter bound, giving factors in [dblChunks, 1) as
        ' in fnVolumeChangeLegacy.
        dblChunks = 0.9921568627450981
        If dblChunks < 0.9882352941176471 Then dblChunks = 0.9882352941176471
        If dblChunks > 0.996078431372549 Then dblChunks = 0.996078431372549
        rTotal = 1 - dblChunks

        Select Case uChannels
            Case udtLxR.a_LeftOnly
                ' Finds the first left sign change with the same even-index scan, zero counting as
                ' non-negative.
                z = -1
                For y = 0 To UBound(dstSamples) - 3 Step 2
                    If dstSamples(y) < 0 Then
                        If dstSamples(y + 2) > -1 Then
                            z = y + 2
                            Exit For
                        End If
                    ElseIf dstSamples(y) > -1 Then
                        If dstSamples(y + 2) < 0 Then
                            z = y + 2
                            Exit For
                        End If
                    End If
                Next
                ' Without a left sign change the call returns the one-element array.
                If z < 0 Then GoTo L1

                ' z is at least 2 whenever a sign change was found, so the unmeasured partial
                ' first half-wave is always silenced.
                If z >= 2 Then
                    For y = 0 To z - 2 Step 2
                        dstSamples(y) = 0
                    Next
                End If

                ' Here x marks the half-wave start and n its end, the reverse of
                ' fnVolumeChangeLegacy.
                x = z
                For y = z To UBound(dstSamples) - 3 Step 2
                    If dstSamples(y) < 0 Then
                        If dstSamples(y + 2) > -1 Then
                            n = y
                            shtLowest = 0
                            For i = x To n Step 2
                                If dstSamples(i) < shtLowest Then
                                    shtLowest = dstSamples(i)
                                End If
                            Next

                            ' The factor is positive and below 1. With limit -31744 and peak
                            ' -32768 it is 0.96875, times a jitter of e.g. 0.995 gives 0.9639,
                            ' putting the peak near -31585.
                            If shtLowest < shtLimitNeg Then
                                sngFactor = shtLimitNeg / shtLowest
                                sngFactor = sngFactor * (dblChunks + rTotal * Rnd())
                                For i = x To n Step 2
                                    dstSamples(i) = sngFactor * dstSamples(i)
                                Next
                            End If

                            ' x advances whether or not the half-wave was scaled, so segments stay
                            ' contiguous.
                            x = n + 2
                        End If
                    ElseIf dstSamples(y) > -1 Then
                        If dstSamples(y + 2) < 0 Then
                            n = y
                            shtHighest = -1
                            For i = x To n Step 2
                                If dstSamples(i) > shtHighest Then
                                    shtHighest = dstSamples(i)
                                End If
                            Next

                            ' For example, limit 31743 and peak 32000 give 0.99197; with a jitter
                            ' of 0.998 that becomes 0.98999, moving the peak to about 31680.
                            If shtHighest > shtLimitPos Then
                                sngFactor = shtLimitPos / shtHighest
                                sngFactor = sngFactor * (dblChunks + rTotal * Rnd())
                                For i = x To n Step 2
                                    dstSamples(i) = sngFactor * dstSamples(i)
                                Next
                            End If

                            x = n + 2
                        End If
                    End If
                Next
                ' The unfinished last half-wave, from x to the final even index, cannot be
                ' measured whole and is zeroed.
                If x <= UBound(dstSamples) - 1 Then
                    For y = x To UBound(dstSamples) - 1 Step 2
                        dstSamples(y) = 0
                    Next
                End If

            ' Left is limited first, then right. A right channel without a sign change discards
            ' the finished left channel.
            Case udtLxR.b_BothSides
                z = -1
                For y = 0 To UBound(dstSamples) - 3 Step 2
                    If dstSamples(y) < 0 Then
                        If dstSamples(y + 2) > -1 Then
                            z = y + 2
                            Exit For
                        End If
                    ElseIf dstSamples(y) > -1 Then
                        If dstSamples(y + 2) < 0 Then
                            z = y + 2
                            Exit For
                        End If
                    End If
                Next
                If z < 0 Then GoTo L1

                If z >= 2 Then
                    For y = 0 To z - 2 Step 2
                        dstSamples(y) = 0
                    Next
                End If

                ' Same contiguous half-wave walk as the left-only case, starting at the first left
                ' sign change.
                x = z
                For y = z To UBound(dstSamples) - 3 Step 2
                    If dstSamples(y) < 0 Then
                        If dstSamples(y + 2) > -1 Then
                            n = y
                            shtLowest = 0
                            For i = x To n Step 2
                                If dstSamples(i) < shtLowest Then
                                    shtLowest = dstSamples(i)
                                End If
                            Next
                            ' Half-waves whose peak stays within the limit keep their samples
                            ' unchanged.
                            If shtLowest < shtLimitNeg Then
                                sngFactor = shtLimitNeg / shtLowest
                                sngFactor = sngFactor * (dblChunks + rTotal * Rnd())
                                For i = x To n Step 2
                                    dstSamples(i) = sngFactor * dstSamples(i)
                                Next
                            End If
                            x = n + 2
                        End If
                    ElseIf dstSamples(y) > -1 Then
                        If dstSamples(y + 2) < 0 Then
                            n = y
                            shtHighest = -1
                            For i = x To n Step 2
                                If dstSamples(i) > shtHighest Then
                                    shtHighest = dstSamples(i)
                                End If
                            Next
                            If shtHighest > shtLimitPos Then
                                sngFactor = shtLimitPos / shtHighest
                                sngFactor = sngFactor * (dblChunks + rTotal * Rnd())
                                For i = x To n Step 2
                                    dstSamples(i) = sngFactor * dstSamples(i)
                                Next
                            End If
                            x = n + 2
                        End If
                    End If
                Next
                ' Trailing left samples after the last sign change are zeroed, touching even
                ' indices only.
                If x <= UBound(dstSamples) - 1 Then
                    For y = x To UBound(dstSamples) - 1 Step 2
                        dstSamples(y) = 0
                    Next
                End If

                ' The right scan starts at 1 and stops at UBound - 2, keeping y + 2 on an odd
                ' index within bounds.
                z = -1
                For y = 1 To UBound(dstSamples) - 2 Step 2
                    If dstSamples(y) < 0 Then
                        If dstSamples(y + 2) > -1 Then
                            z = y + 2
                            Exit For
                        End If
                    ElseIf dstSamples(y) > -1 Then
                        If dstSamples(y + 2) < 0 Then
                            z = y + 2
                            Exit For
                        End If
                    End If
                Next
                If z < 0 Then GoTo L1

                ' z is at least 3 whenever a right sign change was found, so the odd samples
                ' before it are always zeroed.
                If z >= 3 Then
                    For y = 1 To z - 2 Step 2
                        dstSamples(y) = 0
                    Next
                End If

                x = z
                For y = z To UBound(dstSamples) - 2 Step 2
                    If dstSamples(y) < 0 Then
                        If dstSamples(y + 2) > -1 Then
                            n = y
                            shtLowest = 0
                            For i = x To n Step 2
                                If dstSamples(i) < shtLowest Then
                                    shtLowest = dstSamples(i)
                                End If
                            Next
                            ' The same limit test is applied to negative right-channel half-waves.
                            If shtLowest < shtLimitNeg Then
                                sngFactor = shtLimitNeg / shtLowest
                                sngFactor = sngFactor * (dblChunks + rTotal * Rnd())
                                For i = x To n Step 2
                                    dstSamples(i) = sngFactor * dstSamples(i)
                                Next
                            End If
                            x = n + 2
                        End If
                    ElseIf dstSamples(y) > -1 Then
                        If dstSamples(y + 2) < 0 Then
                            n = y
                            shtHighest = -1
                            For i = x To n Step 2
                                If dstSamples(i) > shtHighest Then
                                    shtHighest = dstSamples(i)
                                End If
                            Next
                            If shtHighest > shtLimitPos Then
                                sngFactor = shtLimitPos / shtHighest
                                sngFactor = sngFactor * (dblChunks + rTotal * Rnd())
                                For i = x To n Step 2
                                    dstSamples(i) = sngFactor * dstSamples(i)
                                Next
                            End If
                            x = n + 2
                        End If
                    End If
                Next
                ' x is odd here, so stepping by 2 through UBound zeroes only right-channel
                ' samples.
                If x <= UBound(dstSamples) Then
                    For y = x To UBound(dstSamples) Step 2
                        dstSamples(y) = 0
                    Next
                End If

            ' Mirrors the right half of the both-sides case; even indices keep their copied
            ' values.
            Case udtLxR.c_RightOnly
                z = -1
                For y = 1 To UBound(dstSamples) - 2 Step 2
                    If dstSamples(y) < 0 Then
                        If dstSamples(y + 2) > -1 Then
                            z = y + 2
                            Exit For
                        End If
                    ElseIf dstSamples(y) > -1 Then
                        If dstSamples(y + 2) < 0 Then
                            z = y + 2
                            Exit For
                        End If
                    End If
                Next
                ' Without a right sign change the call returns the one-element array.
                If z < 0 Then GoTo L1

                If z >= 3 Then
                    For y = 1 To z - 2 Step 2
                        dstSamples(y) = 0
                    Next
                End If

                x = z
                For y = z To UBound(dstSamples) - 2 Step 2
                    If dstSamples(y) < 0 Then
                        If dstSamples(y + 2) > -1 Then
                            n = y
                            shtLowest = 0
                            For i = x To n Step 2
                                If dstSamples(i) < shtLowest Then
                                    shtLowest = dstSamples(i)
                                End If
                            Next
                            If shtLowest < shtLimitNeg Then
                                sngFactor = shtLimitNeg / shtLowest
                                sngFactor = sngFactor * (dblChunks + rTotal * Rnd())
                                For i = x To n Step 2
                                    dstSamples(i) = sngFactor * dstSamples(i)
                                Next
                            End If
                            x = n + 2
                        End If
                    ElseIf dstSamples(y) > -1 Then
                        If dstSamples(y + 2) < 0 Then
                            n = y
                            shtHighest = -1
                            For i = x To n Step 2
                                If dstSamples(i) > shtHighest Then
                                    shtHighest = dstSamples(i)
                                End If
                            Next
                            If shtHighest > shtLimitPos Then
                                sngFactor = shtLimitPos / shtHighest
                                sngFactor = sngFactor * (dblChunks + rTotal * Rnd())
                                For i = x To n Step 2
                                    dstSamples(i) = sngFactor * dstSamples(i)
                                Next
                            End If
                            x = n + 2
                        End If
                    End If
                Next
                ' The unfinished last right half-wave is zeroed up to UBound.
                If x <= UBound(dstSamples) Then
                    For y = x To UBound(dstSamples) Step 2
                        dstSamples(y) = 0
                    Next
                End If

            Case Else
                ' An unrecognised channel value returns the one-element fallback.
                GoTo L1
        End Select
        fnVolumeLimit = dstSamples
        Exit Function

L1:
        On Error Resume Next
        ' Resume Next keeps the fallback from raising; the result holds a single 0.
        ReDim dstSamples(0)
        fnVolumeLimit = dstSamples
    End Function

End Module
