Module modWavePlay7
    ''' <summary>
    ''' True only means the command was started, not that playback happened.
    ''' </summary>
    Public Function fnSoundPlay(ByVal FilePath As String) As Boolean
        'returns True if the file was handed to the shell
        'only file names ending in ".wav" are accepted
        'the file is passed to explorer.exe, which opens it with the program registered for wav files

        On Error GoTo err_fnSoundPlay
        ' The check ignores case, so a name ending in ".WAV" is accepted too.
        If LCase(Trim(Right(FilePath, 4))) <> ".wav" Then GoTo err_fnSoundPlay

        'the file name is quoted so that paths with spaces stay one argument
        ' Wait = False returns at once without waiting for the player.
        Shell("explorer.exe """ & LCase(FilePath) & """", vbMaximizedFocus, False)

        fnSoundPlay = True
        Exit Function

err_fnSoundPlay:
        On Error Resume Next
        fnSoundPlay = False
    End Function
End Module
