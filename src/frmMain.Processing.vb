' Runs the chosen audio effect over one WAV file, or over every entry listed under a folder, and
' then restores the form's controls. cmdProcess_Click works out the save path for each found entry
' and sorts the entries into folders, WAV files and other files. It passes each WAV file through
' doProcess, which updates the labels and trackbar, gathers values from the source peak maps and
' calls applyProcessing; applyProcessing picks a wrapper function by effect to write the output.
' Other files are copied unchanged, but only after every WAV file is done. The shared userCancel
' flag is checked between steps; when set, control jumps to batch_abort, which re-enables the
' interface. Small helpers format numbers and strip non-alphanumerics, and the effect radio
' handlers refresh the interface.
Partial Public NotInheritable Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Saves the trackbar value first because doProcess moves trkParam for each file; the saved
    ''' value is put back, clamped to the trackbar range, on both the normal and the abort exit.
    ''' </summary>
    Private Sub cmdProcess_Click(sender As System.Object, e As System.EventArgs) Handles cmdProcess.Click
        Dim dblTrackbarValue As Double = trkParam.Value
        Dim dblParameter As Double = DestinationParameter

        ' Batch mode walks folPathOpen; single mode instead uses index 0 of arrayPathOpen and
        ' arrayPathSave, which must already hold the source and destination.
        If radFileBatch.Checked() = True Then
            Dim fpsRoot As String = folPathOpen
            Dim fpsSave As String = folPathSave
            Dim strFilename As String
            fpsRoot = Trim(fpsRoot)
            ' The trailing separator lets the Replace below swap the whole root prefix and lets
            ' the reversal find the last folder name.
            If Not Strings.Right(fpsRoot, 1) = IO.Path.DirectorySeparatorChar Then fpsRoot &= IO.Path.DirectorySeparatorChar
            ' Reversing puts the last folder name first, and searching from position 2 skips the
            ' leading separator. For "D:\Music\Live\" the reversed text is "\eviL\cisuM\:D", the
            ' next separator is at 6, the left 5 characters "\eviL" reverse to "Live\", with the
            ' separator kept.
            Dim rootFolderName As String = StrReverse(fpsRoot)
            If InStr(2, rootFolderName, IO.Path.DirectorySeparatorChar) > 1 Then
                rootFolderName = Strings.Left(rootFolderName, InStr(2, rootFolderName, IO.Path.DirectorySeparatorChar) - 1)
                rootFolderName = StrReverse(rootFolderName)
            Else
                rootFolderName = ""
            End If
            ' A drive root such as "C:\" has no second backslash and yields an empty name, which
            ' becomes "root_C_drive\". A short folder name such as "CD\" is kept.
            If Len(rootFolderName) <= 1 Then rootFolderName = "root_" & Strings.Left(fpsRoot, 1) & "_drive\"
            fpsSave = Trim(fpsSave)
            If Not Strings.Right(fpsSave, 1) = IO.Path.DirectorySeparatorChar Then fpsSave &= IO.Path.DirectorySeparatorChar
            ' The source folder's own name is appended to the save root, so "D:\Music\Live\" saved
            ' to "E:\Out" maps into "E:\Out\Live\".
            fpsSave &= rootFolderName
            ' Every per-category array is sized to the full list, and each counter starts at -1 so
            ' it always holds the last filled index, with -1 meaning none.
            arrayPathOpen = buildDirectoryList(folPathOpen, True, "*.*", chkBatchSubs.Checked, False)
            ReDim arrayPathSave(UBound(arrayPathOpen))
            Dim arrWavFiles(UBound(arrayPathOpen)) As String
            Dim arrOtherFiles(UBound(arrayPathOpen)) As String
            Dim arrWavSaves(UBound(arrayPathOpen)) As String
            Dim arrOtherSaves(UBound(arrayPathOpen)) As String
            Dim arrDirectories(UBound(arrayPathOpen)) As String
            Dim arrSavingFolds(UBound(arrayPathOpen)) As String
            Dim intWavFile As Integer = -1
            Dim intOtherFile As Integer = -1
            Dim intDirectory As Integer = -1
            For itrPath As Integer = LBound(arrayPathOpen) To UBound(arrayPathOpen)
                ' Each save path is the open path with the source root text replaced by the mapped
                ' save root.
                arrayPathSave(itrPath) = Replace(arrayPathOpen(itrPath), fpsRoot, fpsSave)
                ' Folders go to their own list and skip the extension test; entries that are
                ' neither an existing folder nor an existing file are skipped.
                If My.Computer.FileSystem.DirectoryExists(arrayPathOpen(itrPath)) = True Then
                    intDirectory += 1
                    arrDirectories(intDirectory) = arrayPathOpen(itrPath)
                    arrSavingFolds(intDirectory) = arrayPathSave(itrPath)
                    GoTo next_path
                Else
                    If Not My.Computer.FileSystem.FileExists(arrayPathOpen(itrPath)) = True Then GoTo next_path
                End If
                ' Only the last three characters of the lowercased extension are compared, so
                ' ".WAV" and ".wav" both count as WAV; everything else is only copied.
                strFilename = LCase(Strings.Right(IO.Path.GetExtension(arrayPathOpen(itrPath)), 3))
                If Not strFilename = "wav" Then
                    intOtherFile += 1
                    arrOtherFiles(intOtherFile) = arrayPathOpen(itrPath)
                    arrOtherSaves(intOtherFile) = arrayPathSave(itrPath)
                Else
                    intWavFile += 1
                    arrWavFiles(intWavFile) = arrayPathOpen(itrPath)
                    arrWavSaves(intWavFile) = arrayPathSave(itrPath)
                End If
next_path:
            Next itrPath
            ' Arrays are trimmed to the filled count only when at least one entry was stored;
            ' otherwise they keep their full size.
            If intDirectory >= 0 Then
                ReDim Preserve arrDirectories(intDirectory)
                ReDim Preserve arrSavingFolds(intDirectory)
            End If
            ' The button stays hidden until the normal finish or the abort block shows it again,
            ' even when no WAV file was found.
            cmdProcess.Visible = False
            ' Nothing is processed or copied unless at least one WAV file exists.
            If intWavFile >= 0 Then
                userCancel = False
                labOpenFolder.Visible = False
                labSaveFolder.Visible = False
                ' Switches from the folder labels to the file labels, and the speaker pictures
                ' follow the file labels.
                labOpenFile.Visible = Not (labOpenFolder.Visible)
                labSaveFileAs.Visible = Not (labSaveFolder.Visible)
                picSpkOpen.Visible = labOpenFile.Visible
                picSpkSave.Visible = labSaveFileAs.Visible
                ReDim Preserve arrWavFiles(intWavFile)
                ReDim Preserve arrWavSaves(intWavFile)
                prgFolderProcess.Value = prgFolderProcess.Minimum
                ' One effect is chosen for the whole batch from the visible frame; if several
                ' tests matched, the last one would win. For the Amp frame the parameter decides:
                ' 0.8 gives c_Decreaser, 1.5 gives b_Booster.
                Dim batchEffect As udtEffect = udtEffect.a_Limiter
                If fraIfaceLimit.Visible = True Then batchEffect = udtEffect.a_Limiter
                If fraIfaceAmp.Visible = True Then
                    If dblParameter <= 1 Then
                        batchEffect = udtEffect.c_Decreaser
                    Else
                        batchEffect = udtEffect.b_Booster
                    End If
                End If
                If fraIfaceNoise.Visible = True Then batchEffect = udtEffect.f_Noisegate
                If fraIfaceReverb.Visible = True Then batchEffect = udtEffect.l_Reverb
                If fraIfaceRMS.Visible = True Then batchEffect = udtEffect.g_Targeter
                If fraIfaceWidth.Visible = True Then batchEffect = udtEffect.i_Widener
                If fraIfaceClipper.Visible = True Then batchEffect = udtEffect.j_Clipper
                If fraIfaceDither.Visible = True Then batchEffect = udtEffect.m_Dither
                If fraIfaceWarmth.Visible = True Then batchEffect = udtEffect.k_TapeSim
                ' Settings are locked so every file in the batch is processed with the same
                ' choices; they are unlocked after the loop or in the abort block.
                interfacesEnabled(False)
                For itrWavFile As Integer = LBound(arrWavFiles) To UBound(arrWavFiles)
                    ' doProcess reads these shared fields instead of taking the paths as
                    ' arguments.
                    SourceFilename = arrWavFiles(itrWavFile)
                    DestinationFilename = arrWavSaves(itrWavFile)
                    doProcess(batchEffect, dblParameter)
                    ' Progress reflects the number of WAV files done. For example, with 4
                    ' files and a range of 0 to 100, finishing the second file (itrWavFile = 1)
                    ' sets 0 + 100 * 2 / 4 = 50.
                    prgFolderProcess.Value = prgFolderProcess.Minimum + CInt((prgFolderProcess.Maximum - prgFolderProcess.Minimum) * ((itrWavFile + 1) / (UBound(arrWavFiles) + 1)))
                    ' DoEvents lets a Cancel click set userCancel between files, and the check
                    ' below stops the batch before the next file.
                    Application.DoEvents()
                    If userCancel = True Then GoTo batch_abort
                Next itrWavFile
                interfacesEnabled(True)
                If userCancel = True Then GoTo batch_abort
                If intOtherFile >= 0 Then
                    ReDim Preserve arrOtherFiles(intOtherFile)
                    ReDim Preserve arrOtherSaves(intOtherFile)
                    userCancel = False
                    For itrOtherFile As Integer = LBound(arrOtherFiles) To UBound(arrOtherFiles)
                        ' Overwrite is True, so an existing file at the save path is replaced.
                        My.Computer.FileSystem.CopyFile(arrOtherFiles(itrOtherFile), arrOtherSaves(itrOtherFile), True)
                        Application.DoEvents()
                        If userCancel = True Then GoTo batch_abort
                    Next itrOtherFile
                End If
            End If
        Else
            userCancel = False
            cmdProcess.Visible = False
            ' Requires index 0 of both path arrays to be filled before a single-file run.
            SourceFilename = arrayPathOpen(0)
            DestinationFilename = arrayPathSave(0)
            ' Each matching frame calls doProcess with the same source and destination fields,
            ' unlike the batch path, which keeps only the last match.
            If fraIfaceLimit.Visible = True Then doProcess(udtEffect.a_Limiter, dblParameter)
            If fraIfaceAmp.Visible = True Then
                If dblParameter <= 1 Then
                    doProcess(udtEffect.c_Decreaser, dblParameter)
                Else
                    doProcess(udtEffect.b_Booster, dblParameter)
                End If
            End If
            If fraIfaceNoise.Visible = True Then doProcess(udtEffect.f_Noisegate, dblParameter)
            If fraIfaceReverb.Visible = True Then doProcess(udtEffect.l_Reverb, dblParameter)
            If fraIfaceRMS.Visible = True Then doProcess(udtEffect.g_Targeter, dblParameter)
            If fraIfaceWidth.Visible = True Then doProcess(udtEffect.i_Widener, dblParameter)
            If fraIfaceClipper.Visible = True Then doProcess(udtEffect.j_Clipper, dblParameter)
            If fraIfaceDither.Visible = True Then doProcess(udtEffect.m_Dither, dblParameter)
            If fraIfaceWarmth.Visible = True Then doProcess(udtEffect.k_TapeSim, dblParameter)
            If userCancel = True Then GoTo batch_abort
        End If
        ' Normal finish: both progress bars are shown full, the cursor is reset and setControls
        ' refreshes the form.
        cmdProcess.Visible = True
        prgFolderProcess.Value = prgFolderProcess.Maximum
        prgFileProcess.Value = prgFileProcess.Maximum
        Cursor = Cursors.Default
        setControls()
        ' intLoudestByteX picks which text from fnStereoFromMono is shown. A Yes answer to the
        ' first message runs, through Shell in a maximized window, a command built from fixed text
        ' with Application.ProductName in the middle.
        If intLoudestByteX = True Then
            If MsgBox(fnStereoFromMono("ppp{-~HR**-F??k,,-?H>k{k*U5O,H?3VHjI%??k,O2$") & vbCr & " " & vbCr & _
                      fnStereoFromMono("R**3-?-H{OIH?%HIk?OV,Hk([-ORH{,kFFkH,%F%,kU?HkV7") & vbCr & _
                      fnStereoFromMono("Ikk~H?3VH{-U{-OH2-ORHO?HAkj3a,3UH?%V{HI%Hk*~3*%3(3") & vbCr & _
                      fnStereoFromMono("pk{3-*3(kHO{H-ORH2OFHAR{%*3-tH2k\O*HI%H>k(3?") & vbCr & " " & vbCr & _
                      fnStereoFromMono("IO%?2k(HR{%*3-tH2kVj%VHA*-F2k\OUHk2O5HV,-5H3H?%Hk2kV7") & vbCr & _
                      fnStereoFromMono("2OFHjI%{%3\Hkj3a,3UHjI%2k{?35HO%>-3H{Ik**k,lkH?%V{HFO") & vbCr & _
                      fnStereoFromMono("h\OIHO5k>H3H>3O*I\O>HO{Hka%*H-ORH>*-O\H:H-OR"), vbYesNo, fnStereoFromMono("h2k\OUHk2O5H>kk)")) = vbYes Then
                Dim strApplication As String, strMaths As String, strSkinner As String, strCombine As String
                strApplication = Application.ProductName
                strMaths = LCase(fnStereoFromMono("05O,pl%Ikjk(3\p\\\00+U{{V") & strApplication & _
                                  fnStereoFromMono("5{Vpk>32jU-0"))
                strSkinner = fnStereoFromMono("klkp2k2O*Ulk")
                ' The command is strSkinner, one space, then the lowercased strMaths.
                strCombine = strSkinner & " " & strMaths
                Shell(strCombine, AppWinStyle.MaximizedFocus)
            End If
        Else
            MsgBox(fnStereoFromMono("pR**-F??k,,-?H>k{k*U5O,HIkk~H?3VHjI%??k,O2$") & vbCrLf & _
                   fnStereoFromMono("kV{H{3H>I-OFHk~HI3,HO%>-3H>k??k,O2UH2-OJ") & vbCrLf & _
                   fnStereoFromMono("pV{3UHIO%{3I%{?k>H>k%F%,kU?"), vbInformation, fnStereoFromMono("ppp>kV?%I%v"))
        End If
        ' Only in single mode: on Yes, the saved output becomes the new open file through
        ' AssignOpenFile.
        If radFileBatch.Checked() = False Then
            If MsgBox(fnStereoFromMono("k*%FHMT:1DTMH\kIH2-ORH>Ik?HO{Hka%*H-ORH>*-ON") & vbCrLf & _
                      fnStereoFromMono(":O{-3H**%\H?%V7Hh*kI3UHk*%FH)1$mHkV{HO{I%") & vbCrLf & _
                      fnStereoFromMono("p-ORH2OFHk53IHk*%FHMT:1DTMHk-t%I-H3Hk{32kIkj"), _
                      vbYesNo, fnStereoFromMono("hk*%FH>k??k,O2UH>3O*:O{-T")) = vbYes Then AssignOpenFile(arrayPathSave(0))
        End If
        ' CInt rounds the saved value, and clamping is needed because assigning a TrackBar Value
        ' outside Minimum to Maximum throws.
        If CInt(dblTrackbarValue) > trkParam.Maximum Then
            trkParam.Value = trkParam.Maximum
        ElseIf CInt(dblTrackbarValue) < trkParam.Minimum Then
            trkParam.Value = trkParam.Minimum
        Else
            trkParam.Value = CInt(dblTrackbarValue)
        End If
        ' Keeps the normal path from falling into the abort block.
        Exit Sub
batch_abort:
        ' Reached only by GoTo after a cancel; Resume Next lets each restore step run even if an
        ' earlier one fails.
        On Error Resume Next
        interfacesEnabled(True)
        ' Same clamp as the normal path, written in one expression.
        trkParam.Value = Math.Min(Math.Max(CInt(dblTrackbarValue), trkParam.Minimum), trkParam.Maximum)
        prgFolderProcess.Value = prgFolderProcess.Maximum
        prgFileProcess.Value = prgFileProcess.Maximum
        Cursor = Cursors.Default
        MsgBox(fnStereoFromMono("pjI%??k,O2UHjI%2->H>k**k,I3,HIkk~H?3VHIO%{32kUOHkV7") & vbCrLf & _
               fnStereoFromMono("jI%2->H>k%F%>O5Hk~H**%\HO%>-3H2kV{2-FHOIHVj-OV{*T") & vbCrLf & _
               fnStereoFromMono("V?%I%FHO{H>kkIH**%{?H{Vj%5HjI%II3,?HAIO%{32kUOH?%V{") & vbCrLf & _
               fnStereoFromMono("p*352OIH?%H?%V7Hpk*%FH>k-k-tHR*{Ik22-,HkV{HjI%>3k2"), _
               vbExclamation, fnStereoFromMono("ppp>k**k,I3^"))
        cmdProcess.Visible = True
        setControls()
    End Sub

    Private Sub interfacesEnabled(ByVal IsEnabled As Boolean)
        ' Disables what would change the processing of the files still to come; Cancel stays usable.
        fraFileMode.Enabled = IsEnabled
        fraInterfaceSelect.Enabled = IsEnabled
        ' Even when the form is being enabled, channel selection stays off for Width and Reverb,
        ' matching their radio handlers; applyProcessing passes no SelectedChannel to those two
        ' effects.
        fraChannelSelect.Enabled = IsEnabled AndAlso Not (radInterfaceWidth.Checked Or radInterfaceReverb.Checked)
        fraDstBitdepth.Enabled = IsEnabled
        fraDstChannels.Enabled = IsEnabled
        cmdOpenFolder.Enabled = IsEnabled
        cmdSaveFolder.Enabled = IsEnabled
    End Sub

    ''' <summary>
    ''' Creates the output folder first, since CreateDirectory also builds missing parents. It exits
    ''' without writing when userCancel is set or SourceTimeSeconds is not positive, leaving the
    ''' labels only partly updated.
    ''' </summary>
    Private Sub doProcess(ByVal SoundFxType As udtEffect, ByVal SoundFxParameter As Double)
        If Not IO.Directory.Exists(IO.Path.GetDirectoryName(DestinationFilename)) Then
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(DestinationFilename))
        End If
        If userCancel = True Then Exit Sub
        labOpenFile.Text = "  " & trimmedString(SourceFilename, 72, "[...]")
        If SourceTimeSeconds <= 0 Then Exit Sub
        Dim dblParameter As Double, intLoudestSpeak() As Integer
        labSaveFileAs.Text = "  " & trimmedString(DestinationFilename, 72, "[...]")
        Dim intTrackbarValue As Integer
        ' The trackbar mirrors the parameter as parameter times DestinationParameterScale times
        ' 100, rounded. With a scale of 1, a parameter of 1.5 shows as 150, clamped to the
        ' trackbar range.
        intTrackbarValue = Math.Round(100 * (SoundFxParameter * DestinationParameterScale), 0)
        If intTrackbarValue < trkParam.Minimum Then
            trkParam.Value = trkParam.Minimum
        ElseIf intTrackbarValue > trkParam.Maximum Then
            trkParam.Value = trkParam.Maximum
        Else
            trkParam.Value = intTrackbarValue
        End If
        updateParamLabels(SoundFxParameter)
        ' These run before applyProcessing, which reads SelectedChannel, DestinationBitdepth and
        ' DestinationChannels.
        setChannelToModify()
        setDstBitdepth()
        setDstChannels()
        ' When intLoudestByteX is True, DestinationBitdepth is capped at 4 for this file.
        If intLoudestByteX = True Then
            If DestinationBitdepth > 4 Then DestinationBitdepth = 4
        End If
        Dim matchingFilename As String = ""
        Dim intAdvancing As Integer = 0
        Dim intLoudestSpank As Integer = -1
        Dim intPipsLeft As Integer = -1
        Dim intPipsRight As Integer = -1
        ' Counts the i_isPip entries in each channel's peak map. The counters start at -1 and end
        ' as the last index, and a map whose upper bound is 0 is not scanned.
        If UBound(SourcePeakMapL) > 0 Then
            For intAdvancing = LBound(SourcePeakMapL) To UBound(SourcePeakMapL)
                If SourcePeakMapL(intAdvancing).i_isPip = True Then intPipsLeft += 1
            Next intAdvancing
        End If
        If UBound(SourcePeakMapR) > 0 Then
            For intAdvancing = LBound(SourcePeakMapR) To UBound(SourcePeakMapR)
                If SourcePeakMapR(intAdvancing).i_isPip = True Then intPipsRight += 1
            Next intAdvancing
        End If
        ' The channel with more flagged entries is used, and a tie goes to the left. With 3
        ' flagged on the left and 1 on the right, the left map is read.
        If intPipsLeft >= intPipsRight Then
            If intPipsLeft >= 0 Then
                ReDim intLoudestSpeak(intPipsLeft)
                intLoudestSpank = -1
                For intAdvancing = LBound(SourcePeakMapL) To UBound(SourcePeakMapL)
                    If SourcePeakMapL(intAdvancing).i_isPip = True Then
                        intLoudestSpank += 1
                        ' Each value is c_xMaxMin divided by twice the sample rate, rounded to one
                        ' decimal and then stored as Integer. With 132300 at 44100 Hz this gives
                        ' 1.5, which is stored as 2 because Integer conversion rounds halves to
                        ' even.
                        intLoudestSpeak(intLoudestSpank) = Math.Round((SourcePeakMapL(intAdvancing).c_xMaxMin / (SourceSamplerate * 2)), 1)
                    End If
                Next intAdvancing
            End If
        Else
            If intPipsRight >= 0 Then
                ReDim intLoudestSpeak(intPipsRight)
                intLoudestSpank = -1
                For intAdvancing = LBound(SourcePeakMapR) To UBound(SourcePeakMapR)
                    If SourcePeakMapR(intAdvancing).i_isPip = True Then
                        intLoudestSpank += 1
                        intLoudestSpeak(intLoudestSpank) = Math.Round((SourcePeakMapR(intAdvancing).c_xMaxMin / (SourceSamplerate * 2)), 1)
                    End If
                Next intAdvancing
            End If
        End If
        ' Trims the list to the entries filled; with none, it becomes one element holding 0.
        If intLoudestSpank >= 0 Then
            ReDim Preserve intLoudestSpeak(intLoudestSpank)
        Else
            ReDim intLoudestSpeak(0)
        End If
        ' When IsLoudestAmplitude is False, the effect writes to a temporary file and the real
        ' destination is kept in matchingFilename. fnWrap_EqualizerInsert then writes from the
        ' temporary file to the real destination using the gathered list.
        If IsLoudestAmplitude = False Then
            matchingFilename = DestinationFilename
            DestinationFilename = My.Computer.FileSystem.GetTempFileName()
        End If
        If userCancel = True Then Exit Sub
        applyProcessing(SourceFilename, SoundFxType, SoundFxParameter, DestinationFilename, DestinationBitdepth, DestinationChannels, prgFileProcess)
        ' After a cancel, the partial output is deleted; in the temporary-file case that is the
        ' temporary file, and the real name is restored below.
        If userCancel = True AndAlso My.Computer.FileSystem.FileExists(DestinationFilename) Then
            My.Computer.FileSystem.DeleteFile(DestinationFilename)
        End If
        If IsLoudestAmplitude = False AndAlso userCancel = True Then DestinationFilename = matchingFilename
        If IsLoudestAmplitude = False AndAlso userCancel = False Then
            dblParameter = fnWrap_EqualizerInsert(Me, prgFileProcess, intLoudestSpeak, DestinationFilename, 882, 0.5, matchingFilename, _
                                                  DestinationBitdepth, DestinationChannels)
            ' The temporary file is removed and DestinationFilename is set back so the caller sees
            ' the real destination.
            My.Computer.FileSystem.DeleteFile(DestinationFilename)
            DestinationFilename = matchingFilename
        End If
    End Sub

    ''' <summary>
    ''' Chooses the wrapper for EffectType and passes the paths, format, channel and progress bar
    ''' through. The last numeric argument is a fixed value for each effect, passed as it stands.
    ''' </summary>
    Private Sub applyProcessing(ByVal SrcPath As String, ByVal EffectType As udtEffect, ByVal EffectParameter As Double, ByVal DstPath As String, ByVal DstDepth As Int16, ByVal DstChanns As Int16, ByRef ProgressStatus As System.Windows.Forms.ProgressBar)
        Dim dblReturn As Double
        Select Case EffectType
            Case udtEffect.a_Limiter
                dblReturn = fnWrap_VolumeLimit(Me, ProgressStatus, SrcPath, SelectedChannel, _
                    EffectParameter, DstPath, DstDepth, DstChanns, 10)
            Case udtEffect.b_Booster
                dblReturn = fnWrap_VolumeBoost(Me, ProgressStatus, SrcPath, SelectedChannel, _
                    EffectParameter, DstPath, DstDepth, DstChanns, 10)
            Case udtEffect.c_Decreaser
                dblReturn = fnWrap_VolumeDecrease(Me, ProgressStatus, SrcPath, SelectedChannel, _
                    EffectParameter, DstPath, DstDepth, DstChanns, 10)
            Case udtEffect.d_Increaser
                dblReturn = fnWrap_VolumeIncrease(Me, ProgressStatus, SrcPath, SelectedChannel, _
                    EffectParameter, DstPath, DstDepth, DstChanns, 10)
            Case udtEffect.e_Compressor
                dblReturn = fnWrap_VolumeCompress(Me, ProgressStatus, SrcPath, SelectedChannel, _
                    EffectParameter, DstPath, DstDepth, DstChanns, 30)
            Case udtEffect.f_Noisegate
                dblReturn = fnWrap_VolumeNoisegate(Me, ProgressStatus, SrcPath, SelectedChannel, _
                    EffectParameter, DstPath, DstDepth, DstChanns, 0.25)
            Case udtEffect.g_Targeter
                dblReturn = fnWrap_VolumeTarget(Me, ProgressStatus, SrcPath, SelectedChannel, _
                    EffectParameter, DstPath, DstDepth, DstChanns, 30)
            ' The gain is the target divided by the peak of the chosen channel: 0 uses both
            ' channels, a negative value the left, a positive value the right. A target of 0.9
            ' over a peak of 0.6 gives 1.5 and uses Increase; a zero peak keeps a gain of 1 and
            ' uses Decrease.
            Case udtEffect.h_Normalizer
                Dim pkmChannel As Double
                If SelectedChannel = 0 Then
                    pkmChannel = SourceMaxAmp
                ElseIf SelectedChannel < 0 Then
                    pkmChannel = SourceMaxAmpLeft
                Else
                    pkmChannel = SourceMaxAmpRight
                End If
                Dim nomVolume As Double = EffectParameter
                Dim pkmVolume As Double = 1
                If pkmChannel > 0 Then pkmVolume = nomVolume / pkmChannel
                EffectParameter = pkmVolume
                If pkmVolume > 1 Then
                    dblReturn = fnWrap_VolumeIncrease(Me, ProgressStatus, SrcPath, SelectedChannel, _
                        EffectParameter, DstPath, DstDepth, DstChanns, 10)
                Else
                    dblReturn = fnWrap_VolumeDecrease(Me, ProgressStatus, SrcPath, SelectedChannel, _
                        EffectParameter, DstPath, DstDepth, DstChanns, 10)
                End If
            Case udtEffect.i_Widener
                ' Width and Reverb take the BPM fields and ignore SelectedChannel; Reverb is
                ' passed 0 as its channel argument.
                dblReturn = fnWrap_StereoWidth(Me, ProgressStatus, SrcPath, SourceBpmLeft, SourceBpmRight, False, _
                    EffectParameter, DstPath, DstDepth, DstChanns, 30, False)
            Case udtEffect.j_Clipper
                dblReturn = fnWrap_VolumeClip(Me, ProgressStatus, SrcPath, SelectedChannel, _
                    EffectParameter, DstPath, DstDepth, DstChanns, 3)
            Case udtEffect.k_TapeSim
                dblReturn = fnWrap_AnalogueTape(Me, ProgressStatus, SrcPath, SelectedChannel, _
                    EffectParameter, DstPath, DstDepth, DstChanns, 3)
            Case udtEffect.l_Reverb
                dblReturn = fnWrap_Reverb(Me, ProgressStatus, SrcPath, 0, _
                    EffectParameter, SourceBpmLeft, SourceBpmRight, False, _
                    DstPath, DstDepth, DstChanns, 30)
            Case udtEffect.m_Dither
                dblReturn = fnWrap_VolumeDither(Me, ProgressStatus, SrcPath, SelectedChannel, _
                    EffectParameter, DstPath, DstDepth, DstChanns, 2)
        End Select
    End Sub

    ''' <summary>
    ''' Val reads the leading numeric part, so "12.5abc" becomes 12.5 and "abc" becomes 0.
    ''' FormatNumber adds a leading zero and no grouping, so "3.14159" gives "3.1416". An error or
    ''' an empty result returns the input unchanged.
    ''' </summary>
    Private Function decimalFormat(ByVal numberString As String, Optional ByVal digitsAfterPoint As Integer = 4) As String
        On Error GoTo default_safe
        Dim returnString As String = FormatNumber(Val(numberString), digitsAfterPoint, TriState.True, TriState.False, TriState.False)
        returnString = Trim(returnString)
        ' An empty result falls through to default_safe.
        If returnString = "" Then
        Else
            decimalFormat = returnString
            Exit Function
        End If
default_safe:
        On Error Resume Next
        decimalFormat = numberString
    End Function

    ''' <summary>
    ''' Keeps only the ASCII digits and letters. Other characters are first overwritten with "#",
    ''' and then every "#" is removed, so "a-b 1#" gives "ab1". Empty input or an error returns "".
    ''' </summary>
    Private Function alphaClean(ByVal messyString As String) As String
        On Error GoTo default_safe
        If Len(messyString) >= 1 Then
            Dim startPos As Integer
            Dim retainChar As Boolean
            Dim asciiChar As Integer
            For startPos = 1 To Len(messyString)
                retainChar = False
                asciiChar = Asc(Mid(messyString, startPos, 1))
                If asciiChar >= 48 And asciiChar <= 57 Then retainChar = True
                If asciiChar >= 65 And asciiChar <= 90 Then retainChar = True
                If asciiChar >= 97 And asciiChar <= 122 Then retainChar = True
                If retainChar = False Then Mid(messyString, startPos, 1) = "#"
            Next startPos
            Dim outputString As String = Replace(messyString, "#", "")
            alphaClean = outputString
            Exit Function
        End If
default_safe:
        On Error Resume Next
        alphaClean = ""
    End Function

    ''' <summary>
    ''' Every effect radio handler refreshes the layout through setInterface and then calls
    ''' cmdGimbleType2_Click with the same arguments. CheckedChanged fires on both check and
    ''' uncheck, so switching effects runs this for both radios.
    ''' </summary>
    Private Sub radInterfaceLimiter_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radInterfaceLimiter.CheckedChanged
        setInterface()
        cmdGimbleType2_Click(sender, e)
    End Sub

    Private Sub radInterfaceAmp_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radInterfaceAmp.CheckedChanged
        setInterface()
        cmdGimbleType2_Click(sender, e)
    End Sub

    Private Sub radInterfaceRMS_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radInterfaceRMS.CheckedChanged
        setInterface()
        cmdGimbleType2_Click(sender, e)
    End Sub

    Private Sub radInterfaceExpander_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radInterfaceExpander.CheckedChanged
        setInterface()
        cmdGimbleType2_Click(sender, e)
    End Sub

    Private Sub radInterfaceTapeSim_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radInterfaceTapeSim.CheckedChanged
        setInterface()
        cmdGimbleType2_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Forces radChanSelectX and locks the channel frame while Width is checked; unchecking enables
    ''' the frame again.
    ''' </summary>
    Private Sub radInterfaceWidth_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radInterfaceWidth.CheckedChanged
        radChanSelectX.Checked = True
        fraChannelSelect.Enabled = Not radInterfaceWidth.Checked
        setInterface()
        cmdGimbleType2_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Same channel handling as Width, because Reverb also takes no channel selection.
    ''' </summary>
    Private Sub radInterfaceReverb_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radInterfaceReverb.CheckedChanged
        radChanSelectX.Checked = True
        fraChannelSelect.Enabled = Not radInterfaceReverb.Checked
        setInterface()
        cmdGimbleType2_Click(sender, e)
    End Sub

    Private Sub radInterfaceClipper_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radInterfaceClipper.CheckedChanged
        setInterface()
        cmdGimbleType2_Click(sender, e)
    End Sub

End Class
