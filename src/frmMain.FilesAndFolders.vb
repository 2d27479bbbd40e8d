' Manages the form's choice of source and destination wave files and folders, keeping the open
' path, the save path and the stored source measurements consistent with each other. Choosing a
' different source file or folder stops playback through wgMixer and clears the Source* analysis
' fields before the new path is stored, and setControls then refreshes the form. AssignOpenFile
' and AssignSaveFileAs both rename the save target with a fresh timestamp and random suffix
' whenever it would match the source file, so the output path does not equal the input path.
' FolderCopy rebuilds a folder tree under a destination folder and shows a message box when that
' fails.
Imports VB = Microsoft.VisualBasic
Imports WaveGenix
Imports System
Imports System.IO

Partial Public NotInheritable Class frmMain
    Inherits System.Windows.Forms.Form

#Region "PRIVATE VARIABLES"

#End Region 'END PRIVATE VARIABLES

#Region "PRIVATE SUBS & FUNCTIONS"

    ''' <summary>
    ''' Uses forcedPath when it is non-blank and otherwise asks the user through the open dialog; a
    ''' blank result from the dialog leaves every stored path untouched.
    ''' </summary>
    Private Sub AssignOpenFile(Optional forcedPath As String = "")
        Dim TmpString As String = Trim(forcedPath)
        If TmpString = "" Then
            TmpString = fnWrap_GetFilePathOpen("Open your wave file...", "Wave Types (*.WAV)|*.wav")
        End If
        If TmpString <> "" Then
            ' Integer division twice truncates to whole megabytes, so a 5,500,000-byte file gives
            ' 5371 and then 5.
            Dim fileSizeMb As Int32 = CInt(FileLen(TmpString) \ 1024 \ 1024)
            If fileSizeMb > booleanMuteAll AndAlso fileSizeMb > booleanMuteAll Then
                ' The warning and early exit happen only in single-file mode; if the file is over
                ' the limit and single-file mode is off, neither branch below runs and nothing is
                ' assigned.
                If Me.radFileSingle.Checked = True Then
                    MsgBox(fnStereoFromMono("HkV{H>I-O23H?%HV,%V\cHk*%FH2-OJ") & CStr(fileSizeMb) & fnStereoFromMono("?%H8IO%jk2H!|H") & Chr(13) & fnStereoFromMono("FOH{23UH?%V{HjI%?-HIO%{3*-U%I35H{Ik%,%FFkH2OFHkj23*HOO{") & Chr(13) & fnStereoFromMono("pkj3a,3UH?*OO{HjI%2k{?35HO%>-3Hl%Ikxk(3NHkV{") & Chr(13) & " " & Chr(13) & fnStereoFromMono("k*~3{Uk,,3HR**3-?-Hk23H?k*%FHO%>-3HAk*-2H*32kIkjH3H?T") & Chr(13) & fnStereoFromMono("HI3V{H??k*Hk23HRkV{HF%") & booleanMuteAll & fnStereoFromMono("Ok2k{?HFOHk{-I%5HQH+k{O)Hp!|H") & Chr(13) & fnStereoFromMono("R*Vj-O2H?%H?{%~HGQHI%Hr£aHQp}}H{3H?k*U53?Hk(3\H|^$") & Chr(13) & fnStereoFromMono("pI%5H0H!|H pBuHk~H>*-O\Hr£aHS QfH{%~:S_HV,:SHp?jk5HQpoQ") & Chr(13) & " " & Chr(13) & fnStereoFromMono("WI%3j3HR2{H>I3Hk*%FH2k**35?H3Hk?OOV^"), vbExclamation, fnStereoFromMono("pppj%~HOO{H?%Hk*%FH2-OJ"))
                    Exit Sub
                End If
            Else
                ' If the new source equals the current save target, a new save name is built
                ' first, because AssignSaveFileAs compares against arrayPathOpen(0), which still
                ' holds the previous source at this point.
                If TmpString = arrayPathSave(0) Then
                    ' Each Rnd term rounds to a value from 500 to 1000, and the two are joined as
                    ' text, giving a suffix of six to eight digits.
                    Dim newRandomNumber As String = CStr(Math.Round((1 + Rnd(1)) * 500.0)) & CStr(Math.Round((1 + Rnd(1)) * 500.0))
                    Dim fileStem As String = VB.Left(TmpString, Len(TmpString) - 4)
                    ' Strips an earlier suffix so stamps do not pile up; the string is reversed so
                    ' InStr finds the last underscore of the original name.
                    If InStr(fileStem, "_") > 0 Then
                        fileStem = StrReverse(fileStem)
                        Dim underscorePos As Int32 = InStr(fileStem, "_")
                        If underscorePos > 1 Then
                            Dim lastSegment As String = StrReverse(VB.Left(fileStem, underscorePos - 1))
                            ' The segment after the last underscore counts as an old stamp only if
                            ' it is at least 14 characters long and starts with the current year.
                            ' Take_ followed by this year's stamp and a suffix, for example,
                            ' returns to Take, while a stamp from an earlier year is kept.
                            If Len(lastSegment) >= 14 AndAlso VB.Left(lastSegment, 4) = Mid(DateString, 7, 4) Then
                                fileStem = VB.Right(fileStem, Len(fileStem) - underscorePos)
                            End If
                        End If
                        fileStem = StrReverse(fileStem)
                    End If
                    Dim fileExtension As String = VB.Right(TmpString, 4)
                    Dim newStamp As String = DateString & "," & TimeString
                    ' DateString is MM-dd-yyyy and TimeString is HH:mm:ss, so the positions taken
                    ' from the joined string produce a 14-character yyyyMMddHHmmss stamp.
                    newStamp = Mid(newStamp, 7, 4) & VB.Left(newStamp, 2) & Mid(newStamp, 4, 2) & Mid(newStamp, 12, 2) & Mid(newStamp, 15, 2) & Mid(newStamp, 18, 2)
                    AssignSaveFileAs(fileStem & "_" & newStamp & newRandomNumber & fileExtension)
                End If

                ' Reselecting the file that is already open keeps its analysis. Any other path
                ' stops transport and resets every measurement so figures from the previous file
                ' are not shown for the new one.
                If TmpString <> arrayPathOpen(0) Then
                    If wgMixer IsNot Nothing Then
                        wgMixer.AudioTransportStop(-1)
                    End If
                    SourceBitdepth = 0
                    SourceBpmLeft = 0
                    SourceBpmRight = 0
                    SourceChannels = 0
                    SourceFilename = ""
                    SourceImagePlotLeft = New clsWaveImage7
                    SourceImagePlotRight = New clsWaveImage7
                    SourceMaxAmp = 0
                    SourceMaxAmpLeft = 0
                    SourceMaxAmpRight = 0
                    SourceNoiseRmsLeft = 0
                    SourceNoiseRmsRight = 0
                    ReDim SourcePeakMapL(0)
                    ReDim SourcePeakMapR(0)
                    SourceRmsLeft = 0
                    SourceRmsRight = 0
                    SourceSamplerate = 0
                    SourceTimeSeconds = 0
                    ReDim arrayPathOpen(0)
                    arrayPathOpen(0) = TmpString
                    SourceFilename = (arrayPathOpen(0))
                    ' The label shows the path through trimmedString with a limit of 72 and the
                    ' marker [...]; the full path stays in arrayPathOpen(0) and SourceFilename.
                    labOpenFile.Text = "  " + trimmedString(SourceFilename, 72, "[...]")
                    Call setControls()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the destination file. A path equal to the current save path changes nothing, and a path
    ''' equal to the open file is renamed with a stamp and random suffix so the source is not
    ''' overwritten.
    ''' </summary>
    Private Sub AssignSaveFileAs(Optional forcedPath As String = "")
        Dim TmpString As String = Trim(forcedPath)
        If TmpString = "" Then
            TmpString = fnWrap_GetFilePathSave("Save your wave file...", "Wave Types (*.WAV)|*.wav")
        End If
        If TmpString <> "" Then
            If arrayPathSave(0) <> TmpString Then
                If TmpString = arrayPathOpen(0) Then
                    Dim newRandomNumber As String = CStr(Math.Round((1 + Rnd(1)) * 500.0)) & CStr(Math.Round((1 + Rnd(1)) * 500.0))
                    Dim newStamp As String = DateString & "," & TimeString
                    newStamp = Mid(newStamp, 7, 4) & VB.Left(newStamp, 2) & Mid(newStamp, 4, 2) & Mid(newStamp, 12, 2) & Mid(newStamp, 15, 2) & Mid(newStamp, 18, 2)
                    ' The last four characters are assumed to be the extension, such as .wav, and
                    ' are removed here and added back below.
                    Dim fileStem As String = VB.Left(TmpString, Len(TmpString) - 4)
                    If InStr(fileStem, "_") > 0 Then
                        fileStem = StrReverse(fileStem)
                        Dim underscorePos As Int32 = InStr(fileStem, "_")
                        If underscorePos > 1 Then
                            Dim lastSegment As String = StrReverse(VB.Left(fileStem, underscorePos - 1))
                            If Len(lastSegment) >= 14 AndAlso VB.Left(lastSegment, 4) = Mid(DateString, 7, 4) Then
                                fileStem = VB.Right(fileStem, Len(fileStem) - underscorePos)
                            End If
                        End If
                        fileStem = StrReverse(fileStem)
                    End If
                    Dim fileExtension As String = VB.Right(TmpString, 4)
                    TmpString = fileStem & "_" & newStamp & newRandomNumber & fileExtension
                End If
                ' Single-element array holding the save path; DestinationFilename mirrors it for
                ' the rest of the form.
                ReDim arrayPathSave(0)
                arrayPathSave(0) = TmpString
                DestinationFilename = (arrayPathSave(0))
                labSaveFileAs.Text = "  " + trimmedString(arrayPathSave(0), 72, "[...]")
                Call setControls()
            End If
        End If
    End Sub

    Private Sub fillDirList()
    End Sub

#End Region 'END PRIVATE SUBS & FUNCTIONS

#Region "HANDLES"

    Private Sub cmdOpenFolder_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs _
    ) Handles cmdOpenFolder.Click
        ' A cancelled dialog returns an empty string and leaves everything as it was.
        Dim TmpString As String = fnWrap_GetFolderPath("Locate your main source audio folder here...")
        If TmpString <> "" Then
            ' Changing the source folder invalidates any loaded file's analysis, so playback is
            ' stopped and the same fields reset as in AssignOpenFile; the open file path itself is
            ' not cleared.
            If folPathOpen <> TmpString Then
                If wgMixer IsNot Nothing Then
                    wgMixer.AudioTransportStop(-1)
                End If
                SourceBitdepth = 0
                SourceBpmLeft = 0
                SourceBpmRight = 0
                SourceChannels = 0
                SourceFilename = ""
                SourceImagePlotLeft = New clsWaveImage7
                SourceImagePlotRight = New clsWaveImage7
                SourceMaxAmp = 0
                SourceMaxAmpLeft = 0
                SourceMaxAmpRight = 0
                SourceNoiseRmsLeft = 0
                SourceNoiseRmsRight = 0
                ReDim SourcePeakMapL(0)
                ReDim SourcePeakMapR(0)
                SourceRmsLeft = 0
                SourceRmsRight = 0
                SourceSamplerate = 0
                SourceTimeSeconds = 0
                folPathOpen = TmpString
                labOpenFolder.Text = "  " + trimmedString(folPathOpen, 80, "[...]")
                Call setControls()
            End If
        End If
    End Sub

    Private Sub cmdSaveFolder_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs _
    ) Handles cmdSaveFolder.Click
        ' The save folder is accepted only if it differs from the open folder and does not contain
        ' the open folder's path as a substring, which rules out the open folder and folders
        ' inside it.
        Dim openFolder As String = folPathOpen
        Dim saveFolder As String
        Dim TmpString As String = fnWrap_GetFolderPath("This is where your processed source material (and other non-processed files) will be saved...")
        If TmpString <> "" Then
            If folPathSave <> TmpString Then
                saveFolder = TmpString
                If saveFolder <> openFolder Then
                    ' InStr returns 1 when openFolder is empty, so until a source folder has been
                    ' chosen every save folder falls through to the warning below.
                    If InStr(saveFolder, openFolder) <= 0 Then
                        folPathSave = saveFolder
                        labSaveFolder.Text = "  " + trimmedString(folPathSave, 80, "[...]")
                        Call setControls()
                        Exit Sub
                    End If
                End If
            Else
                ' Picking the folder that is already the save folder leaves without a message. A
                ' cancelled dialog or a rejected folder reaches the warning.
                Exit Sub
            End If
        End If

        MsgBox(fnStereoFromMono("pV{3UHk,2-O?HI%35H2-ORHV{%\H{,%*FIO,H{[I?kO>H{%Hk2-?Hka35H>I3H2k>*OFH>k%F%*3-tH3Hk?OOV,HA2O22kH?%V{H>%O(3HO7HWjI%??k,O2UHjI%2->Hk2kV{H>k(3?Hk~HO{H?k*%FH2OFHk*~%??OU5%H{%H?ka35H?%V7HpV{3UHjI%??k,O2UHO%>-3Hk,2-O?H>k%F%,kU?HR*?-O%(k2UH2-ORHV{%\H?{,%*FIO,H{%H2OHR{U5kH?[{%H2kV{%1Hp2O22kHI3HjI%?-3,H?%HRF%,kU?HO{HjI%{U5k{{3Hk2[-ORH2k>*OFHIO%{3I%{?k>HkV7"), vbExclamation, fnStereoFromMono("ppp2O22kH2k>*Ov"))

    End Sub

    Private Sub labSaveFolder_TextChanged( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs _
    ) Handles labSaveFolder.TextChanged

    End Sub

    ''' <summary>
    ''' Recreates the folder structure of SrcFolder under DstFolder. Only directories are created
    ''' here; no files are copied by this routine.
    ''' </summary>
    Private Sub FolderCopy( _
        ByVal SrcFolder As String, _
        ByVal DstFolder As String, _
        ByVal IncludeSubfolders As Boolean _
    )
        'Do not add a trailing slash -- this routine will add one where appropriate.

        Dim I As Int32
        ' S first holds the last folder name of the source and is later reused for each mapped
        ' destination path.
        Dim S As String

        ' Any runtime error jumps to ErrHand. Failed creation or a count mismatch also falls
        ' through to that label, because only the success paths exit early.
        On Error GoTo ErrHand

        SrcFolder = Trim(SrcFolder)
        If VB.Right(SrcFolder, 1) <> "\" Then SrcFolder = SrcFolder & "\"
        ' Paths shorter than three characters after the trailing backslash is added, such as an
        ' empty or single-letter input, are rejected without a message.
        If Len(SrcFolder) < 3 Then Exit Sub
        ' Get last folder name:
        S = StrReverse(SrcFolder)
        ' The search starts at position 2 to skip the trailing backslash, which is first after
        ' reversal. C:\Audio\Drums\ reverses to \smurD\oiduA\:C, the match is at 7, and S becomes
        ' Drums\ with its backslash. A root such as C:\ has no second backslash and gives an empty
        ' S.
        If InStr(2, S, "\") > 1 Then
            S = VB.Left(S, InStr(2, S, "\") - 1)
            S = StrReverse(S)
        Else
            S = ""
        End If
        '
        DstFolder = Trim(DstFolder)
        If VB.Right(DstFolder, 1) <> "\" Then DstFolder = DstFolder & "\"
        If Len(DstFolder) < 3 Then Exit Sub
        ' The source folder's own name is appended, so copying C:\Audio\Drums\ into D:\Backup
        ' targets D:\Backup\Drums\.
        DstFolder = DstFolder & S

        If IncludeSubfolders = False Then
            ' Without subfolders an existing destination is treated as done, and only the top
            ' folder is created.
            If My.Computer.FileSystem.DirectoryExists(DstFolder) Then
                ' Destination folder is aleady there...
                ' We could stop here, or we could just keep
                ' copying. Your preference. I'll stop here.
                Exit Sub
            Else
                My.Computer.FileSystem.CreateDirectory(DstFolder)
                If My.Computer.FileSystem.DirectoryExists(DstFolder) Then
                    ' Directory created without error.
                    Exit Sub
                End If
            End If
        Else
            ' Include sub directories:
            Dim arrFolders As String()
            ' The listing comes from buildDirectoryList over SrcFolder, and each entry is mapped
            ' below by swapping the source prefix for the destination.
            arrFolders = buildDirectoryList(SrcFolder, False, "*.*", IncludeSubfolders, False)
            Dim dirCount As Int32

            ' Starting at -1 makes dirCount equal UBound(arrFolders) only when every entry existed or was
            ' created; empty entries are not counted and cause a mismatch.
            dirCount = -1
            For I = 0 To UBound(arrFolders)
                If arrFolders(I) <> "" Then
                    ' Replace is case-sensitive by default, so an entry whose prefix differs in
                    ' case from SrcFolder keeps its source path, and that path already exists.
                    S = Replace(arrFolders(I), SrcFolder, DstFolder)
                    If My.Computer.FileSystem.DirectoryExists(S) Then
                        ' Folder already there...
                        dirCount += 1
                    Else
                        ' Attempt to create folder...
                        My.Computer.FileSystem.CreateDirectory(S)
                        If My.Computer.FileSystem.DirectoryExists(S) Then
                            ' Creation was successful.
                            dirCount += 1
                        End If
                    End If
                End If
            Next

            ' Success requires every entry to have been counted; one blank entry or one failed
            ' creation sends control into the error message.
            If dirCount = UBound(arrFolders) Then
                ' Successfully created!
                Exit Sub
            End If
        End If

' On Error Resume Next here keeps an error raised while building or showing the message from
' re-entering the handler.
ErrHand:
        ' Error encountered.
        ' Notify user:
        On Error Resume Next

        MsgBox(fnStereoFromMono("O{H>k%UO,HIkk~Hk(3VH?k2-{,-2{?H**3H{O)") & ControlChars.CrLf & fnStereoFromMono("pV{3UHIk?OV,HkV{") & ControlChars.CrLf & " " & ControlChars.CrLf & fnStereoFromMono("k{k*U5O,I%HkV{Hk{k*k>HO{H{I3\H{Vj%5H-OJ") & ControlChars.CrLf & fnStereoFromMono("3HjI%?-H?U3V2kUHAI%3j3HR2{H>I3HIO%{3I%{?k>") & ControlChars.CrLf & fnStereoFromMono("pV{3UHIO%{3I%{?k>H2OHk,2-O?H{Ik2kFF%>"), vbExclamation, fnStereoFromMono("ppp2O22kH2k>*Ov"))

    End Sub

#End Region 'END HANDLES

End Class
