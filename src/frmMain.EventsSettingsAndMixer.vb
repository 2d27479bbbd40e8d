Partial Public NotInheritable Class frmMain
    Inherits System.Windows.Forms.Form

#Region "- General Event Handlers -"

    ''' <summary>
    ''' A right-button release here closes the help that radOutBit32_MouseDown, further down, opened
    ''' on the press; releases of other buttons are ignored.
    ''' </summary>
    Private Sub radOutBit32_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit32.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Pairs with radOutBitSrc_MouseDown, which opens help for keeping the source bit depth while
    ''' the right button is held.
    ''' </summary>
    Private Sub radOutBitSrc_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBitSrc.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Closes the mono-output help that radOutCh1_MouseDown opened when the right button went down.
    ''' </summary>
    Private Sub radOutCh1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutCh1.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Closes the stereo-output help that radOutCh2_MouseDown opened on the right press.
    ''' </summary>
    Private Sub radOutCh2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutCh2.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Closes the help that radOutChSrc_MouseDown opened for keeping the source's channel layout.
    ''' </summary>
    Private Sub radOutChSrc_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutChSrc.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Closes the sample-rate help opened by labDetRate_MouseDown; the label itself has no
    ''' left-click action in this file.
    ''' </summary>
    Private Sub labDetRate_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetRate.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' The Handles clause binds this to picDetRmsLeft, not to a control named picDetRms, and it
    ''' closes the RMS scale help that picDetRms_MouseDown opened.
    ''' </summary>
    Private Sub picDetRms_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picDetRmsLeft.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Bound to labDetRmsPosLeft through its Handles clause; it closes the marker help that
    ''' labDetRmsPos_MouseDown opened.
    ''' </summary>
    Private Sub labDetRmsPos_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetRmsPosLeft.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Despite its name, this handles labClickablePost, the label that updateMain shows only when
    ''' IsLoudestAmplitude is True, and it closes the help from labClickablePost_MouseDown.
    ''' </summary>
    Private Sub labRegistrationDetails_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labClickablePost.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Closes the left-channel help from radChanSelectL_MouseDown; a right click does not change
    ''' which channel button is checked here.
    ''' </summary>
    Private Sub radChanSelectL_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radChanSelectL.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Closes the both-channels help opened by radChanSelectX_MouseDown.
    ''' </summary>
    Private Sub radChanSelectX_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radChanSelectX.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Closes the right-channel help opened by radChanSelectR_MouseDown.
    ''' </summary>
    Private Sub radChanSelectR_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radChanSelectR.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' A left release ends the hold that picLogo_MouseDown started timing, and a right release
    ''' closes the logo help.
    ''' </summary>
    Private Sub picLogo_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLogo.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' The stopwatch is stopped before it is read, so ElapsedMilliseconds holds exactly the
            ' time between press and release.
            audioTimingSynch.Stop()
            ' The test is strict: a hold of exactly 2000 ms does nothing, and one of 2001 ms runs
            ' findDistortion(True), which reads the registration state again and refreshes the
            ' caption and interface.
            If audioTimingSynch.ElapsedMilliseconds > 2000 Then
                findDistortion(True)
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Holding the left button on the logo for more than 2000 ms, timed between MouseDown and
    ''' MouseUp, runs findDistortion(True). A right click shows help whose text depends on
    ''' IsLoudestAmplitude.
    ''' </summary>
    Private Sub picLogo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLogo.MouseDown

        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Reset comes before Start because Start alone resumes from the earlier elapsed time.
            ' Without it, two separate holds of 1200 ms would add up to 2400 ms and pass the 2000
            ' ms test.
            audioTimingSynch.Reset()
            audioTimingSynch.Start()
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            ' Both help texts go through fnStereoFromMono. The unregistered branch passes it two
            ' literal strings, and the registered branch also puts Application.ProductName into
            ' the message and the title.
            If IsLoudestAmplitude = False Then
                invokeHelp(fnStereoFromMono("pk?3k*k2HIkV{HA?>IO,k?HXH2OFHOjO*H?%V{H2k(OHI\O>HIO{{-~Hk?-O5H{Fk*HkV{H>*O£"), fnStereoFromMono("pppRkaHIO%{32{?%jk2H2-ORH2k{IkHO{H\O£"))
            Else
                invokeHelp(fnStereoFromMono("HFOHIO%?2k(H**-FHkV{HjI%?-Hk2[-OJ") + Application.ProductName + ".", Application.ProductName + fnStereoFromMono("ppp>k2k{?%jk2H?%H"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Controls raise their own mouse events, so this form-level help appears only when the right
    ''' button is pressed on bare form area, not over a control.
    ''' </summary>
    Private Sub frmMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This is the main window. Hold the right mouse button on any control to find out what it does, and let go to close the help.", "Getting help...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the general help from frmMain_MouseDown when the right button is released over the
    ''' form.
    ''' </summary>
    Private Sub frmMain_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' A right press opens help for the sub-folder option. Because the control keeps mouse capture
    ''' from the press, chkBatchSubs_MouseUp receives the release and closes the help wherever the
    ''' pointer ends up.
    ''' </summary>
    Private Sub chkBatchSubs_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkBatchSubs.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Tick this box to process the files in every sub-folder of your source folder too. The folder tree is rebuilt inside your destination folder.", "Include sub-folders...")
        End If
    End Sub
    Private Sub chkBatchSubs_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkBatchSubs.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Only the right button opens help here. Left presses fall through to whatever the button does
    ''' on click, so choosing a file is not affected.
    ''' </summary>
    Private Sub cmdOpenFile_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdOpenFile.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Click here to choose the wave file you want to work on. Its details, levels and graphs are shown as soon as it's opened.", "Open your file...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the open-file help; a right release never counts as a click on the button.
    ''' </summary>
    Private Sub cmdOpenFile_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdOpenFile.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' A right press on the source-folder button shows its help for as long as the button is held.
    ''' </summary>
    Private Sub cmdOpenFolder_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdOpenFolder.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Click here to choose the folder that holds the wave files you want to process in one go.", "Specify the source folder...")
        End If
    End Sub
    ''' <summary>
    ''' Releasing the right button over the source-folder button closes its help.
    ''' </summary>
    Private Sub cmdOpenFolder_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdOpenFolder.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the process button opens on the right press. A left press goes untouched, so
    ''' processing is started only by the ordinary click.
    ''' </summary>
    Private Sub cmdProcess_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdProcess.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Click here to process your audio with the chosen effect and save the result to your destination.", "Process and save...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the process help once the right button is released.
    ''' </summary>
    Private Sub cmdProcess_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdProcess.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' A right press explains the save-as button. The help text promises the source is never
    ''' overwritten, which is a message to the user and not a check made here.
    ''' </summary>
    Private Sub cmdSaveFileAs_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdSaveFileAs.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Click here to choose where your processed file will be saved, and under which name. Your source file is never overwritten.", "Save your file as...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the save-as help on the right release.
    ''' </summary>
    Private Sub cmdSaveFileAs_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdSaveFileAs.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' A right press shows help for the destination folder. The rule it states about the source
    ''' folder is not enforced in this handler.
    ''' </summary>
    Private Sub cmdSaveFolder_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdSaveFolder.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Click here to choose the folder where your processed files, and copies of any other files, will be saved. It can't be inside your source folder.", "Choose the destination folder...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the destination-folder help on the right release.
    ''' </summary>
    Private Sub cmdSaveFolder_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdSaveFolder.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' The frame itself answers a right press only over its empty area, since the radio buttons
    ''' inside it have their own handlers and help texts.
    ''' </summary>
    Private Sub fraDstBitdepth_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraDstBitdepth.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Choose the bit depth of your saved audio. More bits give a finer resolution, fewer bits a smaller file.", "Output bit depth...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the bit-depth frame help; the radOutBit handlers close their own help.
    ''' </summary>
    Private Sub fraDstBitdepth_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraDstBitdepth.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' A right press on the channel frame's background shows help; the radOutCh buttons inside it
    ''' show more specific texts.
    ''' </summary>
    Private Sub fraDstChannels_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraDstChannels.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Choose whether your saved audio is mono, stereo, or keeps the channels of your source.", "Output channels...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the output-channels frame help.
    ''' </summary>
    Private Sub fraDstChannels_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraDstChannels.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the file-mode frame. The radFileSingle and radFileBatch buttons inside it each have
    ''' their own help pair.
    ''' </summary>
    Private Sub fraFileMode_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraFileMode.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Work on one file at a time, or process every wave file in a folder with the same settings.", "File processing mode...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the file-mode frame help.
    ''' </summary>
    Private Sub fraFileMode_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraFileMode.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the amplifier effect frame. The gimble controls that frmMain_Load moved into
    ''' picGimble raise their own events, not this frame's.
    ''' </summary>
    Private Sub fraIfaceAmp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraIfaceAmp.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This amplifier makes your whole track louder or quieter by the amount you set.", "Amp interface...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the amplifier frame help.
    ''' </summary>
    Private Sub fraIfaceAmp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraIfaceAmp.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the limiter frame, shown while the right button is held on its background.
    ''' </summary>
    Private Sub fraIfaceLimit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraIfaceLimit.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This limiter holds the highest peaks of your audio under the ceiling you set.", "Limiter interface...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the limiter frame help.
    ''' </summary>
    Private Sub fraIfaceLimit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraIfaceLimit.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the loudness-target frame, shown on a right press on its background.
    ''' </summary>
    Private Sub fraIfaceRMS_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraIfaceRMS.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This targeter brings the average loudness of your audio to the level you set.", "Loudness target interface...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the loudness-target frame help.
    ''' </summary>
    Private Sub fraIfaceRMS_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraIfaceRMS.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the frame that holds the effect radio buttons; each radInterface button inside it
    ''' has its own help.
    ''' </summary>
    Private Sub fraInterfaceSelect_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraInterfaceSelect.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Choose the effect you want to use. Its controls appear on the right, with advice above them.", "Interface type...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the effect-selection frame help.
    ''' </summary>
    Private Sub fraInterfaceSelect_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraInterfaceSelect.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the frame around the detected depth, channels and rate; the three labels inside it
    ''' show their own help.
    ''' </summary>
    Private Sub fraSrcBitChanRate_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraSrcBitChanRate.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("These are the bit depth, the number of channels and the sample rate found in your source file.", "Detected depth, channels and rate...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the detected-format frame help.
    ''' </summary>
    Private Sub fraSrcBitChanRate_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraSrcBitChanRate.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the detected RMS frame; the left-channel label, bar and marker inside it each have
    ''' separate handlers.
    ''' </summary>
    Private Sub fraSrcRMS_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraSrcRMS.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("These are the average levels, or RMS, of your source's left and right channels, in decibels and percent.", "Detected RMS...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the detected RMS frame help.
    ''' </summary>
    Private Sub fraSrcRMS_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraSrcRMS.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the detected-time frame; labDetLength inside it shows similar help of its own.
    ''' </summary>
    Private Sub fraSrcTime_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraSrcTime.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This is the playing time of your source file in hours, minutes and seconds.", "Detected time...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the detected-time frame help.
    ''' </summary>
    Private Sub fraSrcTime_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraSrcTime.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' This label is visible only when registered, because of updateMain. Its right release is
    ''' handled by labRegistrationDetails_MouseUp.
    ''' </summary>
    Private Sub labClickablePost_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labClickablePost.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Click here to see the details of this program and its version.", "About this program...")
        End If
    End Sub
    ''' <summary>
    ''' Help for the bit-depth readout, shown while the right button is held.
    ''' </summary>
    Private Sub labDetBitdepth_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetBitdepth.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This is the number of bits in each sample of your source file.", "Detected bit depth...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the bit-depth readout help.
    ''' </summary>
    Private Sub labDetBitdepth_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetBitdepth.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the channel readout, shown while the right button is held.
    ''' </summary>
    Private Sub labDetChannels_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetChannels.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This tells whether your source file is mono or stereo.", "Detected channels...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the channel readout help.
    ''' </summary>
    Private Sub labDetChannels_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetChannels.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' This uses the same title as fraSrcTime's help but a shorter message.
    ''' </summary>
    Private Sub labDetLength_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetLength.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This is how long your source file plays for.", "Detected time...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the length readout help.
    ''' </summary>
    Private Sub labDetLength_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetLength.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Paired with labDetRate_MouseUp near the top of this region, which closes the help on
    ''' release.
    ''' </summary>
    Private Sub labDetRate_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetRate.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This is the number of samples each second in your source file.", "Detected sample rate...")
        End If
    End Sub
    ''' <summary>
    ''' Help for the left-channel RMS readout; labDetRmsLeft_MouseUp below closes it.
    ''' </summary>
    Private Sub labDetRmsLeft_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetRmsLeft.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This is the average level, or RMS, of your source's left channel.", "Left channel RMS...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the left-channel RMS readout help.
    ''' </summary>
    Private Sub labDetRmsLeft_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetRmsLeft.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' The Handles clause ties this to labDetRmsPosLeft; labDetRmsPos_MouseUp closes the help.
    ''' </summary>
    Private Sub labDetRmsPos_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetRmsPosLeft.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This marker shows the average level of your source's left channel on the bar.", "Left channel RMS marker...")
        End If
    End Sub
    ''' <summary>
    ''' Help for the source file label. The double-click playback the text mentions is not handled
    ''' in this file.
    ''' </summary>
    Private Sub labOpenFile_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labOpenFile.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This is the file you're working on. Double-click it to hear it in your system's sound player.", "Your source file...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the source file label help.
    ''' </summary>
    Private Sub labOpenFile_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labOpenFile.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the source folder label, shown while the right button is held.
    ''' </summary>
    Private Sub labOpenFolder_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labOpenFolder.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This is the folder whose wave files will be processed. Double-click it to open it.", "Your source folder...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the source folder label help.
    ''' </summary>
    Private Sub labOpenFolder_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labOpenFolder.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the destination file label, shown while the right button is held.
    ''' </summary>
    Private Sub labSaveFileAs_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labSaveFileAs.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This is where your processed file will be saved. Double-click it to hear it once it's processed.", "Your destination file...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the destination file label help.
    ''' </summary>
    Private Sub labSaveFileAs_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labSaveFileAs.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the destination folder label, shown while the right button is held.
    ''' </summary>
    Private Sub labSaveFolder_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labSaveFolder.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This is the folder where your processed files will be saved. Double-click it to open it.", "Your destination folder...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the destination folder label help.
    ''' </summary>
    Private Sub labSaveFolder_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labSaveFolder.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Tied to picDetRmsLeft by its Handles clause; picDetRms_MouseUp closes it.
    ''' </summary>
    Private Sub picDetRms_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picDetRmsLeft.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This bar is a scale of average levels, from silence on the left to very loud on the right.", "RMS scale...")
        End If
    End Sub
    ''' <summary>
    ''' Help for the file progress bar. Nothing in this handler touches the bar's value.
    ''' </summary>
    Private Sub prgFileProcess_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles prgFileProcess.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("As your file is processed, so this bar will increase.", "File progress...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the file progress bar help.
    ''' </summary>
    Private Sub prgFileProcess_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles prgFileProcess.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the level-scanning progress bar, shown on a right press.
    ''' </summary>
    Private Sub prgScanRmsLeft_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles prgScanRmsLeft.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("As your source file is scanned for its levels, so this bar will increase.", "Scanning progress...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the scanning progress bar help.
    ''' </summary>
    Private Sub prgScanRmsLeft_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles prgScanRmsLeft.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' A right press opens help without checking the button, so SelectedChannel stays as it was.
    ''' radChanSelectL_MouseUp closes the help.
    ''' </summary>
    Private Sub radChanSelectL_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radChanSelectL.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Choose this to apply the effect to the left channel only.", "Left channel...")
        End If
    End Sub
    ''' <summary>
    ''' Help for the right-channel option; radChanSelectR_MouseUp closes it.
    ''' </summary>
    Private Sub radChanSelectR_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radChanSelectR.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Choose this to apply the effect to the right channel only.", "Right channel...")
        End If
    End Sub
    ''' <summary>
    ''' Help for the both-channels option; radChanSelectX_MouseUp closes it.
    ''' </summary>
    Private Sub radChanSelectX_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radChanSelectX.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Choose this to apply the effect to both channels.", "Both channels...")
        End If
    End Sub
    ''' <summary>
    ''' Help for batch mode. In this mode playPreviews and initPreviews return at once, so no
    ''' preview is built.
    ''' </summary>
    Private Sub radFileBatch_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radFileBatch.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Choose this to process every wave file in a folder with the same settings.", "Batch processing...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the batch-mode help.
    ''' </summary>
    Private Sub radFileBatch_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radFileBatch.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for single-file mode, the only mode in which playPreviews and initPreviews do any work.
    ''' </summary>
    Private Sub radFileSingle_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radFileSingle.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Choose this to work on one file, with previews of the effect before you save.", "Single file processing...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the single-file help.
    ''' </summary>
    Private Sub radFileSingle_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radFileSingle.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the amplifier option; choosing it still takes an ordinary left click.
    ''' </summary>
    Private Sub radInterfaceAmp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceAmp.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This interface makes your audio louder or quieter without clipping. Move the slider up for a louder track.", "Amplifier interface...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the amplifier option help.
    ''' </summary>
    Private Sub radInterfaceAmp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceAmp.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the expander option, which the help text presents as a noise gate.
    ''' </summary>
    Private Sub radInterfaceExpander_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceExpander.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This interface turns down the quiet noise between the sounds you want to keep. Move the slider up to catch louder noise.", "Noise gate interface...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the expander option help.
    ''' </summary>
    Private Sub radInterfaceExpander_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceExpander.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the limiter option. Unlike the other effects, its text says to move the slider down
    ''' for a stronger effect.
    ''' </summary>
    Private Sub radInterfaceLimiter_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceLimiter.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This interface holds the sudden spikes in your audio under a ceiling. Move the slider down for a tougher limit.", "Limiter interface...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the limiter option help.
    ''' </summary>
    Private Sub radInterfaceLimiter_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceLimiter.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the loudness-target option, shown on a right press.
    ''' </summary>
    Private Sub radInterfaceRMS_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceRMS.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This interface brings your audio to the average loudness you choose. Move the slider up for a louder track.", "Loudness target interface...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the loudness-target option help.
    ''' </summary>
    Private Sub radInterfaceRMS_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceRMS.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the reverb option, shown on a right press.
    ''' </summary>
    Private Sub radInterfaceReverb_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceReverb.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This interface places your audio in a room of its own. Move the slider up for a bigger, richer space.", "Reverb interface...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the reverb option help.
    ''' </summary>
    Private Sub radInterfaceReverb_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceReverb.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for the stereo-width option, shown on a right press.
    ''' </summary>
    Private Sub radInterfaceWidth_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceWidth.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("This interface widens or narrows your stereo picture. Move the slider up for a wider soundstage.", "Stereo width interface...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the stereo-width option help.
    ''' </summary>
    Private Sub radInterfaceWidth_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceWidth.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for plain 8-bit output, which setDstBitdepth maps to 8.
    ''' </summary>
    Private Sub radOutBit08_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit08.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Save your audio with 8 bits in each sample, for small files of lower quality.", "8 bit output...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the 8-bit help.
    ''' </summary>
    Private Sub radOutBit08_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit08.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for dithered 8-bit output, which setDstBitdepth maps to 4 rather than 8.
    ''' </summary>
    Private Sub radOutBit08dither_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit08dither.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Save your audio with 8 bits in each sample, dithered so the quiet tails fade more smoothly.", "8 bit dithered output...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the dithered 8-bit help.
    ''' </summary>
    Private Sub radOutBit08dither_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit08dither.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for 16-bit output, which setDstBitdepth maps to 16.
    ''' </summary>
    Private Sub radOutBit16_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit16.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Save your audio with 16 bits in each sample, the quality of a CD.", "16 bit output...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the 16-bit help.
    ''' </summary>
    Private Sub radOutBit16_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit16.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for 24-bit output, which setDstBitdepth maps to 24.
    ''' </summary>
    Private Sub radOutBit24_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit24.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Save your audio with 24 bits in each sample, for studio quality.", "24 bit output...")
        End If
    End Sub
    ''' <summary>
    ''' Closes the 24-bit help.
    ''' </summary>
    Private Sub radOutBit24_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit24.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub
    ''' <summary>
    ''' Help for 32-bit output; radOutBit32_MouseUp at the top of this region closes it.
    ''' </summary>
    Private Sub radOutBit32_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit32.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Save your audio with 32 bits in each sample, for the finest resolution.", "32 bit output...")
        End If
    End Sub
    ''' <summary>
    ''' Help for keeping the source bit depth, which setDstBitdepth copies from SourceBitdepth.
    ''' </summary>
    Private Sub radOutBitSrc_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBitSrc.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Save your audio with the same bit depth as your source file.", "Source bit depth...")
        End If
    End Sub
    ''' <summary>
    ''' Help for mono output, which setDstChannels maps to 1.
    ''' </summary>
    Private Sub radOutCh1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutCh1.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Save your audio as mono, one channel.", "Mono output...")
        End If
    End Sub
    ''' <summary>
    ''' Help for stereo output, which setDstChannels maps to 2.
    ''' </summary>
    Private Sub radOutCh2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutCh2.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Save your audio as stereo, two channels.", "Stereo output...")
        End If
    End Sub
    ''' <summary>
    ''' Help for keeping the source channels, which setDstChannels copies from SourceChannels.
    ''' </summary>
    Private Sub radOutChSrc_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutChSrc.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelp("Save your audio with the same channels as your source file.", "Source channels...")
        End If
    End Sub
#End Region

#Region "- Settings Configuration Functions -"

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The gimble's sliders and buttons travel with picGimble into whichever effect frame is
        ' shown, since the template frame that the designer put them in stays hidden.
        For Each gimbleControl As Control In New Control() {cmdGimbleType1, cmdGimbleType2, chkGimbleBypass, cmdGimbleStop, cmdGimblePause, cmdGimblePlay, labGimbleDbels, labGimblePcent, trkVerticalB, trkVerticalA, trkHorizontalB, trkHorizontalA}
            ' Subtracting picGimble's location turns a position measured in the same parent as
            ' picGimble into one relative to picGimble. For example, a control at (120, 80) with
            ' picGimble at (100, 50) ends up at (20, 30).
            gimbleControl.Location = gimbleControl.Location - New Size(picGimble.Location)
            ' Location is changed before Parent, because setting Parent keeps the Location numbers
            ' as they are and only changes what they are measured from.
            gimbleControl.Parent = picGimble
        Next
        ' Reads the stored registration state without a dialog.
        findDistortion(False)
    End Sub

    ''' <summary>
    ''' killPreviews can run even if no preview was ever built, since stopPreviews does nothing when
    ''' wgMixer is Nothing.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Stops the preview and removes its temporary files.
        killPreviews()
    End Sub

    ''' <summary>
    ''' Called with False from frmMain_Load and with True after a long logo hold. The flag goes
    ''' straight to fnWrap_IsMaxSoundPressure, whose Boolean result becomes the state that
    ''' updateMain and the logo help read.
    ''' </summary>
    Private Sub findDistortion(ByVal intOvertones As Boolean)
        IsLoudestAmplitude = fnWrap_IsMaxSoundPressure(intOvertones)
        ' The volume is muted only when the wrapper returns False.
        If Not (IsLoudestAmplitude) Then fnVolumeMute()
        ' updateMain runs whether or not the mute happened, so the caption, the banners and the
        ' interface match the fresh IsLoudestAmplitude.
        updateMain()
    End Sub

    ''' <summary>
    ''' Shows the registration state read by findDistortion in the caption, then sets the effect
    ''' interface again so the chosen frame stands in the template's place.
    ''' </summary>
    Private Sub updateMain()
        ' The caption is the product name, a space, the product version and then one of the two
        ' suffixes, chosen by IsLoudestAmplitude.
        Me.Text = Application.ProductName & " " & Application.ProductVersion & If(IsLoudestAmplitude, " - registered", " - unregistered")
        ' The purchase banner stands before registration, the registration details after it.
        picClickablePre.Visible = Not IsLoudestAmplitude
        labClickablePost.Visible = IsLoudestAmplitude
        ' setInterface runs after both visibility changes, so it sees the banners already in their
        ' new state.
        setInterface()
    End Sub

    ''' <summary>
    ''' The buttons are tested left, both, right. If none is checked, SelectedChannel keeps its
    ''' earlier value.
    ''' </summary>
    Private Sub setChannelToModify()
        ' Negative is the left channel, 0 both and positive the right, as applyProcessing reads it.
        If radChanSelectL.Checked Then
            SelectedChannel = -1
        ElseIf radChanSelectX.Checked Then
            SelectedChannel = 0
        ElseIf radChanSelectR.Checked Then
            SelectedChannel = 1
        End If
    End Sub

    Private Sub setDstBitdepth()
        ' The dithered option is tested before plain 8-bit. If no option is checked, the previous
        ' value is kept.
        If radOutBit08dither.Checked Then
            ' 4 is the code this method gives to dithered 8-bit output, so it stays separate from
            ' the 8 used for plain 8-bit.
            DestinationBitdepth = 4
        ElseIf radOutBit08.Checked Then
            DestinationBitdepth = 8
        ElseIf radOutBit16.Checked Then
            DestinationBitdepth = 16
        ElseIf radOutBit24.Checked Then
            DestinationBitdepth = 24
        ElseIf radOutBit32.Checked Then
            DestinationBitdepth = 32
        ElseIf radOutBitSrc.Checked Then
            ' This copies SourceBitdepth at the moment of the call, so the call must come after
            ' the source is read, and a later change of source needs another call.
            DestinationBitdepth = SourceBitdepth
        End If
    End Sub

    Private Sub setDstChannels()
        ' If no option is checked, the previous channel count is kept.
        If radOutCh1.Checked Then
            DestinationChannels = 1
        ElseIf radOutCh2.Checked Then
            DestinationChannels = 2
        ElseIf radOutChSrc.Checked Then
            ' As with the bit depth, SourceChannels is copied when this runs and is not followed
            ' afterwards.
            DestinationChannels = SourceChannels
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' The local flag and the wrapper's flag are both set, so code that checks either one sees
        ' the cancel.
        userCancel = True
        fnWrap_IsCancelled_Set(True)
    End Sub

    ''' <summary>
    ''' A key move already applies through ValueChanged, since no mouse button is down. The extra
    ''' call on key release costs little, because updateEffParam writes only the volumes that
    ''' differ.
    ''' </summary>
    Private Sub trkParam_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles trkParam.KeyUp
        updateEffParam()
    End Sub
    Private Sub trkParam_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trkParam.MouseDown
        ' A right click only opens help. MouseUp then closes it without applying the slider value.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("", "")
    End Sub
    ''' <summary>
    ''' A left release after a drag applies the final position, which ValueChanged skipped while the
    ''' button was held.
    ''' </summary>
    Private Sub trkParam_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trkParam.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        Else
            updateEffParam()
        End If
    End Sub
    Private Sub trkParam_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkParam.ValueChanged
        ' While a mouse button is held, the preview mix is not changed on every tick of a drag.
        ' MouseUp applies the final value, and keyboard or programmatic changes apply at once.
        If Control.MouseButtons = Windows.Forms.MouseButtons.None Then updateEffParam()
        ' The labels follow every tick, even during a drag, because updateParamScroll only
        ' computes DestinationParameter and text and never touches the mixer.
        updateParamScroll()
        ' This is a 1-based fraction of the slider range, so it never reaches 0. For example, with
        ' Min 0 and Max 100, a value of 0 gives 1/101 and a value of 100 gives 1.
        updateTrackbars((trkParam.Value - trkParam.Minimum + 1) / (trkParam.Maximum - trkParam.Minimum + 1), trkParam)
    End Sub
    ''' <summary>
    ''' dblLabelParameter is a linear level where 1 means 100%. The same value gives the percent
    ''' label directly and the decibel label through fnWrap_Decibels.
    ''' </summary>
    Private Sub updateParamLabels(ByVal dblLabelParameter As Double)
        Dim EffParamPercent As Double
        Dim EffParamDecibels As Double
        ' Math.Round rounds halves to the nearest even number, so a product of exactly 0.5 becomes
        ' 0 and one of exactly 99.5 becomes 100.
        EffParamPercent = Math.Round(100 * dblLabelParameter, 0)
        ' Decibels are rounded to two places before the tests below, so -95.996 becomes -96 and
        ' shows as silence, and 0.004 becomes 0 and gets no plus sign.
        EffParamDecibels = Math.Round(fnWrap_Decibels(dblLabelParameter), 2)

        ' Whole-percent rounding happens first, so anything under 0.5% shows as 0 and anything at
        ' 99.5% or above shows as 100. For example, 0.003 gives 0, not 0.3.
        If Not (EffParamPercent = 0) And Not (EffParamPercent = 100) Then EffParamPercent = Math.Round(100 * dblLabelParameter, 1)
        ' For example, 0.4567 first rounds to 46, which is neither 0 nor 100, so it is rounded
        ' again to one place, giving 45.7 and the text 45.7%.
        labEffParamPcent.Text = decimalFormat(EffParamPercent, 1) & "%"

        ' Levels at or below -96 dB are shown as silence. Positive levels get an explicit plus
        ' sign.
        If EffParamDecibels <= -96 Then
            labEffParamDb.Text = "-inf.dB"
        ElseIf EffParamDecibels > 0 Then
            labEffParamDb.Text = "+" & decimalFormat(EffParamDecibels, 2) & "dB"
        Else
            labEffParamDb.Text = decimalFormat(EffParamDecibels, 2) & "dB"
        End If
    End Sub
    ''' <summary>
    ''' DestinationParameter uses the raw slider value, not its place between Minimum and Maximum,
    ''' so it equals EffParam only when Minimum is 0 and Maximum is 100 times the scale.
    ''' </summary>
    Private Sub updateParamScroll()
        ' For example, a slider value of 50 with a scale of 1 gives 0.5.
        DestinationParameter = trkParam.Value / 100 / DestinationParameterScale
        ' A scale of 2 halves the result, so a value of 50 gives 0.25, and the labels show that
        ' halved level.
        updateParamLabels(DestinationParameter)
    End Sub
    ''' <summary>
    ''' Turns the slider into four track volumes, one for the dry bypass track and one for each of
    ''' three effect levels, so moving the slider changes only the mix and renders nothing here.
    ''' </summary>
    Private Sub updateEffParam()
        ' This is the slider position scaled to 0..1. For example, with Min 0, Max 200 and Value
        ' 50, the result is 0.25.
        EffParam = (trkParam.Value - trkParam.Minimum) / (trkParam.Maximum - trkParam.Minimum)
        Dim conVolBypass As Double
        Dim conVolEffMin As Double
        Dim conVolEffMed As Double
        Dim conVolEffMax As Double
        ' Bypass silences all three effect tracks and plays only the dry segment, whatever the
        ' slider says.
        If chkBypass.Checked Then
            conVolEffMin = 0.0
            conVolEffMed = 0.0
            conVolEffMax = 0.0
            conVolBypass = 1.0
        Else
            conVolBypass = 0.0
            ' This crossfades between neighbouring rendered levels, and the weights always sum to
            ' 1. At 0.25, Min and Med each get 0.5. At 0.75, Med and Max each get 0.5. At 0.5,
            ' only Med plays.
            If EffParam <= 0.5 Then
                conVolEffMax = 0.0
                ' For example, an EffParam of 0.2 gives Med 0.4 and Min 0.6, with Max at 0.
                conVolEffMed = EffParam / 0.5
                conVolEffMin = 1 - conVolEffMed
            Else
                conVolEffMin = 0.0
                ' For example, an EffParam of 0.9 gives Max 0.8 and Med 0.2, with Min at 0.
                conVolEffMax = (EffParam - 0.5) / 0.5
                conVolEffMed = 1.0 - conVolEffMax
            End If
        End If
        Dim blnOK As Boolean = True
        ' Nothing is written until initPreviews has created the player, and killPreviews clears it
        ' again.
        If Not (wgMixer Is Nothing) Then
            ' A negative index means the track failed to open in initPreviews or was cleared by
            ' killPreviews. Then no volume is set and no synch is made.
            If wgMixTrackIndexBypass >= 0 And wgMixTrackIndexEffMin >= 0 Then
                If wgMixTrackIndexEffMed >= 0 And wgMixTrackIndexEffMax >= 0 Then
                    ' A volume is written only when it differs from the current one, which avoids
                    ' redundant set calls on every update.
                    If wgMixer.AudioSettingsVolumeGet(wgMixTrackIndexBypass) <> conVolBypass Then blnOK = wgMixer.AudioSettingsVolumeSet(wgMixTrackIndexBypass, conVolBypass)
                    If wgMixer.AudioSettingsVolumeGet(wgMixTrackIndexEffMin) <> conVolEffMin Then blnOK = wgMixer.AudioSettingsVolumeSet(wgMixTrackIndexEffMin, conVolEffMin)
                    If wgMixer.AudioSettingsVolumeGet(wgMixTrackIndexEffMed) <> conVolEffMed Then blnOK = wgMixer.AudioSettingsVolumeSet(wgMixTrackIndexEffMed, conVolEffMed)
                    If wgMixer.AudioSettingsVolumeGet(wgMixTrackIndexEffMax) <> conVolEffMax Then blnOK = wgMixer.AudioSettingsVolumeSet(wgMixTrackIndexEffMax, conVolEffMax)
                    wgMixer.AudioTransportSynch()
                End If
            End If
        Else
            blnOK = False
        End If
    End Sub

#End Region

#Region "- Audio Mixer Controls Subs -"

    ''' <summary>
    ''' Does nothing when there is no player, so it can be called before the first preview or after
    ''' killPreviews.
    ''' </summary>
    Private Sub pausePreviews()
        If Not (wgMixer Is Nothing) Then
            wgMixer.AudioTransportPause(-1)
            wgMixer.AudioTransportSynch()
        End If
    End Sub

    ''' <summary>
    ''' Like pausePreviews, this checks for a player first; killPreviews depends on that when it
    ''' runs before any preview exists.
    ''' </summary>
    Private Sub stopPreviews()
        If Not (wgMixer Is Nothing) Then
            wgMixer.AudioTransportStop(-1)
            wgMixer.AudioTransportSynch()
        End If
    End Sub

    ''' <summary>
    ''' Stops the player, removes the preview's temporary files and lets go of the player and its
    ''' tracks, so that initPreviews opens new ones.
    ''' </summary>
    Private Sub killPreviews()
        ' Stop comes first, while wgMixer still refers to the player; once it is set to Nothing,
        ' stopPreviews would do nothing.
        stopPreviews()
        wgMixer = Nothing
        ' Setting all four indices to -1 makes updateEffParam skip every volume write until
        ' initPreviews opens new tracks.
        wgMixTrackIndexBypass = -1
        wgMixTrackIndexEffMin = -1
        wgMixTrackIndexEffMed = -1
        wgMixTrackIndexEffMax = -1
        ' Each path is checked for existence before deletion, so a file that was never written or
        ' is already gone is skipped.
        For Each tmpWav As String In New String() {tmpWavSrcSegment, tmpWavDst1, tmpWavDst2, tmpWavDst3}
            If tmpWav <> "" AndAlso System.IO.File.Exists(tmpWav) Then System.IO.File.Delete(tmpWav)
        Next
    End Sub

    ''' <summary>
    ''' Batch mode never previews, and this early exit also keeps initPreviews from building
    ''' anything in that mode.
    ''' </summary>
    Private Sub playPreviews()
        If radFileSingle.Checked = False Then Exit Sub
        ' Previews are built on first play. The volumes are set before the transport starts, so
        ' playback begins at the current mix.
        If previewIsReady = False Then initPreviews()
        updateEffParam()
        If Not (wgMixer Is Nothing) Then
            wgMixer.AudioTransportSynch()
            ' The -1 passed here is the same first argument that pausePreviews and stopPreviews
            ' give the transport.
            wgMixer.AudioTransportPlay(-1, True)
            wgMixer.AudioTransportSynch()
            wgMixer.AudioTransportSynch()
        End If
    End Sub
    ''' <summary>
    ''' Only single-file mode builds previews. The rendered files from buildPreviews are opened as
    ''' tracks in the player, in the order that the index fields record.
    ''' </summary>
    Private Sub initPreviews()
        If radFileSingle.Checked = False Then Exit Sub
        ' The four tracks are the dry segment and the three rendered levels. Their indices fix
        ' each track's role in the crossfade in updateEffParam.
        If previewIsReady = False Then buildPreviews()
        ' An existing player is reused, and a new one is created only when wgMixer is Nothing.
        If wgMixer Is Nothing Then wgMixer = New WaveGenix.AudioPlayer()
        Dim blnOK As Boolean = True
        If Not (wgMixer Is Nothing) Then
            ' A failed open leaves a negative index, and that alone stops updateEffParam from
            ' setting any volume, even though the other tracks stay open.
            wgMixTrackIndexBypass = wgMixer.AudioObjectCreate(Me.Handle, tmpWavSrcSegment, -1)
            If wgMixTrackIndexBypass < 0 Then blnOK = False
            wgMixTrackIndexEffMin = wgMixer.AudioObjectCreate(Me.Handle, tmpWavDst1, -1)
            If wgMixTrackIndexEffMin < 0 Then blnOK = False
            wgMixTrackIndexEffMed = wgMixer.AudioObjectCreate(Me.Handle, tmpWavDst2, -1)
            If wgMixTrackIndexEffMed < 0 Then blnOK = False
            wgMixTrackIndexEffMax = wgMixer.AudioObjectCreate(Me.Handle, tmpWavDst3, -1)
            If wgMixTrackIndexEffMax < 0 Then blnOK = False
        Else
            blnOK = False
        End If
        ' This runs once all four indices are known, so the tracks start at the current slider mix
        ' before any playback.
        updateEffParam()
        ' This is set after the tracks are opened, so later playPreviews calls do not rebuild
        ' them.
        previewIsReady = True
    End Sub

#End Region

End Class
