''' <summary>
''' Position, output file and cross-fade reserve live in fields, so one instance serves a single
''' read stream and a single write stream at a time.
''' </summary>
Public Class clsWaveFileBuffer7
    Private bufferSeconds As Double
    Private infoOpen As modWaveFile7.udtWaveFileInformation
    Private infoSave As modWaveFile7.udtWaveFileInformation
    Private infoBitdepthRead As modWaveConvert7.enuBitDepth
    Private infoChannelsRead As modWaveConvert7.enuChannels
    Private infoBitdepthWrite As modWaveConvert7.enuBitDepth
    Private infoChannelsWrite As modWaveConvert7.enuChannels
    Private posReadFromA As Integer
    Private posReadToA As Integer
    Private buffSizeRead As Integer
    Private buffersRead As Integer
    Private buffReadBytesA() As Byte
    Private buffReserveShortA() As Short
    Private buffSecondHalf() As Short
    Private buffReadShortA() As Short
    Private buffReadShortB() As Short
    Private buffWriteBytes() As Byte
    Private buffMixShortAB() As Short

    'Buffer file.
    Public Sub fnBuff_BufferSeconds_Set(Optional ByVal NewValue As Double = 10)
        ' Zero, negative or failing values fall back to 10 seconds.
        On Error GoTo ErrorHandler

        If NewValue > 0 Then
            bufferSeconds = NewValue
            Exit Sub
        End If
ErrorHandler:
        On Error Resume Next
        bufferSeconds = 10
    End Sub
    Public Function fnBuff_BufferSeconds_Get() As Double
        On Error GoTo ErrorHandler

        Return bufferSeconds
ErrorHandler:
        On Error Resume Next
        Return 0
    End Function

    Public Function fnBuff_BufferGet_Mix(Optional ByRef ProgressPercent As Double = 0, Optional ByVal PathOpen As String = "") As Short()
        On Error GoTo ErrorHandler

        'Objective: To get total buffer.

        'Initialize the buffer.
        If bufferSeconds <= 0 Then
            Call fnBuff_BufferSeconds_Set()
        End If

        ' A progress of 0 or less forgets the open path, so passing 0 with the same path restarts
        ' from the beginning.
        If ProgressPercent <= 0 Then
            infoOpen.hFilePath = ""
        End If

        'Only if new open.
        If PathOpen = "" = False Then

            'Only if both files were successfully opened.
            If PathOpen = infoOpen.hFilePath = False Then
                ProgressPercent = 0
                infoOpen.hFilePath = PathOpen

                'Store file into the ram.
                buffReadBytesA = fnGetFileToRam(infoOpen, 0, 0, False)

                'Never allow it to halve any file.
                If bufferSeconds > infoOpen.eLengthInSeconds / 3 Then
                    bufferSeconds = infoOpen.eLengthInSeconds / 3
                End If

                'Read setting.
                buffersRead = Math.Round(infoOpen.eLengthInSeconds / bufferSeconds, 0)
                If buffersRead < 1 Then buffersRead = 1
                ' Chunk sizes are multiples of 96 bytes, which every accepted frame size (1, 2, 3,
                ' 4, 6 or 8 bytes) divides evenly, so no chunk starts mid-frame.
                buffSizeRead = (infoOpen.gTotalAudioBytes \ buffersRead \ 96) * 96

                'Fix to encompass entire sample.
                If (buffSizeRead * buffersRead) < infoOpen.gTotalAudioBytes Then
                    buffSizeRead = ((infoOpen.gTotalAudioBytes \ buffersRead \ 96) + 1) * 96
                End If

                'Fix for equality.
                If (buffersRead * buffSizeRead) = infoOpen.gTotalAudioBytes Then
                    ' When chunks would tile the data exactly, one 96-byte block is taken off each
                    ' chunk.
                    buffSizeRead -= 96
                End If

                'Remember this for overlap with half a file.
                posReadFromA = 1 - (buffSizeRead \ 2)

                If buffSizeRead < 96 Then GoTo ErrorHandler
                'Must read and keep a reserve to makeup the difference smoothly.

                'Set constants if necessary.
                Select Case infoOpen.aNumberOfChannels
                    Case 1
                        infoChannelsRead = enuChannels.a_Mono
                    Case 2
                        infoChannelsRead = enuChannels.b_Stereo
                    Case Else
                        'Possibly undocumented.
                        'Not supported.
                        GoTo ErrorHandler
                End Select
                Select Case infoOpen.cSignificantBitsPerSample
                    Case 8
                        infoBitdepthRead = enuBitDepth.a_08_Bit
                    Case 16
                        infoBitdepthRead = enuBitDepth.b_16_Bit
                    Case 24
                        infoBitdepthRead = enuBitDepth.c_24_Bit
                    Case 32
                        infoBitdepthRead = enuBitDepth.d_32_Bit
                    Case Else
                        'Not supported.
                        GoTo ErrorHandler
                End Select
            End If
        End If

        'Set new read positions.
        posReadFromA += buffSizeRead \ 2

        'End reached.
        If posReadFromA > infoOpen.gTotalAudioBytes Then
            ProgressPercent = 1
            GoTo ErrorHandler
        End If
        posReadToA = posReadFromA + buffSizeRead - 1

        'Read buffers if necessary.
        buffReadBytesA = fnGetFileToRam(infoOpen, posReadFromA, posReadToA, True)

        'Convert buffers if necessary.
        buffReadShortA = fnConvertTo16x2(buffReadBytesA, infoBitdepthRead, infoChannelsRead)

        'Return progress status.
        ProgressPercent = posReadToA / infoOpen.gTotalAudioBytes
        fnBuff_BufferGet_Mix = buffReadShortA
        If ProgressPercent > 1 Then ProgressPercent = 1

        ' Reads of fewer than two Shorts also fall through to the one-element result.
        If UBound(buffReadShortA) >= 1 Then Exit Function

ErrorHandler:
        On Error Resume Next
        ReDim fnBuff_BufferGet_Mix(0)
    End Function

    Public Function fnBuff_BufferPut_Mix(ByRef Samples() As Short, Optional ByVal PathSave As String = "", Optional ByVal Bitdepth As Short = 16, Optional ByVal Channels As Short = 2, Optional ByVal SampleRate As Integer = 44100) As Integer
        On Error GoTo ErrorHandler
        'Objective: To continuously write each buffer to file.  Then close at the end.

        Dim [iS] As Integer 'Integer Sample Position as iterator.

        'Initialize the buffer & file.
        If bufferSeconds <= 0 Then
            Call fnBuff_BufferSeconds_Set()
        End If
        ' A one-element reserve makes the first real chunk take the first branch, also for the
        ' first chunk of a new file.
        If IsDimensioned(buffReserveShortA) = False Or (PathSave <> "" And PathSave <> infoSave.hFilePath) Then ReDim buffReserveShortA(0)

        'Window the sample beginning.
        If UBound(buffReserveShortA) < UBound(Samples) Then
            'New samples exceeds the reserve.  Save reserve.
            buffReserveShortA = fnHanning(Samples, udtLxR.b_BothSides) 'They are gathering reserve.
            ' On the first call, or for a chunk longer than any before, the windowed chunk becomes
            ' the reserve. Only the raw first half is written, because its second half must wait
            ' for the next chunk to overlap it. With 8 Shorts in, 4 are written.
            Dim buffFirstHalf(0) As Short
            ReDim buffFirstHalf((UBound(Samples) + 1) \ 2 - 1)
            Buffer.BlockCopy(Samples, 0, buffFirstHalf, 0, Buffer.ByteLength(Samples) \ 2)
            fnBuff_BufferPut_Mix = fnBuff_BufferPut(buffFirstHalf, PathSave, Bitdepth, Channels, SampleRate)
            Exit Function
        ElseIf UBound(buffReserveShortA) = UBound(Samples) Then
            'Old reserve equals new sample.  Mix reserve and sample.  Save reserve.
            'Must save reserve to empty file.
            'Likely a short file.
            ReDim buffSecondHalf((UBound(Samples) + 1) \ 2 - 1)
            ' The raw second half is kept for when a later chunk is no longer than half a chunk.
            Buffer.BlockCopy(Samples, Buffer.ByteLength(Samples) \ 2, buffSecondHalf, 0, Buffer.ByteLength(buffSecondHalf))

            'Mix reserve and sample.
            Dim shortMixBuff() As Short = fnHanning(Samples, udtLxR.b_BothSides)
            Dim iHalfUB As Integer = (UBound(buffReserveShortA) + 1) \ 2
            ReDim buffMixShortAB(iHalfUB - 1)
            For [iS] = 0 To UBound(buffMixShortAB)
                ' The reserve's second half and the new windowed chunk's first half cover the same
                ' audio, because fnBuff_BufferGet_Mix advances by half a chunk. Output therefore
                ' runs half a chunk behind input.
                buffMixShortAB([iS]) = buffReserveShortA([iS] + iHalfUB) + shortMixBuff([iS])
            Next [iS]
            ' The new windowed chunk replaces the reserve. Lengths are equal here, so BlockCopy
            ' overwrites all of it.
            Buffer.BlockCopy(shortMixBuff, 0, buffReserveShortA, 0, Buffer.ByteLength(shortMixBuff))
            fnBuff_BufferPut_Mix = fnBuff_BufferPut(buffMixShortAB, PathSave, Bitdepth, Channels, SampleRate)
            Exit Function

        ElseIf UBound(buffReserveShortA) > UBound(Samples) Then
            'Old reserve exceeds new samples.  Save portion from new samples. Mix reserve and sample.
            Dim newSamplesActual As Integer = UBound(buffReserveShortA) + 1
            Dim newSamples As Integer = UBound(Samples) + 1
            ' This is the final, shorter chunk. Example: a reserve of 8 Shorts and 6 new ones
            ' gives 6 - 4 = 2 samples that no overlap covers, and those 2 are written raw after
            ' the mix.
            Dim newSamplesSave As Integer = newSamples - (newSamplesActual \ 2)
            Dim iPosSave As Integer
            Dim ibDestLen As Integer
            Dim iRS As Integer

            If newSamplesSave > 0 Then
                'Save portion from new samples.
                Dim buffSave() As Short
                ReDim buffSave(newSamplesSave - 1)
                ibDestLen = Buffer.ByteLength(buffSave)
                iRS = UBound(buffSave) - newSamplesSave + 1
                iPosSave = Buffer.ByteLength(Samples) - ibDestLen
                Buffer.BlockCopy(Samples, iPosSave, buffSave, 0, ibDestLen)

                'Mix reserve and sample.
                Dim shortMixBuff() As Short
                ' ReDim zero-fills, so the short chunk is padded with silence to the reserve
                ' length before windowing. This keeps the index ranges of the two halves aligned.
                ReDim shortMixBuff(newSamplesActual - 1)
                Buffer.BlockCopy(Samples, 0, shortMixBuff, 0, Buffer.ByteLength(Samples))
                Dim shortMixBuffWindowed() As Short = fnHanning(shortMixBuff, udtLxR.b_BothSides)

                Dim iHalfUB As Integer = (UBound(buffReserveShortA) + 1) \ 2
                ReDim buffMixShortAB(iHalfUB - 1)
                For [iS] = 0 To UBound(buffMixShortAB)
                    buffMixShortAB([iS]) = buffReserveShortA([iS] + iHalfUB) + shortMixBuffWindowed([iS])
                Next [iS]

                iRS = fnBuff_BufferPut(buffMixShortAB, PathSave, Bitdepth, Channels, SampleRate)
                ' fnBuff_BufferPut returns the sample count written so far. A value below 1 is
                ' taken as a failed write, and the spillover is then not written.
                If iRS < 1 Then Exit Function
                'Save spillover to file.
                fnBuff_BufferPut_Mix = fnBuff_BufferPut(buffSave, PathSave, Bitdepth, Channels, SampleRate)
                Exit Function
            Else
                'SamplesSave ≤ 0.
                'Therefore, save entire buffer to file and add new samples to the buffer.
                'Likely a short file.
                fnBuff_BufferPut_Mix = fnBuff_BufferPut(buffSecondHalf, PathSave, Bitdepth, Channels, SampleRate)
                Exit Function
            End If
        End If

ErrorHandler:
        On Error Resume Next
        Return 0
    End Function

    Public Function fnBuff_FileToFile(ByVal PathOpen As String _
                              , ByVal PathSave As String _
                              , Optional ByVal PercentCentre As Double = 0.5 _
                              , Optional ByVal DurationSeconds As Double = 10 _
                              ) As Double
        On Error GoTo ErrorHandler

        'Break stream into two parts: buffer, and file.

        'Convert to Samples.
        'A second contains 44100 samples.
        'A sample is both a left and a right channel, 16 bit precision = 32 bits per sample.

        Dim iBitDepth As Short
        Dim iChannels As Short
        Dim iSampleRate As Integer
        Dim iTotalSamples As Integer
        Dim iTotalBytes As Integer
        Dim lTest As Double
        Dim sID3 As String = ""
        Dim info1 As New modWaveFile7.udtWaveFileInformation
        Dim info2 As New modWaveFile7.udtWaveFileInformation
        Dim buff() As Byte

        'Get info about the stream.
        lTest = modWaveWrapper7.fnWrap_FileInfo(PathOpen, iBitDepth, iChannels, iSampleRate, iTotalSamples, sID3)
        ' Computed in Double. A result beyond Integer range raises an overflow on assignment,
        ' which the handler turns into a return of 0.
        iTotalBytes = CDbl(iTotalSamples) * iChannels * (iBitDepth \ 8)

        If iTotalBytes < 96 Then Exit Function

        ' Despite the names, these are fractions of the file length, not seconds. Example: a 10 s
        ' clip of a 60 s file centred at 0.5 gives 0.1667, start 0.4167, end 0.5833.
        Dim dSecondsDuration As Double = DurationSeconds / (iTotalSamples / iSampleRate)
        Dim dSecondsHalf As Double
        Dim dSecondsStart As Double
        Dim dSecondsPlus As Double
        If dSecondsDuration > 1 Then dSecondsDuration = 1
        dSecondsHalf = dSecondsDuration / 2

        'Centre Percent can be off to the extreme if only a fragment exists.
        If PercentCentre < 0 Then PercentCentre = 0
        If PercentCentre > 1 Then PercentCentre = 1

        'Shift back if necessary.
        dSecondsStart = PercentCentre - dSecondsHalf
        ' Start is kept off 0 and the end below 1, then start is recomputed from the clamped end.
        ' A clip near either edge therefore slides inward at its full length when the file is long
        ' enough.
        If dSecondsStart < 0.0001 Then dSecondsStart = 0.001
        'Shift forward if necessary.
        dSecondsPlus = dSecondsStart + dSecondsDuration
        If dSecondsPlus > 0.9999 Then dSecondsPlus = 0.999
        'Shift back if necessary.
        dSecondsStart = dSecondsPlus - dSecondsDuration
        If dSecondsStart < 0.0001 Then dSecondsStart = 0.0001
        'If 0.1% screw it.
        If dSecondsPlus - dSecondsStart < 0.0001 Then Exit Function

        ' Positions are 1-based and aligned to 96-byte blocks, and the end is the last byte before
        ' a block boundary. Example: 10,584,000 bytes (60 s of 16-bit stereo at 44100 Hz) with
        ' 0.4167 to 0.5833 gives 4,409,953 to 6,173,951, a length of 1,763,999.
        Dim iStartPosition As Integer = CInt(Math.Floor(dSecondsStart * iTotalBytes / 96) * 96) + 1
        If iStartPosition < 1 Then iStartPosition = 1
        Dim iEndPosition As Integer = CInt(Math.Floor(dSecondsPlus * iTotalBytes / 96) * 96) - 1
        If iEndPosition > iTotalBytes Then iEndPosition = iTotalBytes
        Dim iLength As Integer = iEndPosition - iStartPosition + 1 'Modification.
        If iLength < 96 Then Exit Function
        ' About a hundredth of the clip per chunk, in whole 96-byte blocks: 1,763,999 gives 183 ×
        ' 96 = 17,568 bytes. The clip is copied only in whole chunks of this size.
        Dim iBuffBytes As Integer = CInt(Math.Floor(iLength / 9600)) * 96
        If iBuffBytes < 96 Then Exit Function

        info1.hFilePath = PathOpen
        info2.hFilePath = PathSave

        Dim iPosition As Integer
        For iPosition = iStartPosition To iEndPosition - iBuffBytes + 1 Step iBuffBytes
            'Store into ram (buffer).
            buff = modWaveFile7.fnGetFileToRam(info1, iPosition, iPosition + iBuffBytes - 1, True)

            'Store into disk drive (buffer file).
            If iPosition = iStartPosition Then
                'Start file.
                info2.aNumberOfChannels = info1.aNumberOfChannels
                info2.bSampleRate = info1.bSampleRate
                info2.cSignificantBitsPerSample = info1.cSignificantBitsPerSample
                If modWaveFile7.fnPutRamToFile(buff, info2, True, False, True) = False Then Exit Function
            ElseIf iPosition + iBuffBytes <= iEndPosition - iBuffBytes + 1 Then
                'Write file.
                If modWaveFile7.fnPutRamToFile(buff, info2, False, False, True) = False Then Exit Function
            Else
                'Finish file.
                If modWaveFile7.fnPutRamToFile(buff, info2, False, True, True) = False Then Exit Function
            End If
        Next

        ' Returns 0 on every path, so the outcome shows only in the written file.
        Return 0

ErrorHandler:
        On Error Resume Next
        Return 0
    End Function

    Public Function fnBuff_BufferGet(Optional ByRef ProgressPercent As Double = 0, Optional ByVal PathOpen As String = "", Optional ByVal EntireSound As Boolean = False) As Short()
        On Error GoTo ErrorHandler

        'Objective: To get total buffer.

        'Initialize the buffer.
        If bufferSeconds <= 0 Then
            Call fnBuff_BufferSeconds_Set()
        End If

        If ProgressPercent <= 0 Then
            infoOpen.hFilePath = ""
        End If

        'Only if new open.
        If PathOpen = "" = False Then

            'Only if both files were successfully opened.
            If PathOpen = infoOpen.hFilePath = False Then
                ProgressPercent = 0
                posReadToA = 0
                infoOpen.hFilePath = PathOpen

                'Store file into the ram.
                buffReadBytesA = fnGetFileToRam(infoOpen, 0, 0, False)

                'Never allow it to halve any file.
                If bufferSeconds > infoOpen.eLengthInSeconds Then
                    bufferSeconds = infoOpen.eLengthInSeconds
                    EntireSound = True
                End If

                'Read setting.
                buffersRead = Math.Round(infoOpen.eLengthInSeconds / bufferSeconds, 0)
                If buffersRead < 1 Then buffersRead = 1
                buffSizeRead = (infoOpen.gTotalAudioBytes \ buffersRead \ 96) * 96

                'Fix to encompass entire sample.
                If (buffSizeRead * buffersRead) < infoOpen.gTotalAudioBytes Then
                    buffSizeRead = ((infoOpen.gTotalAudioBytes \ buffersRead \ 96) + 1) * 96
                End If

                If buffSizeRead < 96 Then GoTo ErrorHandler

                ' The whole-file chunk is rounded down to 96 bytes. A shorter tail, if any, comes
                ' back on the next call.
                If EntireSound = True Then buffSizeRead = (infoOpen.gTotalAudioBytes \ 96) * 96

                'Set constants if necessary.
                Select Case infoOpen.aNumberOfChannels
                    Case 1
                        infoChannelsRead = enuChannels.a_Mono
                    Case 2
                        infoChannelsRead = enuChannels.b_Stereo
                    Case Else
                        'Possibly undocumented.
                        'Not supported.
                        GoTo ErrorHandler
                End Select
                Select Case infoOpen.cSignificantBitsPerSample
                    Case 8
                        infoBitdepthRead = enuBitDepth.a_08_Bit
                    Case 16
                        infoBitdepthRead = enuBitDepth.b_16_Bit
                    Case 24
                        infoBitdepthRead = enuBitDepth.c_24_Bit
                    Case 32
                        infoBitdepthRead = enuBitDepth.d_32_Bit
                    Case Else
                        'Not supported.
                        GoTo ErrorHandler
                End Select
            End If
        End If

        'Set new read positions.
        posReadFromA = posReadToA + 1

        'End reached.
        If posReadFromA / infoOpen.gTotalAudioBytes > 1 Then
            ProgressPercent = 1
            GoTo ErrorHandler
        End If
        posReadToA = posReadFromA + buffSizeRead - 1

        'Read buffers if necessary.
        buffReadBytesA = fnGetFileToRam(infoOpen, posReadFromA, posReadToA, True)

        'Convert buffers if necessary.
        buffReadShortA = fnConvertTo16x2(buffReadBytesA, infoBitdepthRead, infoChannelsRead)

        'Return progress status.
        ProgressPercent = posReadToA / infoOpen.gTotalAudioBytes
        fnBuff_BufferGet = buffReadShortA
        If ProgressPercent > 1 Then ProgressPercent = 1

        If UBound(buffReadShortA) >= 1 Then Exit Function

ErrorHandler:
        On Error Resume Next
        ReDim fnBuff_BufferGet(0)
    End Function
    Public Function fnBuff_BufferPut(ByRef Samples() As Short, Optional ByVal PathSave As String = "", Optional ByVal Bitdepth As Short = 16, Optional ByVal Channels As Short = 2, Optional ByVal SampleRate As Integer = 44100) As Integer 'returns integer to report where the file was last written.
        On Error GoTo ErrorHandler
        'Objective: To continuously write each buffer to file.  Then close at the end.

        'Initialize the buffer & file.
        If bufferSeconds <= 0 Then
            Call fnBuff_BufferSeconds_Set()
        End If
        Dim skipEnableA As Boolean = False

        If PathSave = "" = False Then
            ' Format and header fields are reset only when the path changes. An empty path keeps
            ' appending to the current file with its existing settings.
            If PathSave = infoSave.hFilePath = False Then
                'Set constants if necessary.
                Select Case Channels
                    Case 1
                        infoChannelsWrite = enuChannels.a_Mono
                    Case 2
                        infoChannelsWrite = enuChannels.b_Stereo
                    ' Unsupported channel counts or depths leave through Exit Function and return
                    ' 0, like a failed write.
                    Case Else
                        'Possibly undocumented.
                        'Not supported.
                        Exit Function
                End Select
                ' Any depth from 1 to 7 selects dithered 8-bit output, while the file header still
                ' records 8 bits.
                If Bitdepth < 8 Then If Bitdepth > 0 Then Bitdepth = 4
                Select Case Bitdepth
                    Case 4
                        infoBitdepthWrite = enuBitDepth.a_08_Bit_Dither
                    Case 8
                        infoBitdepthWrite = enuBitDepth.a_08_Bit
                    Case 16
                        infoBitdepthWrite = enuBitDepth.b_16_Bit
                    Case 24
                        infoBitdepthWrite = enuBitDepth.c_24_Bit
                    Case 32
                        infoBitdepthWrite = enuBitDepth.d_32_Bit
                    Case Else
                        'Not supported.
                        Exit Function
                End Select

                If Bitdepth < 8 Then Bitdepth = 8

                'Prepare new audio file.
                infoSave.aNumberOfChannels = Channels
                infoSave.bSampleRate = SampleRate
                infoSave.cSignificantBitsPerSample = Bitdepth
                infoSave.dNumberOfSamples = 0
                infoSave.eLengthInSeconds = 0
                infoSave.fFirstAudioByte = 0
                infoSave.gTotalAudioBytes = 0
                infoSave.hFilePath = PathSave
                infoSave.iFormattedTime = ""
                ' Marks the first write to a new path, matching the flag fnBuff_FileToFile passes
                ' only for its first chunk.
                skipEnableA = True
            End If
        End If

        'Convert samples to bytes.
        buffWriteBytes = fnConvertFrom16x2(Samples, infoBitdepthWrite, infoChannelsWrite)

        'Store framework to disk drive, and assemble the audio file.
        If modWaveFile7.fnPutRamToFile(buffWriteBytes, infoSave, skipEnableA, False, True) = False Then Exit Function

        'Report last written point to file.
        Return infoSave.dNumberOfSamples

ErrorHandler:
        On Error Resume Next
        Return 0
    End Function
    Private Function IsDimensioned(ByRef TestArray() As Short) As Boolean
        If TestArray Is Nothing Then
            Return False
        End If
        Return True
    End Function
End Class
