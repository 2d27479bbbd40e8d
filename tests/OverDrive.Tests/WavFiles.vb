Imports System.IO
Imports System.Linq

''' <summary>
''' Writes the 16-bit PCM files the tests feed the program, and reads back what it wrote.
''' </summary>
Public Class WavFile
    Public Channels As Integer
    Public Bits As Integer
    Public Rate As Integer
    ''' <summary>
    ''' Indexed as Samples(channel)(frame), with each value scaled to about -1 to 1.
    ''' </summary>
    Public Samples()() As Double

    Public ReadOnly Property Seconds As Double
        Get
            ' Frames per channel over the rate. For example, 88200 frames at 44100 Hz gives 2.0
            ' seconds. Channel 0 must already be filled by Read.
            Return Samples(0).Length / Rate
        End Get
    End Property

    ''' <summary>
    ''' Each channel is a sine of its own amplitude and frequency, swelling over time, with a last
    ''' quarter near silence.
    ''' </summary>
    Public Shared Function Write(path As String, seconds As Double, ParamArray amplitudes() As Double) As String
        Dim rate As Integer = 44100
        ' Rounded to whole frames, so 1.5 seconds gives 66150 frames.
        Dim frames As Integer = CInt(seconds * rate)
        Dim channels As Integer = amplitudes.Length
        Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
        Using writer As New BinaryWriter(File.Create(path))
            ' The RIFF size is the 36 header bytes after it plus the data bytes. For one second of
            ' stereo, 44100 × 2 × 2 = 176400 data bytes gives 176436.
            writer.Write("RIFF".ToCharArray()) : writer.Write(36 + frames * channels * 2)
            writer.Write("WAVEfmt ".ToCharArray()) : writer.Write(16) : writer.Write(CShort(1)) : writer.Write(CShort(channels))
            ' These are the byte rate, the block align (two bytes per channel per frame) and 16
            ' bits per sample, matching the 16-bit samples written below.
            writer.Write(rate) : writer.Write(rate * channels * 2) : writer.Write(CShort(channels * 2)) : writer.Write(CShort(16))
            writer.Write("data".ToCharArray()) : writer.Write(frames * channels * 2)
            For frame As Integer = 0 To frames - 1
                ' Cycles once a second between 0.3 and 1.0. At frame 22050 it is sin(π/2), so the
                ' swell is 1.0. From three quarters of the frames onward (integer division) it is
                ' scaled by 0.01.
                Dim swell As Double = (0.3 + 0.7 * Math.Abs(Math.Sin(Math.PI * frame / rate))) * If(frame < frames * 3 \ 4, 1, 0.01)
                For channel As Integer = 0 To channels - 1
                    ' Channel c plays 440·(c+1) Hz. Amplitudes must stay at or below 1, or the
                    ' product can leave Short's range and CShort throws OverflowException.
                    writer.Write(CShort(32767 * amplitudes(channel) * swell * Math.Sin(2 * Math.PI * 440 * (channel + 1) * frame / rate)))
                Next
            Next
        End Using
        Return path
    End Function

    Public Shared Function Read(path As String) As WavFile
        Dim wav As New WavFile
        Using reader As New BinaryReader(File.OpenRead(path))
            ' Skips the 12-byte RIFF header. After that the loop walks chunks by id and size,
            ' skipping unknown ones, so a file without a data chunk ends in EndOfStreamException.
            reader.ReadBytes(12)
            Do
                Dim chunk As New String(reader.ReadChars(4))
                Dim size As Integer = reader.ReadInt32()
                If chunk = "fmt " Then
                    Dim format() As Byte = reader.ReadBytes(size)
                    ' These are fmt offsets for channels (2), sample rate (4) and bits per sample
                    ' (14). The fmt chunk must come before data, because data decoding uses Bits
                    ' and Channels.
                    wav.Channels = BitConverter.ToInt16(format, 2)
                    wav.Rate = BitConverter.ToInt32(format, 4)
                    wav.Bits = BitConverter.ToInt16(format, 14)
                ElseIf chunk = "data" Then
                    Dim bytesPer As Integer = wav.Bits \ 8
                    Dim data() As Byte = reader.ReadBytes(size)
                    ' For example, 176400 bytes of 16-bit stereo is 176400 \ 4 = 44100 frames.
                    Dim frames As Integer = data.Length \ (bytesPer * wav.Channels)
                    ReDim wav.Samples(wav.Channels - 1)
                    For channel As Integer = 0 To wav.Channels - 1
                        ReDim wav.Samples(channel)(frames - 1)
                        For frame As Integer = 0 To frames - 1
                            ' Samples are interleaved, so frame 10 of channel 1 in 16-bit stereo
                            ' starts at (20 + 1) × 2 = 42.
                            Dim at As Integer = (frame * wav.Channels + channel) * bytesPer
                            Select Case bytesPer
                                ' 8-bit samples are unsigned, centred on 128.
                                Case 1 : wav.Samples(channel)(frame) = (data(at) - 128) / 128.0
                                Case 2 : wav.Samples(channel)(frame) = BitConverter.ToInt16(data, at) / 32768.0
                                ' The three little-endian bytes are placed at the top of an Int32,
                                ' and the arithmetic shift right by 8 sign-extends them. For
                                ' example, bytes 00 00 80 give -8388608, which is -1.0.
                                Case 3 : wav.Samples(channel)(frame) = ((CInt(data(at + 2)) << 24 Or CInt(data(at + 1)) << 16 Or CInt(data(at)) << 8) >> 8) / 8388608.0
                                ' Any other width is read as 32-bit integer PCM.
                                Case Else : wav.Samples(channel)(frame) = BitConverter.ToInt32(data, at) / 2147483648.0
                            End Select
                        Next
                    Next
                    Return wav
                Else
                    reader.ReadBytes(size)
                End If
            Loop
        End Using
    End Function

    Public Shared Function Rms(samples() As Double) As Double
        ' Root mean square, so a full-scale sine gives about 0.707. An empty array gives NaN
        ' (0/0).
        Return Math.Sqrt(samples.Sum(Function(sample) sample * sample) / samples.Length)
    End Function

    ''' <summary>
    ''' The share of samples, over the two channels' common length, that differ by more than two
    ''' steps of the given bit depth, so more than rounding to that depth does.
    ''' </summary>
    Public Shared Function ChangedShare(a() As Double, b() As Double, bits As Integer) As Double
        Dim length As Integer = Math.Min(a.Length, b.Length)
        Dim changed As Integer = 0
        For index As Integer = 0 To length - 1
            ' The threshold is two steps of the given depth. At 16 bits that is 2 / 32768, about
            ' 0.000061.
            If Math.Abs(a(index) - b(index)) > 2 / 2 ^ (bits - 1) Then changed += 1
        Next
        ' A common length of zero gives NaN.
        Return changed / length
    End Function
End Class
