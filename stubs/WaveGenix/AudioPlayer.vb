' Stand-in for the audio player library (WaveGenix.AudioPlayer in the code), which plays WAV
' files on the sound device and which no registry serves. It has no sound device: it keeps each
' track's file, volume and transport state, and writes one line to standard output for each play,
' pause and stop.
Imports WaveGenixAudioPlayer

Namespace WaveGenixAudioPlayer

    Public Class AudioTrack
        Public FilePath As String
        Public Volume As Double = 1.0
        Public State As String = "stopped"
        Public Looping As Boolean
    End Class

End Namespace

Namespace WaveGenix

    Public Class AudioPlayer

        Private ReadOnly tracks As New System.Collections.Generic.List(Of AudioTrack)

        ''' <summary>
        ''' Opens a WAV file as a new track and returns its index, or -1 when the file cannot be
        ''' opened as a RIFF WAVE file.
        ''' </summary>
        Public Function AudioObjectCreate(ByVal windowHandle As IntPtr, ByVal wavPath As String, ByVal device As Integer) As Integer
            Try
                Dim header(11) As Byte
                Using stream As New System.IO.FileStream(wavPath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                    If stream.Read(header, 0, 12) < 12 Then Return -1
                End Using
                Dim text As String = System.Text.Encoding.ASCII.GetString(header)
                If text.Substring(0, 4) <> "RIFF" OrElse text.Substring(8, 4) <> "WAVE" Then Return -1
            Catch ex As Exception
                Return -1
            End Try
            tracks.Add(New AudioTrack With {.FilePath = wavPath})
            Return tracks.Count - 1
        End Function

        Public Function AudioSettingsVolumeGet(ByVal track As Integer) As Double
            If track < 0 OrElse track >= tracks.Count Then Return 0
            Return tracks(track).Volume
        End Function

        Public Function AudioSettingsVolumeSet(ByVal track As Integer, ByVal volume As Double) As Boolean
            If track < 0 OrElse track >= tracks.Count Then Return False
            tracks(track).Volume = volume
            Return True
        End Function

        Public Function AudioTransportPlay(ByVal track As Integer, ByVal looping As Boolean) As Boolean
            Return setState(track, "play", looping)
        End Function

        Public Function AudioTransportPause(ByVal track As Integer) As Boolean
            Return setState(track, "pause", False)
        End Function

        Public Function AudioTransportStop(ByVal track As Integer) As Boolean
            Return setState(track, "stop", False)
        End Function

        ''' <summary>
        ''' Starts the queued transport changes of all tracks together; the tracks here change
        ''' state at once, so there is nothing left to line up.
        ''' </summary>
        Public Function AudioTransportSynch() As Boolean
            Return True
        End Function

        ' Track -1 means every track.
        Private Function setState(ByVal track As Integer, ByVal action As String, ByVal looping As Boolean) As Boolean
            If track >= tracks.Count OrElse track < -1 Then Return False
            For index As Integer = 0 To tracks.Count - 1
                If track = -1 OrElse track = index Then
                    tracks(index).State = action
                    If action = "play" Then tracks(index).Looping = looping
                End If
            Next
            Dim line As String = "AudioPlayer " & action & ":"
            For index As Integer = 0 To tracks.Count - 1
                line &= " [" & index & "] " & tracks(index).FilePath & " volume " & tracks(index).Volume.ToString("0.000", Globalization.CultureInfo.InvariantCulture) & " " & tracks(index).State & ";"
            Next
            Console.WriteLine(line)
            Console.Out.Flush()
            Return True
        End Function

    End Class

End Namespace
