Option Explicit On
''' <summary>
''' Module containing AUDIO functions to convert PCM bytes into WaveGenix Enumerators .
''' </summary>
Friend Module modWaveConvert7

    Public Enum enuBitDepth As Integer
        ''' <summary>
        ''' Only fnConvertFrom16x2 accepts this value. fnConvertTo16x2 rejects it as a source depth.
        ''' </summary>
        a_08_Bit_Dither = 4
        a_08_Bit = 8
        b_16_Bit = 16
        c_24_Bit = 24
        d_32_Bit = 32
    End Enum

    Public Enum enuChannels As Integer
        a_Mono = 1
        b_Stereo = 2
    End Enum

    ''' <summary>
    ''' The table starts all zero. Entry 255 becomes 127 once the table is built, and
    ''' fnIsReadyXor128 uses that as its built flag.
    ''' </summary>
    Private TableXor128(255) As Byte

    '------------------------------------------------------------
    Private Function fnIsReadyXor128() As Boolean
        ' Builds the table on first use. Xor 128 flips the top bit, mapping unsigned 8-bit audio
        ' (silence at 128) to signed two's complement and back: 0x80 and 0x00 swap, and so do 0xFF
        ' and 0x7F. Returns False only if building raises an error.
        On Error GoTo ErrorHandler

        'Check if table is 255 index
        If TableXor128(255) <> 255 Xor 128 Then

            'Else if not load the table
            For i As Integer = 0 To 255 Step 1

                'Build table
                TableXor128(i) = CByte(i) Xor 128

            Next

            fnIsReadyXor128 = True

        Else

            'Confirm it is ready
            fnIsReadyXor128 = True

        End If

        Exit Function

ErrorHandler:
        On Error Resume Next

        fnIsReadyXor128 = False

    End Function

    '*****************************************************************************************************************--------------------
    '*****************************************************************************************************************--------------------
    'NOTE: NOT NECCESSARY ANYMORE
    'NEW VERSIONS ARE MULTIPLE OF BITS ALL UP
    '*****************************************************************************************************************--------------------
    '*****************************************************************************************************************--------------------

    ''' <summary>
    ''' Convert PCM BYTES WAV Samples to VBGenesix Short Integer value samples for Signed Arithmetic.
    ''' From 08-Bit, 16-Bit, 24-Bit and 32Bit Bit depth, to 16-Bit Bit depth format.
    ''' From Mono channel to Stereo (2x Mono) Channel format.
    ''' </summary>
    Public Function fnConvertTo16x2(ByRef srcBytes() As Byte, Optional srcBitDepth As enuBitDepth = enuBitDepth.b_16_Bit, Optional srcChannels As enuChannels = enuChannels.a_Mono) As Short()

        On Error GoTo ErrorHandler

        Dim iDstSignIdx As Integer
        Dim iSrcBytes As Integer = Buffer.ByteLength(srcBytes)

        Dim iVal As Integer
        Dim iSrcMod As Integer
        Dim bSrc() As Byte
        Dim iSrcWordBytes As Integer

        'Switch Source Bit-Depth Format
        Select Case srcBitDepth 'enuBitDepth
            Case enuBitDepth.a_08_Bit 'Integer 08-Bit Signed/Unsigned
                iSrcMod = 1
            Case enuBitDepth.b_16_Bit 'Integer 16-Bit Signed
                iSrcMod = 2
            Case enuBitDepth.c_24_Bit 'Integer 24-Bit Signed
                iSrcMod = 3
            Case enuBitDepth.d_32_Bit 'Integer 32-Bit Signed
                iSrcMod = 4
            Case Else
                GoTo ErrorHandler
        End Select

        'Multiply by Wave Source Channels
        Select Case srcChannels
            Case enuChannels.a_Mono
                '...nothig To modult just one channel source
            Case enuChannels.b_Stereo
                iSrcMod *= 2
            Case Else
                GoTo ErrorHandler
        End Select

        ' iSrcMod is the number of bytes in one source frame. Bytes beyond the last whole frame
        ' are ignored. The output holds 4 bytes (two Shorts) per frame. Example: 600 bytes of
        ' 24-bit stereo gives iSrcMod 6, 100 frames, 400 bytes and 200 Shorts. Input shorter than
        ' one frame skips this block and falls into the handler.
        If iSrcBytes >= iSrcMod Then

            'bytes to 16 bit samples
            iVal = iSrcBytes \ iSrcMod

            'Save total 16-Bit total SAMPLES
            ' into a array of bytes
            iSrcWordBytes = iVal

            'Byte -> Short Mapping Format
            Dim iDstByte As Integer = 4
            'Get the value for accomodate the square format sample to be converted on
            Dim iSrcWordFinal As Integer = iDstByte * iSrcWordBytes

            'DECLARING THE TOTAL SOURCE SAMPLE BYTE SIZE
            'FOR HOLD WORD FORMAT FINAL BYTES SAMPLES
            '--------------------
            'Source Byte-Sample Value Buffer
            ReDim bSrc((iSrcWordFinal - 1))

            'THIS IS THE TOTAL BYTES SIZE CONTAINT SAMPLES IN FORMAT Signed 16-BIT
            'DIVIDED BY TWO TO HOLD EACH SAMPLE
            '--------------------
            'Destine 16-Bits Sizing Buffer Byte-Sample Value Buffer
            ReDim fnConvertTo16x2((iSrcWordFinal \ 2) - 1)

            'Switch Source Bit-Depth Format
            Select Case CType(srcBitDepth, enuBitDepth)
                ' Each source byte becomes one Short. Its low byte is the raw byte and its high
                ' byte is the byte Xor 128. Example: 0x80 gives 0x0080 (128), 0xFF gives 0x7FFF
                ' (32767) and 0x00 gives 0x8000 (-32768), so the full 8-bit range spans the full
                ' 16-bit range.
                Case enuBitDepth.a_08_Bit 'Integer 08-Bit Signed
                    'ode de copia DUAL MONO SINGLE CHANNEL
                    '----------------------
                    'With 8-bit audio each sample can be stored in one byte.
                    'With 16-bit audio two bytes are used to store the left sample,
                    'and two bytes to store the right sample. It is inefficent to store
                    'a 8-bit sampel in 2 bytes.
                    '----------------------
                    '00000000 (0x00) = least negative (if signed),
                    '
                    '01111111 (0x7f) = least positive (signed),
                    '10000000 (0x80) = most negative (if signed),
                    '
                    '11111111 (0xff) = most positive (signed/unsigned).

                    'Check if Need to be Signed
                    If Not fnIsReadyXor128() Then GoTo ErrorHandler

                    'Resetting DEstine Stream Byte Position
                    iDstSignIdx = 0
                    'Copy A Signed Source Value to two destine (2x)

                    For iIdx As Integer = 0 To iVal * iSrcMod - 1 Step 1

                        'Hold Source (Right Modification)
                        ', Carga Sin Signo
                        bSrc(iDstSignIdx) = srcBytes(iIdx)

                        ', Carga Con signo
                        'Recibe Con-Signo
                        bSrc(iDstSignIdx + 1) = TableXor128(CInt(srcBytes(iIdx)))

                        'Jump DstStea +2
                        iDstSignIdx += 2
                    Next

                ' This is a straight byte copy. It relies on the source being little-endian
                ' 16-bit, which is the same layout as Short in memory.
                Case enuBitDepth.b_16_Bit 'Integer 16-Bit Signed

                    '-----------------------
                    'With 16-bit audio two bytes are used to store the left sample,
                    'and two bytes to store the right sample.
                    '-----------------------
                    'With 16-bit audio each sample can 65536 different strength levels per channel.
                    'This is done by using a signed number to signify positive or negative amplification of the signal stored.
                    'The first bit of a signed binary formatted number determines whether the rest of the number is positive or negative.
                    'For 16-bit that would additionally mean a negative number uses the most significant bytes. That means the most positive sample would be represented by:
                    '-----------------------
                    '00000000 (0x00) = least negative (if signed),
                    '11111111 (0xff) = most positive (signed/unsigned).

                    'Check if Need to be Signed
                    'Not necessary, jut code Mirror of the Source Bytes
                    System.Buffer.BlockCopy(srcBytes, 0, bSrc, 0, iVal * iSrcMod)

                ' Takes bytes 1 and 2 of each 3-byte little-endian sample, which are the two most
                ' significant, and drops byte 0 without rounding. The loop stops two bytes before
                ' the end of the last whole frame so iIdx + 1 stays in it.
                Case enuBitDepth.c_24_Bit 'Integer 24-Bit Signed

                    '-----------------------
                    'With 24-bit audio the three most significant bytes are used to store the amplification of the signal per sample per channel.
                    ' In our stereo example with 24-bit audio there would be 3 bytes used for the left sample and 3 bytes used for the right sample.
                    'This also means 16 mb of data for 10 seconds of audio if we are using 44,100hz sampling rate.
                    'With 24-bit audio each sample can have 16,777,215 different strength levels per sample. That is to say that rather than just amplifying the sound by 0 to 65535 times you could amplify the sample to a value between 0 and 16777215.
                    '-----------------------
                    '00000000 (0x00) = least negative (if signed),
                    '11111111 (0xff) = most positive (signed/unsigned).

                    'NOTE: But these SOURCE BITES are ALREADY Unsigned
                    'Check if Need to be Signed

                    'However They are Stored as 2 bytes followed by 1 byte, so if you are removing the least significant byte and playing an 8-bit signed source on a 16-bit device, the conversion formula would follow more closely with:

                    'convert unsigned 8 bit to signed 16 bit value

                    'Resetting current DEstine Stream Byte Position
                    iDstSignIdx = 0

                    'Copy A Signed Source Value to two destine (2x) Bytes
                    For iIdx As Integer = 1 To iVal * iSrcMod - 2 Step 3

                        'Hold Source (Right Modification)
                        'Recibe Con-Signo
                        bSrc(iDstSignIdx) = srcBytes(iIdx)
                        bSrc(iDstSignIdx + 1) = srcBytes(iIdx + 1)

                        'Jump DstStea +2
                        iDstSignIdx = iDstSignIdx + 2
                    Next

                ' As with 24-bit, bytes 2 and 3 of each 4-byte sample are kept and bytes 0 and 1
                ' are truncated.
                Case enuBitDepth.d_32_Bit 'Integer 32-Bit Signed

                    '-----------------------
                    'With 32-bit audio four bytes are used to store the amplification of the signal per sample per channel.
                    '-----------------------
                    '00000000 (0x00) = least negative (if signed),
                    '11111111 (0xff) = most positive (signed/unsigned).

                    'NOTE: But these SOURCE BITES are ALREADY Unsigned
                    'Check if Need to be Signed

                    'NOTE: if using signed samples the higher order bytes would be the only ones that were used.
                    'Notes: Remember that 24-bit audio would also relates to a 0.7 mb/s;
                    'or 44.1 mb for 1 minute of audio. 32-bit audio will take an even larger toll.

                    'Resetting current DEstine Stream Byte Position
                    iDstSignIdx = 0

                    'Copy the two higher order Source Bytes to two destine (2x) Bytes
                    For iIdx As Integer = 2 To iVal * iSrcMod - 2 Step 4

                        'Hold Source (Right Modification)
                        bSrc(iDstSignIdx) = srcBytes(iIdx)
                        bSrc(iDstSignIdx + 1) = srcBytes(iIdx + 1)

                        'Jump DstStea +2
                        iDstSignIdx = iDstSignIdx + 2
                    Next

            End Select

            'Source-to-Destine Stream Channels Bytes
            'We have a 16-Bit Array converted from Bytes to Word from two chennels (Mono to twice)

            'Force Hard Copy to data type force
            'Copies from srBytes Root to dsBytes Root.
            '---------------
            System.Buffer.BlockCopy(bSrc, 0, fnConvertTo16x2, 0, iSrcWordFinal)

            '------------------
            'If Source Wave Mono Repeat the second Mono Channel
            '------------------
            If srcChannels = enuChannels.a_Mono Then

                Dim iIdxRep As Integer = UBound(fnConvertTo16x2)

                ' Walks backward because sample iIdx is written to slots 2*iIdx and 2*iIdx+1,
                ' which are never below iIdx, so no unread mono sample is overwritten first.
                ' Example: [a, b, 0, 0] becomes [a, a, b, b].
                For iIdx As Integer = ((UBound(fnConvertTo16x2) + 1) \ 2) - 1 To 0 Step -1

                    fnConvertTo16x2.SetValue(fnConvertTo16x2.GetValue(iIdx), iIdxRep)
                    ' Reads back the value just stored at iIdxRep, so both slots of the pair hold
                    ' the same mono sample.
                    fnConvertTo16x2.SetValue(fnConvertTo16x2.GetValue(iIdxRep), iIdxRep - 1)
                    iIdxRep -= 2

                Next

            End If

            Exit Function

        End If

ErrorHandler:
        On Error Resume Next

        ' A valid result always has an even length of at least 2, so a length of 1 marks failure.
        ' That covers a Nothing input, an unsupported depth such as a_08_Bit_Dither, and input
        ' shorter than one frame.
        ReDim fnConvertTo16x2(0)

    End Function

    '--------------------------------------

    Public Function fnConvertFrom16x2(ByRef srcSamples() As Short, Optional dstBitDepth As enuBitDepth = enuBitDepth.a_08_Bit_Dither, Optional dstChannels As enuChannels = enuChannels.a_Mono) As Byte()

        ' Expects interleaved stereo Shorts like those fnConvertTo16x2 returns. Fewer than two
        ' Shorts, or an unsupported depth or channel value, returns a one-byte array.
        On Error GoTo ErrorHandler

        Dim bDst(0) As Byte
        Dim dbVal As Single
        Dim iDstByte As Integer
        Dim iDstFinal As Integer

        ' This is the number of bytes in one stereo 16-bit frame.
        Const iSampleSize As Integer = 4

        Dim iDstSignIdx As Integer

        Dim iSamplesCount = Buffer.ByteLength(srcSamples) \ iSampleSize

        If iSamplesCount >= 1 Then

            'Switch Source Bit-Depth Format
            Select Case dstBitDepth 'enuBitDepth
                Case enuBitDepth.a_08_Bit_Dither 'Integer 08-Bit Signed/Unsigned
                Case enuBitDepth.a_08_Bit 'Integer 08-Bit Signed/Unsigned
                Case enuBitDepth.b_16_Bit 'Integer 16-Bit Signed
                Case enuBitDepth.c_24_Bit 'Integer 24-Bit Signed
                Case enuBitDepth.d_32_Bit 'Integer 32-Bit Signed
                Case Else
                    GoTo ErrorHandler

            End Select

            'Multiply by Wave Source Channels
            Select Case dstChannels
                Case enuChannels.a_Mono
                    '...nothig To modult just one channel source
                Case enuChannels.b_Stereo
                Case Else
                    GoTo ErrorHandler
            End Select

            Dim bMono(iSamplesCount - 1) As Short
            Dim iMonoIdx As Integer = 0

            'Shrink Stereo Channels To Mono 16-Bit Signed
            If dstChannels = enuChannels.a_Mono Then

                ' A trailing odd Short is ignored.
                For iIdx As Integer = 0 To UBound(srcSamples) - 1 Step 2
                    ' Each channel is halved before adding so the sum stays within Short range.
                    ' Integer division truncates toward zero. Example: 32767 and 32767 give 16383
                    ' + 16383 = 32766.
                    bMono(iMonoIdx) = CShort(srcSamples(iIdx) \ 2 + srcSamples(iIdx + 1) \ 2)
                    iMonoIdx += 1
                Next

            End If

            Dim iSrcStreamBytes As Integer

            'Restate for Down Mix Source if neccesary
            If dstChannels = enuChannels.a_Mono Then
                iSrcStreamBytes = Buffer.ByteLength(bMono)
            Else
                iSrcStreamBytes = Buffer.ByteLength(srcSamples)
            End If

            Dim bSrc(iSrcStreamBytes - 1) As Byte

            If dstChannels = enuChannels.a_Mono Then
                System.Buffer.BlockCopy(bMono, 0, bSrc, 0, iSrcStreamBytes)
            Else
                System.Buffer.BlockCopy(srcSamples, 0, bSrc, 0, iSrcStreamBytes)

            End If

            '----------------

            Dim iDstOnMonoSamples As Integer = CInt(iSrcStreamBytes \ 2)

            ' iDstOnMonoSamples counts 16-bit values, which includes both channels for stereo, so
            ' every depth writes one output sample per value.
            Select Case dstBitDepth

                ' Keeps only the high byte of each Short (odd byte offsets) and flips its top bit
                ' to unsigned. The Rnd draw then adds 1 above 0.333, subtracts 1 at or below
                ' 0.333, and leaves the byte unchanged from 0.666 upward, so each outcome has
                ' roughly a third. Bytes 0 and 255 are never changed, so the value cannot wrap.
                Case enuBitDepth.a_08_Bit_Dither

                    'Check if Need to be Signed
                    If Not fnIsReadyXor128() Then GoTo ErrorHandler

                    iDstByte = 1
                    iDstFinal = iDstByte * iDstOnMonoSamples
                    ReDim bDst(iDstFinal - 1)
                    iDstSignIdx = 0

                    'Copy A Unsigned Source Value to a destine (1x) Bytes
                    For iIdx As Integer = 1 To UBound(bSrc) Step 2
                        bDst(iDstSignIdx) = TableXor128(CInt(bSrc(iIdx)))

                        dbVal = CSng(Rnd(1))
                        If dbVal < 0.666 Then
                            If bDst(iDstSignIdx) < 255 Then
                                If bDst(iDstSignIdx) > 0 Then
                                    'Need dither is 50percent of rounding
                                    'One chance over two to ceiling one unit down to 8-Bit Value
                                    If dbVal > 0.333 Then
                                        bDst(iDstSignIdx) += 1
                                    Else
                                        bDst(iDstSignIdx) -= 1
                                    End If
                                End If
                            End If
                        End If

                        iDstSignIdx += 1

                    Next

                ' Same high-byte truncation without dither. Example: Short 0 gives 0x80, -32768
                ' gives 0x00 and 32767 gives 0xFF.
                Case enuBitDepth.a_08_Bit

                    'Check if Need to be Signed
                    If Not fnIsReadyXor128() Then GoTo ErrorHandler

                    iDstByte = 1
                    iDstFinal = iDstByte * iDstOnMonoSamples
                    ReDim bDst(iDstFinal - 1)

                    iDstSignIdx = 0

                    'Copy A Unsigned Source Value to a destine (1x) Bytes
                    For iIdx As Integer = 1 To UBound(bSrc) Step 2
                        bDst(iDstSignIdx) = TableXor128(CInt(bSrc(iIdx)))
                        iDstSignIdx += 1

                    Next

                ' This is a straight copy, so the output has the same byte layout as the Short
                ' input.
                Case enuBitDepth.b_16_Bit 'Integer 16-Bit Signed

                    iDstByte = 2
                    iDstFinal = iDstByte * iDstOnMonoSamples
                    ReDim bDst(iDstFinal - 1)

                    'Force Hard Copy to data type force
                    'Copies from srBytes Root to dsBytes Root.
                    '--------------- 
                    'DECLARES THAT DSTINE SIZE AS SAME EQUAL
                    'AS DESTINE SAMPLES VALUE BYTES
                    System.Buffer.BlockCopy(bSrc, 0, bDst, 0, iDstFinal)

                ' Writes the Short as the top two bytes and fills the low byte with its high byte
                ' Xor 128. Example: 0x1234 gives bytes 0x92, 0x34, 0x12, read as 0x123492.
                Case enuBitDepth.c_24_Bit 'Integer 24-Bit Signed

                    'Check if Need to be Signed
                    If Not fnIsReadyXor128() Then GoTo ErrorHandler

                    iDstByte = 3
                    iDstFinal = iDstByte * iDstOnMonoSamples
                    ReDim bDst(iDstFinal - 1)
                    iDstSignIdx = 0

                    'Copy A Signed Source Value to three destine (3x) Bytes
                    For iIdx As Integer = 0 To UBound(bSrc) - 1 Step 2

                        'Hold Source (Right Modification)
                        ', Carga Con signo
                        'Recibe Con-Signo
                        bDst(iDstSignIdx) = TableXor128(CInt(bSrc(iIdx + 1)))

                        'Hold Source (Left Modification)
                        '
                        bDst(iDstSignIdx + 1) = bSrc(iIdx)

                        bDst(iDstSignIdx + 2) = bSrc(iIdx + 1)

                        'Jump DstStea +3
                        iDstSignIdx = iDstSignIdx + 3
                    Next

                ' Puts the Short in the top two bytes and fills the low two with its low byte and
                ' its flipped high byte. Example: 0x1234 gives bytes 0x34, 0x92, 0x34, 0x12, read
                ' as 0x12349234.
                Case enuBitDepth.d_32_Bit 'Integer 32-Bit Signed

                    'Check if Need to be Signed
                    If Not fnIsReadyXor128() Then GoTo ErrorHandler

                    iDstByte = 4
                    iDstFinal = iDstByte * iDstOnMonoSamples
                    ReDim bDst(iDstFinal - 1)
                    iDstSignIdx = 0

                    'Copy A Signed Source Value to four destine (4x) Bytes
                    For iIdx As Integer = 0 To UBound(bSrc) - 1 Step 2

                        'Hold Source (Right Modification)
                        ', Carga Con signo
                        bDst(iDstSignIdx) = bSrc(iIdx)

                        'Recibe Con-Signo
                        bDst(iDstSignIdx + 1) = TableXor128(CInt(bSrc(iIdx + 1)))

                        'Hold Source (Left Modification)
                        '
                        bDst(iDstSignIdx + 2) = bSrc(iIdx)
                        bDst(iDstSignIdx + 3) = bSrc(iIdx + 1)

                        'Jump DstStea +4
                        iDstSignIdx = iDstSignIdx + 4
                    Next

            End Select

            'Return desired bit depth
            fnConvertFrom16x2 = bDst

            Exit Function

        End If

ErrorHandler:
        On Error Resume Next

        ReDim fnConvertFrom16x2(0)

    End Function

End Module
