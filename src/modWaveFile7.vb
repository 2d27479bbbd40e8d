''' <summary>
''' Helper routines for 16-bit-style RIFF/WAVE files. File positions here are 1-based, as used by
''' FileGet and FilePut in binary mode, so byte 45 is the first byte after a 44-byte header.
''' </summary>
Module modWaveFile7

    'basic wave file forms have a 44 byte header containing general information, and the rest of the file contains the raw audio data

    Private Structure udtWavFileInfo
        Public aNumberOfChannels As Short        'gNumberOfChannels
        Public bSampleRate As Integer            'hSampleRate
        Public cSignificantBitsPerSample As Short
        Public dNumberOfSamples As Integer        'mChunkDataSize / bytes per sample
        Public eLengthInSeconds As Double        'mChunkDataSize / bytes per sample / aNumberOfChannels / bSampleRate
        Public fFirstAudioByte As Integer        'indicates where to find the first byte (sample tick) of audio data to be operated upon
        Public gTotalAudioBytes As Integer        'total number of audio bytes in the WAV file
        Public hFilePath As String
        Public iFormattedTime As String         'hours:minutes:seconds.fraction
    End Structure

    ''' <summary>
    ''' FilePut writes this structure field by field in declaration order, giving exactly 44 bytes:
    ''' 7 Integers and 4 Shorts. Reordering fields or changing a type moves every header value on
    ''' disk. The positions 5 and 41 used in fnPutFileHeader depend on this layout.
    ''' </summary>
    Private Structure udtWavFileHead
        Public aChunkIdRiff As Integer        'Is always RIFF (0x52494646)
        Public bChunkDataSize As Integer        '(all remaining bytes in the file) Size of the entire file in bytes minus 8 bytes for the two fields not included in this count: ChunkId and ChunkDataSize.
        Public cRiffTypeIdWave As Integer        'Is always WAVE (0x57415645)
        'The "WAVE" format consists of two subchunks: "fmt " and "data".  The "fmt " subchunk describes the sound data's format:
        Public dChunkIdFmt As Integer            'Is always "fmt "
        Public eChunkDataSize As Integer        '(all remaining bytes for the fmt_ section) 16 for PCM.  This is the size of the rest of the Subchunk which follows this number.

        Public fCompressionCode As Short            '0=unknown, 1=PCM (raw arrays - the only one supported), 2=Microsoft ADPCM, 6=ITU G.711 a-law, 7=ITU G.711 µ-law, 17=IMA ADPCM, 20=ITU G.723 ADPCM (Yamaha), 50=MPEG
        Public gNumberOfChannels As Short                    'No zero.  Mono = 1, Stereo = 2
        Public hSampleRate As Integer    'No zero.  Common:  11025, 22050, 44100 Hz, etc.
        Public iAverageBytesPerSecond As Integer    'No zero.  = gNumberOfChannels * hSampleRate * (kSignificantBitsPerSample / 8)
        Public jBlockAlign As Short    'No zero.  = gNumberOfChannels * (kSignificantBitsPerSample / 8)
        Public kSignificantBitsPerSample As Short    'Must be 8, 16, 24 or 32.  The number of bits per sample is always a multiple of 8.

        'The "data" subchunk contains the size of the data and the actual sound:
        Public lChunkIdData As Integer            'Is always "data"
        Public mChunkDataSize As Integer        '(all remaining bytes, after the full header) the size of the audio data

    End Structure

    ''' <summary>
    ''' Public copy of udtWavFileInfo with the same fields in the same order. Callers pass this one,
    ''' and the functions copy it field by field to and from the private form.
    ''' </summary>
    Public Structure udtWaveFileInformation
        Public aNumberOfChannels As Short        'gNumberOfChannels
        Public bSampleRate As Integer            'hSampleRate
        Public cSignificantBitsPerSample As Short
        Public dNumberOfSamples As Integer        'mChunkDataSize / bytes per sample
        Public eLengthInSeconds As Double        'mChunkDataSize / bytes per sample / aNumberOfChannels / bSampleRate
        Public fFirstAudioByte As Integer        'indicates where to find the first byte (sample tick) of audio data to be operated upon
        Public gTotalAudioBytes As Integer        'total number of audio bytes in the WAV file
        Public hFilePath As String
        Public iFormattedTime As String         'hours:minutes:seconds.fraction
    End Structure

    ''' <summary>
    ''' Set by the chunk scan in fnGetFileHeader: the 1-based position just past the "data" size
    ''' field, or 0 when no "data" id was found. It is module-wide, so fnGetFileInformation uses the
    ''' value left by the most recent header read.
    ''' </summary>
    Private AudioBytePos As Long

    ''' <summary>
    ''' AudioByteFrom and AudioByteTo count audio bytes from 1, relative to the first audio byte and
    ''' not to the file. A value of 0 for either is rejected. FileInformation is refreshed from the
    ''' file before any range check, so it is updated even when the function then fails.
    ''' </summary>
    Public Function fnGetFileToRam(ByRef FileInformation As udtWaveFileInformation, Optional ByVal AudioByteFrom As Integer = -1, Optional ByVal AudioByteTo As Integer = -1, Optional ByVal IsQuiet As Boolean = True) As Byte()
        'returns array of bytes depending on the AudioByteFrom/To setting
        'returned array is byte 0 based
        'the first byte of the returned array will be the audio byte pulled from the file corresponding to the AudioByteFrom requested
        'so the returned array may contain all (AudioByteFrom = -1) or a portion of the audio bytes in the file
        'AudioByteTo = -1 reads up to the last audio byte of the file
        'returns a single zero byte on failure

        On Error GoTo err_fnGetFileToRam

        Dim i As Integer, RemAudioBytesIn As Integer, Remaining2Load As Integer

        Dim aFN As Integer
        Dim aRamValue As Integer
        Dim InputBytesArray() As Byte      'holds the audio bytes read from the file
        Dim RawArray() As Byte  'used to hold chunks of bytes
        Dim RawArray2() As Byte   'the final short bit of remaining bytes (of less size than a chunk block)
        Dim TotalBytes2Load As Integer
        Dim FirstAudioByte As Integer, LastAudioByte As Integer

        Dim AudioByteRange As Integer
        Dim fnStream(0) As Integer

        'updated FileInformation variable
        Dim WavFileInfo As udtWavFileInfo

        WavFileInfo = fnGetFileInformation(FilePath:="" & FileInformation.hFilePath, IsQuiet:=IsQuiet)

        FileInformation.aNumberOfChannels = WavFileInfo.aNumberOfChannels
        FileInformation.bSampleRate = WavFileInfo.bSampleRate
        FileInformation.cSignificantBitsPerSample = WavFileInfo.cSignificantBitsPerSample
        FileInformation.dNumberOfSamples = WavFileInfo.dNumberOfSamples
        FileInformation.eLengthInSeconds = WavFileInfo.eLengthInSeconds
        FileInformation.fFirstAudioByte = WavFileInfo.fFirstAudioByte
        FileInformation.gTotalAudioBytes = WavFileInfo.gTotalAudioBytes
        FileInformation.hFilePath = "" & WavFileInfo.hFilePath
        FileInformation.iFormattedTime = "" & WavFileInfo.iFormattedTime

        If FileInformation.gTotalAudioBytes = 0 Then GoTo err_fnGetFileToRam
        If AudioByteFrom = 0 Then GoTo err_fnGetFileToRam
        If AudioByteTo = 0 Then GoTo err_fnGetFileToRam

        'get audio bytes range
        FirstAudioByte = WavFileInfo.fFirstAudioByte
        LastAudioByte = WavFileInfo.fFirstAudioByte + WavFileInfo.gTotalAudioBytes - 1
        ' The range is taken before AudioByteFrom is converted, so it is the byte count the caller
        ' asked for. For example, From = 1 (or -1, the first audio byte) and To = 1000 gives 1000.
        AudioByteRange = AudioByteTo - If(AudioByteFrom < 0, 1, AudioByteFrom) + 1

        'convert AudioByteFrom and AudioByteTo to file positions within the audio bytes

        If AudioByteFrom < 0 Then
            '-1 case sets to beginning of audio bytes
            AudioByteFrom = FirstAudioByte
        Else
            ' Converts to a file position. With fFirstAudioByte = 45, audio byte 1 is file byte 45
            ' and audio byte 100 is file byte 144.
            AudioByteFrom = AudioByteFrom + FirstAudioByte - 1
            If AudioByteFrom > LastAudioByte Then AudioByteFrom = LastAudioByte
        End If

        If AudioByteTo < 0 Then
            '-1 case sets to end of audio bytes
            AudioByteTo = LastAudioByte
        Else
            ' The end is rebuilt from the requested count and then clamped into the audio data.
            ' For example, a range of 1000 starting at file byte 45 ends at 1044.
            AudioByteTo = AudioByteRange + AudioByteFrom - 1
            If AudioByteTo < AudioByteFrom Then AudioByteTo = AudioByteFrom
            If AudioByteTo > LastAudioByte Then AudioByteTo = LastAudioByte
        End If

        fnStream(0) = FreeFile()
        ' The file is opened read-only in binary mode. The position given to each FileGet is
        ' absolute and 1-based.
        FileOpen(fnStream(0), WavFileInfo.hFilePath, OpenMode.Binary, OpenAccess.Read, Share:=OpenShare.Default, RecordLength:=32767)

        'test for and correct if file-size smaller than file header info says
        If AudioByteTo > LOF(fnStream(0)) Then AudioByteTo = LOF(fnStream(0))

        ' A range that is empty after clamping closes the file and returns the failure result.
        TotalBytes2Load = AudioByteTo - AudioByteFrom + 1
        If TotalBytes2Load < 1 Then
            FileClose(fnStream)
            GoTo err_fnGetFileToRam
        End If

        ReDim InputBytesArray(TotalBytes2Load - 1)

        ' Files larger than 16384 bytes are read in blocks of this size.
        Remaining2Load = 16384
        RemAudioBytesIn = TotalBytes2Load

        If RemAudioBytesIn > Remaining2Load Then
            'Chunk reading the big files
            RemAudioBytesIn = Remaining2Load
            Dim Loopings As Integer, Remainders As Integer
            ' For example, 40000 bytes gives 2 full blocks (32768 bytes) and a remainder of 7232,
            ' which is read into RawArray2.
            Loopings = TotalBytes2Load \ RemAudioBytesIn
            Remainders = TotalBytes2Load Mod RemAudioBytesIn
            ReDim RawArray(RemAudioBytesIn - 1)
            aRamValue = 0
            aFN = AudioByteFrom
            For i = 1 To Loopings
                ' FileGet fills the whole RawArray, 16384 bytes, starting at file position aFN.
                FileGet(fnStream(0), RawArray, aFN)
                System.Buffer.BlockCopy(RawArray, 0, InputBytesArray, aRamValue, RemAudioBytesIn)
                aRamValue = aRamValue + RemAudioBytesIn
                aFN = aFN + RemAudioBytesIn
            Next i
            If Remainders > 0 Then
                ReDim RawArray2(Remainders - 1)
                FileGet(fnStream(0), RawArray2, aFN)
                System.Buffer.BlockCopy(RawArray2, 0, InputBytesArray, aRamValue, Remainders)
            End If
        Else
            'Avoid Chunk reading small files
            FileGet(fnStream(0), InputBytesArray, AudioByteFrom)
        End If

        FileClose(fnStream)

        'final service
        fnGetFileToRam = InputBytesArray
        Exit Function

err_fnGetFileToRam:
        On Error Resume Next
        ' On any failure the result is a one-element array holding 0, never Nothing.
        ReDim fnGetFileToRam(0)
    End Function

    ''' <summary>
    ''' srcBytes is only read. With IsNewFile = False the first 44 bytes of the existing file are
    ''' overwritten, and srcBytes is appended after whatever the file already holds.
    ''' </summary>
    Public Function fnPutRamToFile(ByRef srcBytes() As Byte, ByRef FileInformation As udtWaveFileInformation, Optional ByVal IsNewFile As Boolean = False, Optional ByVal ApplyZeroPadding As Boolean = False, Optional ByVal IsQuiet As Boolean = True) As Boolean
        'Writes the file header from FileInformation, then appends the audio bytes in srcBytes
        'Zero padding bytes may be added at the end (if ApplyZeroPadding = True)
        'The file is deleted first when IsNewFile = True

        'this call writes the file header info and enters all known WAV length information and then
        'recalls fnPutFileInformation to update bChunkDataSize and mChunkDataSize from the final file size

        On Error GoTo err_fnPutRamToFile

        Dim WavFileInfo As udtWavFileInfo

        WavFileInfo.aNumberOfChannels = FileInformation.aNumberOfChannels
        WavFileInfo.bSampleRate = FileInformation.bSampleRate
        WavFileInfo.cSignificantBitsPerSample = FileInformation.cSignificantBitsPerSample
        WavFileInfo.dNumberOfSamples = FileInformation.dNumberOfSamples
        WavFileInfo.eLengthInSeconds = FileInformation.eLengthInSeconds
        WavFileInfo.fFirstAudioByte = FileInformation.fFirstAudioByte
        WavFileInfo.gTotalAudioBytes = FileInformation.gTotalAudioBytes
        WavFileInfo.hFilePath = "" & FileInformation.hFilePath
        WavFileInfo.iFormattedTime = "" & FileInformation.iFormattedTime

        ' The first pass writes a header whose sizes come from dNumberOfSamples. With IsNewFile =
        ' True the file is deleted first, so the header becomes bytes 1 to 44 of an empty file.
        If fnPutFileInformation(FileInformation:=WavFileInfo, IsNewFile:=IsNewFile, IsQuiet:=IsQuiet) = False Then GoTo err_fnPutRamToFile
        ' Append = True places the audio after the header just written.
        My.Computer.FileSystem.WriteAllBytes(WavFileInfo.hFilePath, srcBytes, True)

        FileInformation.hFilePath = WavFileInfo.hFilePath

        '(needed after new file) - call to update the header sizes from the final file size
        If fnPutFileInformation(FileInformation:=WavFileInfo, ApplyZeroPadding:=ApplyZeroPadding, IsQuiet:=IsQuiet) = False Then GoTo err_fnPutRamToFile

        FileInformation.aNumberOfChannels = WavFileInfo.aNumberOfChannels
        FileInformation.bSampleRate = WavFileInfo.bSampleRate
        FileInformation.cSignificantBitsPerSample = WavFileInfo.cSignificantBitsPerSample
        FileInformation.dNumberOfSamples = WavFileInfo.dNumberOfSamples
        FileInformation.eLengthInSeconds = WavFileInfo.eLengthInSeconds
        FileInformation.fFirstAudioByte = WavFileInfo.fFirstAudioByte
        FileInformation.gTotalAudioBytes = WavFileInfo.gTotalAudioBytes
        FileInformation.hFilePath = "" & WavFileInfo.hFilePath
        FileInformation.iFormattedTime = "" & WavFileInfo.iFormattedTime

        fnPutRamToFile = True
        Exit Function

err_fnPutRamToFile:
        On Error Resume Next
        fnPutRamToFile = False
    End Function

    ''' <summary>
    ''' All failures return zeros in every numeric field and "0:00:00.0000" as the time. A file
    ''' dialog is shown only when FilePath is empty and IsQuiet = False.
    ''' </summary>
    Private Function fnGetFileInformation(Optional ByRef FilePath As String = "", Optional ByVal IsQuiet As Boolean = True) As udtWavFileInfo
        'returns WavFileInfo
        'called by outside functions and procedures that ask for one wav file's information
        'Information only mode, does not make any changes to the file
        Dim i As Short
        Dim WavFileInfo As udtWavFileInfo
        Dim TempHeader As udtWavFileHead

        On Error GoTo err_fnGetFileInformation
        If FilePath = "" Then
            If IsQuiet = False Then FilePath = fnGetFilenameOpen()
        End If
        If FilePath = "" Then GoTo err_fnGetFileInformation

        TempHeader = fnGetFileHeader(FilePath:=FilePath)

        ' A missing or unreadable file comes back from fnGetFileHeader with all fields zero, and
        ' fails here on the RIFF id.
        If fnHeaderIsOk(TempHeader, FileSize:=-1) = False Then GoTo err_fnGetFileInformation

        'convert bits-per-sample to bytes-per-sample
        i = TempHeader.kSignificantBitsPerSample / 8

        'write WavFileInfo default values based upon header information
        WavFileInfo.aNumberOfChannels = TempHeader.gNumberOfChannels
        WavFileInfo.bSampleRate = TempHeader.hSampleRate
        WavFileInfo.cSignificantBitsPerSample = TempHeader.kSignificantBitsPerSample

        'convert bits-per-sample to bytes-per-sample
        i = WavFileInfo.cSignificantBitsPerSample / 8

        ' This counts samples across all channels, not frames. For example, 176400 data bytes at
        ' 16 bits gives 88200 samples, which in stereo at 44100 Hz is 1.0 second.
        WavFileInfo.dNumberOfSamples = TempHeader.mChunkDataSize / i
        WavFileInfo.eLengthInSeconds = (TempHeader.mChunkDataSize / i) / TempHeader.gNumberOfChannels / TempHeader.hSampleRate
        ' 12 bytes of RIFF header, 8 bytes of "fmt " id and size, the fmt body, and 8 bytes of
        ' "data" id and size come to 28 + eChunkDataSize, plus 1 for 1-based positions. With a
        ' body of 16 this gives 45.
        WavFileInfo.fFirstAudioByte = 29 + TempHeader.eChunkDataSize
        ' The scanned position replaces the computed one whenever the scan found a "data" id.
        If AudioBytePos > 0 Then WavFileInfo.fFirstAudioByte = AudioBytePos
        WavFileInfo.gTotalAudioBytes = TempHeader.mChunkDataSize
        WavFileInfo.hFilePath = "" & FilePath
        WavFileInfo.iFormattedTime = "" & fnFormatTime(WavFileInfo.eLengthInSeconds)

        ' This limit is just under 10 hours, the largest time fnFormatTime can show.
        If WavFileInfo.eLengthInSeconds > 35999.9999 Then GoTo err_fnGetFileInformation

        fnGetFileInformation = WavFileInfo

        Exit Function
err_fnGetFileInformation:
        On Error Resume Next

        ' hFilePath is left unset on this path.
        With fnGetFileInformation
            .aNumberOfChannels = 0
            .bSampleRate = 0
            .cSignificantBitsPerSample = 0
            .dNumberOfSamples = 0
            .eLengthInSeconds = 0
            .fFirstAudioByte = 0
            .gTotalAudioBytes = 0
            .iFormattedTime = "" & fnFormatTime(.eLengthInSeconds)
        End With
    End Function
    ''' <summary>
    ''' Negative, zero and failing input all give "0:00:00.0000".
    ''' </summary>
    Private Function fnFormatTime(ByVal TotalSeconds As Double) As String
        'formats TotalSeconds as 9:59:59.9999
        'seconds, minutes, hours
        'if 10 hours or more then returns 9:59:59.9999
        Dim hrs As String
        Dim min As String
        Dim sec As String
        Dim msc As String
        Dim tsp As String
        Dim i As Integer
        Dim s As Double
        Dim m As Double
        Dim h As Double

        On Error GoTo err_fnFormatTime

        'set default value
        tsp = "0:00:00.0000"

        'for specific values (meant to be positive values only)
        If TotalSeconds > 0 Then
            'round 4 digits
            s = Math.Round(TotalSeconds, 4)

            ' For example, 3725.5 s gives m = 62 and s = 5.5, then h = 1 and m = 2, formatted as
            ' "1:02:05.5000".
            m = Int(s) \ 60
            s = Math.Round(s - (m * 60), 4)
            If s < 0 Then s = 0

            h = Int(m) \ 60
            m = m - (h * 60)
            If m < 0 Then m = 0

            If s = 0.0001 Then s = 0

            If h > 9 Then
                tsp = "9:59:59.9999"
                'Format times
            Else
                hrs = CStr(h)
                min = Right$("00" & CStr(m), 2)
                ' The "00" prefix guarantees two characters before the decimal point for Mid$, and
                ' "0000" pads the fraction to four digits. For example, 5.5 becomes "005.50000",
                ' giving sec = "05" and fraction "5000".
                msc = "00" & s.ToString(Globalization.CultureInfo.InvariantCulture)
                If InStr(msc, ".") = 0 Then msc = msc & "."
                msc = msc & "0000"
                i = InStr(msc, ".")
                sec = Mid$(msc, i - 2, 2)
                msc = Mid$(msc, i + 1, 4)
                msc = sec & "." & msc
                tsp = hrs & ":" & min & ":" & msc
            End If
        End If

        fnFormatTime = tsp
        Exit Function
err_fnFormatTime:
        On Error Resume Next
        fnFormatTime = "0:00:00.0000"
    End Function
    ''' <summary>
    ''' Builds a full PCM header from FileInformation and writes it. On success fFirstAudioByte is
    ''' always 45, because the header written is always 44 bytes.
    ''' </summary>
    Private Function fnPutFileInformation(ByRef FileInformation As udtWavFileInfo, Optional ByVal IsNewFile As Boolean = False, Optional ByVal ApplyZeroPadding As Boolean = False, Optional ByVal IsQuiet As Boolean = True) As Boolean
        'called by an outside function or procedure to update the WAV file header to conform to the stated
        'input header information in the FileInformation variable

        Dim WavFileHeader As udtWavFileHead   'variable is used temporarly to update the header portion of the wav file

        Dim BytesPerSample As Short
        Dim FilePath As String

        FilePath = FileInformation.hFilePath

        On Error GoTo err_fnPutFileInformation
        If FilePath = "" Then
            If IsQuiet = True Then
                FilePath = FileInformation.hFilePath
            Else
                FilePath = fnGetFilenameSave()
            End If
        End If

        If FilePath = "" Then GoTo err_fnPutFileInformation

        ' Bits are 8, 16, 24 or 32 once fnPutFileHeader has validated the header, so
        ' BytesPerSample is 1 to 4.
        BytesPerSample = FileInformation.cSignificantBitsPerSample / 8             'changes bits-per-sample to bytes-per-sample

        With WavFileHeader
            .aChunkIdRiff = &H46464952             ' "RIFF"
            ' For example, 88200 samples at 2 bytes each gives 176436.
            .bChunkDataSize = 36 + (FileInformation.dNumberOfSamples * BytesPerSample)            '36 = 44 - 8, the rest of the header plus the total audio data
            .cRiffTypeIdWave = &H45564157          '"WAVE"
            .dChunkIdFmt = &H20746D66               '"fmt "
            .eChunkDataSize = 16                   'Always 16 for .fCompressionCode = 1 (PCM)
            .fCompressionCode = 1                  '1=PCM (raw byte arrays)
            .gNumberOfChannels = FileInformation.aNumberOfChannels
            .hSampleRate = FileInformation.bSampleRate
            ' For example, stereo at 44100 Hz with 2 bytes per sample gives 176400 bytes per
            ' second and a block align of 4. These must match the checks in fnHeaderIsOk or the
            ' write is refused.
            .iAverageBytesPerSecond = FileInformation.aNumberOfChannels * FileInformation.bSampleRate * BytesPerSample
            .jBlockAlign = FileInformation.aNumberOfChannels * BytesPerSample
            .kSignificantBitsPerSample = FileInformation.cSignificantBitsPerSample
            .lChunkIdData = &H61746164             '"data"
            .mChunkDataSize = FileInformation.dNumberOfSamples * BytesPerSample    'the total audio data

        End With

        FileInformation.hFilePath = FilePath
        If fnPutFileHeader(FileHeader:=WavFileHeader, FilePath:=FilePath, IsNewFile:=IsNewFile, ApplyZeroPadding:=ApplyZeroPadding) = False Then GoTo err_fnPutFileInformation

        If WavFileHeader.gNumberOfChannels < 1 Then GoTo err_fnPutFileInformation

        If WavFileHeader.hSampleRate < 1 Then GoTo err_fnPutFileInformation

        If WavFileHeader.kSignificantBitsPerSample < 8 Then GoTo err_fnPutFileInformation

        'convert bits-per-sample to bytes-per-sample
        BytesPerSample = (WavFileHeader.kSignificantBitsPerSample) \ 8

        'update all header info found in WavFileHeader, mostly in FileInformation

        FileInformation.dNumberOfSamples = WavFileHeader.mChunkDataSize \ BytesPerSample
        ' For example, 176400 bytes / 2 / (2 * 44100) = 1.0 second.
        FileInformation.eLengthInSeconds = (WavFileHeader.mChunkDataSize / BytesPerSample) / (WavFileHeader.gNumberOfChannels * WavFileHeader.hSampleRate)
        FileInformation.fFirstAudioByte = 45
        FileInformation.gTotalAudioBytes = WavFileHeader.mChunkDataSize
        FileInformation.iFormattedTime = fnFormatTime(FileInformation.eLengthInSeconds)

        fnPutFileInformation = True

        Exit Function
err_fnPutFileInformation:
        On Error Resume Next
        fnPutFileInformation = False
    End Function
    ''' <summary>
    ''' Returns False on the first failed rule. FileSize = -1 skips only the two checks that need
    ''' the real file length.
    ''' </summary>
    Private Function fnHeaderIsOk(ByRef FileHeader As udtWavFileHead, Optional ByVal FileSize As Integer = -1) As Boolean
        'tests header data validity according to the limits of the file type of the header
        'if FileSize value (passed external information) is -1 then no information to test by
        'if FileSize > 0 then test for inconsistency

        On Error GoTo err_fnHeaderIsOk

        Dim MAXwaverate As Integer
        MAXwaverate = 192000           'highest sample rate accepted

        '44 byte header starts off with the value "RIFF" in hex
        If FileHeader.aChunkIdRiff <> &H46464952 Then GoTo err_fnHeaderIsOk             '"RIFF" in hex

        'stated total file size minus the first 8 bytes should equal total file size
        If FileSize > 0 Then
            ' This must match exactly, so a file with any bytes past the stated RIFF size is
            ' rejected.
            If FileHeader.bChunkDataSize <> FileSize - 8 Then GoTo err_fnHeaderIsOk
        End If

        'RIFF type and chunkID should be "WAVE" for all wav files, and should always be the same
        If FileHeader.cRiffTypeIdWave <> &H45564157 Then GoTo err_fnHeaderIsOk          '"WAVE" in hex
        If FileHeader.dChunkIdFmt <> &H20746D66 Then GoTo err_fnHeaderIsOk              '"fmt " in Hex

        If FileHeader.fCompressionCode <> 1 Then
            ' Compression codes 0 and 1 are both accepted.
            If FileHeader.fCompressionCode <> 0 Then GoTo err_fnHeaderIsOk  'Must be zero or one, no other compression code value is allowed
        End If


        Select Case FileHeader.gNumberOfChannels
            Case 1
            Case 2
            Case Else
                GoTo err_fnHeaderIsOk
        End Select

        If FileHeader.hSampleRate < 1 Then GoTo err_fnHeaderIsOk
        If FileHeader.hSampleRate > MAXwaverate Then GoTo err_fnHeaderIsOk

        Select Case FileHeader.kSignificantBitsPerSample       'bits per sample
            Case 8
            Case 16
            Case 24
            Case 32
            Case Else
                GoTo err_fnHeaderIsOk
        End Select

        'Logically, BlockAlign is number of bytes required to capture one tick of time for all channels together
        If FileHeader.jBlockAlign <> FileHeader.gNumberOfChannels * FileHeader.kSignificantBitsPerSample / 8 Then GoTo err_fnHeaderIsOk
        If FileHeader.jBlockAlign < 1 Then GoTo err_fnHeaderIsOk

        ' For example, 44100 Hz with a block align of 4 must state 176400.
        If FileHeader.iAverageBytesPerSecond <> FileHeader.hSampleRate * FileHeader.jBlockAlign Then GoTo err_fnHeaderIsOk
        If FileHeader.iAverageBytesPerSecond < 1 Then GoTo err_fnHeaderIsOk

        If FileHeader.lChunkIdData <> &H61746164 Then GoTo err_fnHeaderIsOk

        'if the audio data reaches past the total file-size then return as a corrupt file
        If FileSize > 0 Then
            ' With a fmt body of 16 this is 44 + mChunkDataSize, the 1-based position of the last
            ' audio byte, which must lie inside the file.
            If 29 + FileHeader.eChunkDataSize + FileHeader.mChunkDataSize - 1 > FileSize Then GoTo err_fnHeaderIsOk
        End If

        'all checks pass:
        fnHeaderIsOk = True
        Exit Function

err_fnHeaderIsOk:
        On Error Resume Next
        fnHeaderIsOk = False
    End Function

    ''' <summary>
    ''' Returns all fields zero for a missing file, a file under 44 bytes, no "data" id, or a header
    ''' that fails fnHeaderIsOk against the real file size.
    ''' </summary>
    Private Function fnGetFileHeader(Optional ByRef FilePath As String = "") As udtWavFileHead
        'return FileHeader for FilePath
        'searches the file for the "RIFF", "WAVE", "fmt " and "data" chunk ids
        'and reads the header values at their positions relative to those ids

        On Error GoTo err_fnGetFileHeader

        Dim fnStream(1) As Integer
        Dim HeaderInfo As System.IO.FileInfo
        Dim FileHeader As udtWavFileHead

        Dim FileSize As Long
        Dim StdHead As String

        Dim tmp2 As Short
        Dim tmp4 As Integer
        Dim tmpSize As Integer
        Dim tmpRate As Integer

        Dim RIFFpos As Long
        Dim typeWAVEpos As Long
        Dim fmtpos As Long
        Dim Datapos As Long

        'check for existence of file
        If My.Computer.FileSystem.FileExists(FilePath) = False Then
            GoTo err_fnGetFileHeader
        End If
        HeaderInfo = My.Computer.FileSystem.GetFileInfo(FilePath)
        FileSize = HeaderInfo.Length
        If FileSize < 44 Then
            GoTo err_fnGetFileHeader
        End If

        '"RIFF" is 1179011410
        '"WAVE" is 1163280727
        '"fmt" followed by a space is 544501094
        '"data" is 1635017060

        StdHead = "1234"

        'open file and search for header information
        fnStream(0) = FreeFile()
        ' StdHead is preset to 4 characters because FileGet into a String reads as many bytes as
        ' the string already holds.
        FileOpen(fnStream(0), FilePath, OpenMode.Binary, OpenAccess.Read, Share:=OpenShare.Default, RecordLength:=4)

        RIFFpos = 0
        typeWAVEpos = 0
        fmtpos = 0
        Datapos = 0
        AudioBytePos = 0

        ' Only odd 1-based positions are tested, which are the even offsets where RIFF chunk ids
        ' are word-aligned. The search covers the first third of the file length. Each id is
        ' looked for only after the previous one has been found.
        For x As Long = 1 To LOF(fnStream(0)) \ 3 Step 2
            FileGet(fnStream(0), StdHead, x)
            If RIFFpos < 1 Then
                If StdHead = "RIFF" Then RIFFpos = x
            Else
                If typeWAVEpos < RIFFpos + 4 Then
                    If StdHead = "WAVE" Then typeWAVEpos = x
                Else
                    If fmtpos < typeWAVEpos + 4 Then
                        If Left$(StdHead, 3) = "fmt" Then
                            fmtpos = x
                        End If
                    Else
                        If Datapos < 1 + 36 Then
                            If StdHead = "data" Then
                                Datapos = x
                                ' For example, "data" at position 37 gives 45.
                                AudioBytePos = Datapos + (4) + 4  'skip over the "data" id and the four bytes of the audio data size
                                Exit For
                            End If
                        Else
                            If StdHead = "data" Then
                                FileClose(fnStream)
                                GoTo err_fnGetFileHeader
                            End If
                        End If
                    End If
                End If
            End If
        Next x

        ' Without a "data" id, control falls through to the zeroed return below.
        If Datapos < 37 Then
            FileClose(fnStream)
        Else

            FileGet(fnStream(0), tmp4, RIFFpos)           'should receive "RIFF"
            FileHeader.aChunkIdRiff = tmp4

            FileGet(fnStream(0), tmp4, typeWAVEpos)          'should receive "WAVE"
            FileHeader.cRiffTypeIdWave = tmp4


            FileGet(fnStream(0), tmp4, fmtpos)          'should receive "fmt "
            FileHeader.dChunkIdFmt = tmp4

            FileGet(fnStream(0), tmp4, Datapos)          'should receive "data"
            FileHeader.lChunkIdData = tmp4

            FileGet(fnStream(0), tmpSize, RIFFpos + 4)
            FileHeader.bChunkDataSize = tmpSize

            FileGet(fnStream(0), tmpSize, fmtpos + 4)
            FileHeader.eChunkDataSize = tmpSize

            FileGet(fnStream(0), tmpSize, Datapos + 4)
            FileHeader.mChunkDataSize = tmpSize

            ' The offsets from the "fmt " id are: size +4, code +8, channels +10, rate +12, bytes
            ' per second +16, block align +20, bits +22.
            FileGet(fnStream(0), tmpRate, fmtpos + 12)
            FileHeader.hSampleRate = tmpRate

            FileGet(fnStream(0), tmpRate, fmtpos + 16)
            FileHeader.iAverageBytesPerSecond = tmpRate

            FileClose(fnStream)

            fnStream(0) = FreeFile()
            FileOpen(fnStream(0), FilePath, OpenMode.Binary, OpenAccess.Read, Share:=OpenShare.Default, RecordLength:=2)

            FileGet(fnStream(0), tmp2, fmtpos + 8)
            FileHeader.fCompressionCode = tmp2

            FileGet(fnStream(0), tmp2, fmtpos + 10)
            FileHeader.gNumberOfChannels = tmp2

            FileGet(fnStream(0), tmp2, fmtpos + 20)
            FileHeader.jBlockAlign = tmp2

            FileGet(fnStream(0), tmp2, fmtpos + 22)
            FileHeader.kSignificantBitsPerSample = tmp2

            FileClose(fnStream)

            ' This uses the real file size, so the RIFF size and data extent are checked against
            ' the disk.
            If fnHeaderIsOk(FileHeader, FileSize) = False Then GoTo err_fnGetFileHeader

            fnGetFileHeader = FileHeader
            Exit Function
        End If

        'returns 0 in all fields if the file is missing or its header is not valid
err_fnGetFileHeader:
        On Error Resume Next
        With fnGetFileHeader
            .aChunkIdRiff = 0
            .bChunkDataSize = 0
            .cRiffTypeIdWave = 0
            .dChunkIdFmt = 0
            .eChunkDataSize = 0
            .fCompressionCode = 0
            .gNumberOfChannels = 0
            .hSampleRate = 0
            .iAverageBytesPerSecond = 0
            .jBlockAlign = 0
            .kSignificantBitsPerSample = 0
            .lChunkIdData = 0
            .mChunkDataSize = 0
        End With
    End Function

    ''' <summary>
    ''' With IsNewFile = True the sizes in FileHeader are written unchanged. Otherwise they are
    ''' replaced from the file length and written back to FileHeader, since it is passed ByRef.
    ''' </summary>
    Private Function fnPutFileHeader(ByRef FileHeader As udtWavFileHead, Optional ByRef FilePath As String = "", Optional ByVal IsNewFile As Boolean = False, Optional ByVal ApplyZeroPadding As Boolean = False) As Boolean
        'writes the 44 byte header at the start of the file
        'changes bChunkDataSize and mChunkDataSize to the file size when the file is not new
        'user is resposible for all other input header data, checked by calling fnHeaderIsOk
        'does not change audio bytes except to append zeros if needed (ApplyZeroPadding = True)

        On Error GoTo err_fnPutFileHeader

        Dim aFN As Integer
        Dim Filler As Byte
        Dim Loopings As Integer
        Dim Padding As Integer
        Dim Remainders As Integer

        Dim fnStream(0) As Integer

        'call additional input checking procedure

        If fnHeaderIsOk(FileHeader) = False Then GoTo err_fnPutFileHeader
        If FilePath = "" Then GoTo err_fnPutFileHeader

        If IsNewFile = True Then
            If My.Computer.FileSystem.FileExists(FilePath) = True Then My.Computer.FileSystem.DeleteFile(FilePath)
        End If

        'open or create a new file
        fnStream(0) = FreeFile()
        ' Binary mode creates a missing file and does not truncate an existing one.
        FileOpen(fnStream(0), FilePath, OpenMode.Binary, OpenAccess.Write, Share:=OpenShare.Default, RecordLength:=44)

        aFN = 1
        ' The structure is written at byte 1, covering bytes 1 to 44.
        FilePut(fnStream(0), FileHeader, aFN)

        If IsNewFile = False Then
            ' Padding is the number of bytes currently after the header.
            Padding = LOF(fnStream(0)) - 44
            If Padding > 0 Then
                If ApplyZeroPadding = True Then
                    Loopings = Padding \ FileHeader.jBlockAlign
                    ' Appends the zero bytes that complete the last block. For example, 9 audio
                    ' bytes with a block align of 4 appends 3 zeros, making 12.
                    Remainders = (FileHeader.jBlockAlign - Padding Mod FileHeader.jBlockAlign) Mod FileHeader.jBlockAlign

                    If Remainders > 0 Then
                        Filler = 0
                        For i As Integer = 1 To Remainders
                            FilePut(fnStream(0), Filler, LOF(fnStream(0)) + 1)
                        Next
                    End If
                End If
            End If
            ' For example, a 176444-byte file gives 176436 and 176400.
            FileHeader.bChunkDataSize = LOF(fnStream(0)) - 8
            FileHeader.mChunkDataSize = FileHeader.bChunkDataSize - 36
            ' Positions 5 and 41 are the 1-based places of bChunkDataSize and mChunkDataSize in
            ' the 44-byte layout.
            FilePut(fnStream(0), FileHeader.bChunkDataSize, 5)
            FilePut(fnStream(0), FileHeader.mChunkDataSize, 41)
        End If

        FileClose(fnStream)
        fnPutFileHeader = True

        Exit Function

err_fnPutFileHeader:
        On Error Resume Next
        fnPutFileHeader = False
    End Function

    ''' <summary>
    ''' Returns "" on cancel or error.
    ''' </summary>
    Public Function fnGetFilenameOpen(Optional ByVal DefaultTitle As String = "Open your wave file...", Optional ByVal DefaultFilter As String = "Wave Types (*.WAV)|*.wav|All types (*.*)|*.*") As String
        'common open file dialog box, only allows one file selection at a time
        On Error GoTo err_fnGetFilenameOpen

        Dim FileName As New OpenFileDialog

        With FileName
            .ReadOnlyChecked = True
            .Multiselect = False
            .Title = DefaultTitle
            .Filter = DefaultFilter
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                fnGetFilenameOpen = .FileName
                Exit Function
            End If
        End With

err_fnGetFilenameOpen:
        On Error Resume Next
        fnGetFilenameOpen = ""
    End Function
    ''' <summary>
    ''' Returns "" on cancel or error. DefaultExt is added when the typed name has no extension.
    ''' </summary>
    Public Function fnGetFilenameSave(Optional ByVal DefaultTitle As String = "Save your wave file...", Optional ByVal DefaultFilter As String = "Wave Types (*.WAV)|*.wav|All types (*.*)|*.*", Optional ByVal DefaultExtension As String = "wav") As String
        'classical save as dialog box, returns the chosen file specification
        On Error GoTo err_fnGetFilenameSave

        Dim FileName As New SaveFileDialog

        With FileName
            .SupportMultiDottedExtensions = False
            .Title = DefaultTitle
            .Filter = DefaultFilter
            .DefaultExt = DefaultExtension
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                fnGetFilenameSave = .FileName
                Exit Function
            End If
        End With

err_fnGetFilenameSave:
        On Error Resume Next
        fnGetFilenameSave = ""
    End Function
    ''' <summary>
    ''' Returns "" on cancel or error. A blank description leaves the dialog's own default.
    ''' </summary>
    Public Function fnGetFoldernameOpen(Optional ByVal DefaultDescription As String = "") As String
        'folder browser dialog box, returns the selected folder
        On Error GoTo err_fnGetFoldernameOpen

        Dim fbd As New FolderBrowserDialog()
        With fbd
            .ShowNewFolderButton = True
            DefaultDescription = Trim(DefaultDescription)
            If DefaultDescription <> "" Then
                .Description = DefaultDescription
            End If
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                fnGetFoldernameOpen = .SelectedPath
                Exit Function
            End If
        End With

err_fnGetFoldernameOpen:
        On Error Resume Next
        fnGetFoldernameOpen = ""
    End Function

End Module
