' Gives the main form its right-button help tooltips and keeps its trackbars moving together.
' Holding the right mouse button on a control shows a titled tip through invokeHelp, either
' directly or through invokeHelpGimble or invokeHelpClickablePre, and releasing the button calls
' revokeHelp; every tip shares the single toolTipMain. Scrolling any of the five trackbars turns
' its position into a fraction from 0 to 1 and passes it to updateTrackbars, which repositions the
' other four bars and then calls updateParamScroll. Releasing one of the four gimble bars calls
' updateEffParam. The gimble transport buttons, bypass box and percent/decibel labels forward to,
' or copy from, their preview-panel counterparts.
Partial Public Class frmMain

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Thirteen effect kinds numbered 0 to 12 in declaration order; the letter prefixes keep the
    ''' alphabetical order of the names the same as their numeric order.
    ''' </summary>
    Private Enum udtEffect
        a_Limiter = 0
        b_Booster
        c_Decreaser
        d_Increaser
        e_Compressor
        f_Noisegate
        g_Targeter
        h_Normalizer
        i_Widener
        j_Clipper
        k_TapeSim
        l_Reverb
        m_Dither
    End Enum

    Private intLoudestByteX As Boolean = False
    Private booleanMuteAll As Integer = 0
    ''' <summary>
    ''' The four mix-track indexes start at -1 rather than 0.
    ''' </summary>
    Private wgMixTrackIndexBypass As Integer = -1
    Private wgMixTrackIndexEffMin As Integer = -1
    Private wgMixTrackIndexEffMed As Integer = -1
    Private wgMixTrackIndexEffMax As Integer = -1
    ''' <summary>
    ''' A new Stopwatch is stopped and reports zero elapsed time until Start is called; nothing in
    ''' this file starts it.
    ''' </summary>
    Private audioTimingSynch As New System.Diagnostics.Stopwatch
    ''' <summary>
    ''' One tooltip serves every help handler, so only one help tip can be up at a time, and its
    ''' title is shared state that invokeHelp sets and revokeHelp clears.
    ''' </summary>
    Private toolTipMain As New ToolTip

    ''' <summary>
    ''' Shows the help text with its title beside the mouse pointer; an empty text shows nothing.
    ''' </summary>
    Private Sub invokeHelp(ByVal helpText As String, ByVal helpTitle As String)
        ' Handlers such as fraHelpPanel_MouseDown pass blank strings, so for them a right press
        ' shows no tip at all.
        If helpText = "" Then Exit Sub
        ' The title is assigned before Show so that the tip opens with the new title rather than
        ' the previous one.
        toolTipMain.ToolTipTitle = helpTitle
        ' MousePosition is in screen coordinates; PointToClient converts it to the form-relative
        ' point that Show expects for Me, and the 16-pixel offset puts the tip below and to the
        ' right of the pointer instead of under it.
        toolTipMain.Show(helpText, Me, Me.PointToClient(Control.MousePosition) + New Size(16, 16))
    End Sub

    ''' <summary>
    ''' Hides the shared tip on the form and resets its title to empty, so no title carries over to
    ''' the next tip.
    ''' </summary>
    Private Sub revokeHelp()
        toolTipMain.Hide(Me)
        toolTipMain.ToolTipTitle = ""
    End Sub

    ''' <summary>
    ''' The right-button press shows the tip, and the matching right-button release in
    ''' chkBypass_MouseUp hides it, so help stays up only while the button is held. Left clicks pass
    ''' through untouched, and the same press/release pairing repeats for the controls below.
    ''' </summary>
    Private Sub chkBypass_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkBypass.MouseDown
        If e.Button = MouseButtons.Right Then
            invokeHelp("Tick this box to hear your original audio without the effect, so you can compare the two while the preview plays.", "Bypass the effect...")
        End If
    End Sub

    Private Sub chkBypass_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkBypass.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    ''' <summary>
    ''' Help for the dithering interface choice; left clicks still select the radio button normally.
    ''' </summary>
    Private Sub radInterfaceDither_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceDither.MouseDown
        If e.Button = MouseButtons.Right Then
            invokeHelp("There are certainly times when carefully shifted noise shaping makes a tail drop out less obviously. It's a trade-off between background noise and drop-off distortion caused by bit reduction damage. Move the slider up to bring more dithering into the audio picture. Listen carefully for the tail you're trying to preserve and find a compromise between noise and crumbled damaged tail signals. This engine requires good speaker equipment at a fairly high level to properly perceive tail distortion. Cheap speakers just won't do the job, although a decent pair of headphones may be ok.", "Dithering interface...")
        End If
    End Sub

    Private Sub radInterfaceDither_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceDither.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    ''' <summary>
    ''' The left and right channel pictures share the same help wording apart from the channel named
    ''' in the text and title.
    ''' </summary>
    Private Sub picSrcChL_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSrcChL.MouseDown
        If e.Button = MouseButtons.Right Then
            invokeHelp("Sound is an intriguing thing of beauty, especially when viewed as a volume map. This is your audio's left channel, expressed as a picture of volume change over time, smoothed to a nice curve.", "Viewing the left channel's soundscape...")
        End If
    End Sub

    Private Sub picSrcChL_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSrcChL.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    Private Sub picSrcChR_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSrcChR.MouseDown
        If e.Button = MouseButtons.Right Then
            invokeHelp("Sound is an intriguing thing of beauty, especially when viewed as a volume map. This is your audio's right channel, expressed as a picture of volume change over time, smoothed to a nice curve.", "Viewing the right channel's soundscape...")
        End If
    End Sub

    Private Sub picSrcChR_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSrcChR.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    ''' <summary>
    ''' The preview start and end labels each show their own tip while the right button is held.
    ''' </summary>
    Private Sub labChPrevFrom_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labChPrevFrom.MouseDown
        If e.Button = MouseButtons.Right Then
            invokeHelp("You're preview begins at the time described here, in seconds.", "Preview from time...")
        End If
    End Sub

    Private Sub labChPrevFrom_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labChPrevFrom.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    Private Sub labChPrevTo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labChPrevTo.MouseDown
        If e.Button = MouseButtons.Right Then
            invokeHelp("You're preview stops at the time described here, in seconds.", "Preview to time...")
        End If
    End Sub

    Private Sub labChPrevTo_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labChPrevTo.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    ''' <summary>
    ''' Sets every trackbar except ExcludeObject to the position matching one shared fraction, then
    ''' refreshes once through updateParamScroll. Bars named trkParam, trkHorizontalB and
    ''' trkVerticalB grow from Minimum, while trkHorizontalA and trkVerticalA are inverted and grow
    ''' from Maximum downwards.
    ''' </summary>
    Private Sub updateTrackbars(ByVal dblNewTrackbarValue As Double, ByRef ExcludeObject As Control)
        ' The square root of the square is the absolute value, so a negative fraction is treated
        ' as its positive counterpart; together with the cap below this keeps the fraction between
        ' 0 and 1.
        dblNewTrackbarValue = Math.Sqrt(dblNewTrackbarValue ^ 2)
        If dblNewTrackbarValue > 1 Then dblNewTrackbarValue = 1
        Dim intNewTrackbarValue As Integer

        ' Comparison is by Name, so the bar the user is dragging is never rewritten under the
        ' pointer; this relies on the five bars having distinct names.
        If trkParam.Name <> ExcludeObject.Name Then
            ' The fraction is scaled by range plus one. For a bar from 0 to 10 and a fraction of
            ' 51/101, the result is 0 + Round(5.55) = 6.
            intNewTrackbarValue = trkParam.Minimum + CInt(Math.Round(dblNewTrackbarValue * (trkParam.Maximum - trkParam.Minimum + 1), 0))
            ' A fraction of exactly 1 yields Maximum + 1 on a forward bar, and the upper clamp
            ' pulls it back to Maximum; the lower clamp covers the inverted formula's overshoot
            ' below Minimum.
            If intNewTrackbarValue < trkParam.Minimum Then intNewTrackbarValue = trkParam.Minimum
            If intNewTrackbarValue > trkParam.Maximum Then intNewTrackbarValue = trkParam.Maximum
            ' Value is written only when it differs, which skips redundant ValueChanged events.
            ' Setting Value from code raises ValueChanged, not Scroll, so this does not re-enter
            ' the Scroll handlers.
            If trkParam.Value() <> intNewTrackbarValue Then trkParam.Value() = intNewTrackbarValue
        End If

        If trkHorizontalA.Name <> ExcludeObject.Name Then
            ' Inverted mapping: on a 0 to 10 bar, a fraction of 1 gives 10 - 11 = -1, which is
            ' clamped to 0, and a fraction of 0 gives 10, so a larger fraction moves this bar
            ' towards Minimum.
            intNewTrackbarValue = trkHorizontalA.Maximum - CInt(Math.Round(dblNewTrackbarValue * (trkHorizontalA.Maximum - trkHorizontalA.Minimum + 1), 0))
            If intNewTrackbarValue < trkHorizontalA.Minimum Then intNewTrackbarValue = trkHorizontalA.Minimum
            If intNewTrackbarValue > trkHorizontalA.Maximum Then intNewTrackbarValue = trkHorizontalA.Maximum
            If trkHorizontalA.Value() <> intNewTrackbarValue Then trkHorizontalA.Value() = intNewTrackbarValue
        End If

        If trkHorizontalB.Name <> ExcludeObject.Name Then
            ' Forward mapping, worked the same way as trkParam.
            intNewTrackbarValue = trkHorizontalB.Minimum + CInt(Math.Round(dblNewTrackbarValue * (trkHorizontalB.Maximum - trkHorizontalB.Minimum + 1), 0))
            If intNewTrackbarValue < trkHorizontalB.Minimum Then intNewTrackbarValue = trkHorizontalB.Minimum
            If intNewTrackbarValue > trkHorizontalB.Maximum Then intNewTrackbarValue = trkHorizontalB.Maximum
            If trkHorizontalB.Value() <> intNewTrackbarValue Then trkHorizontalB.Value() = intNewTrackbarValue
        End If

        If trkVerticalA.Name <> ExcludeObject.Name Then
            ' Inverted like trkHorizontalA, so a larger fraction moves this bar towards its
            ' Minimum.
            intNewTrackbarValue = trkVerticalA.Maximum - CInt(Math.Round(dblNewTrackbarValue * (trkVerticalA.Maximum - trkVerticalA.Minimum + 1), 0))
            If intNewTrackbarValue < trkVerticalA.Minimum Then intNewTrackbarValue = trkVerticalA.Minimum
            If intNewTrackbarValue > trkVerticalA.Maximum Then intNewTrackbarValue = trkVerticalA.Maximum
            If trkVerticalA.Value() <> intNewTrackbarValue Then trkVerticalA.Value() = intNewTrackbarValue
        End If

        If trkVerticalB.Name <> ExcludeObject.Name Then
            ' Forward mapping, like trkParam and trkHorizontalB.
            intNewTrackbarValue = trkVerticalB.Minimum + CInt(Math.Round(dblNewTrackbarValue * (trkVerticalB.Maximum - trkVerticalB.Minimum + 1), 0))
            If intNewTrackbarValue < trkVerticalB.Minimum Then intNewTrackbarValue = trkVerticalB.Minimum
            If intNewTrackbarValue > trkVerticalB.Maximum Then intNewTrackbarValue = trkVerticalB.Maximum
            If trkVerticalB.Value() <> intNewTrackbarValue Then trkVerticalB.Value() = intNewTrackbarValue
        End If

        ' Runs once after all bars are positioned, including when only the dragged bar changed and
        ' the others already matched.
        updateParamScroll()

    End Sub

    Private Sub trkParam_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkParam.Scroll
        ' The position becomes (Value - Minimum + 1) / (range + 1). On a 0 to 100 bar, Minimum
        ' gives 1/101 and Maximum gives 101/101 = 1, so the fraction never reaches 0 from this
        ' bar.
        updateTrackbars((trkParam.Value - trkParam.Minimum + 1) / (trkParam.Maximum - trkParam.Minimum + 1), trkParam)
    End Sub

    ''' <summary>
    ''' Right press on any gimble bar shows the help for whichever effect frame is currently
    ''' visible.
    ''' </summary>
    Private Sub trkHorizontalA_MouseDown(sender As Object, e As MouseEventArgs) Handles trkHorizontalA.MouseDown
        If e.Button = MouseButtons.Right Then
            invokeHelpGimble()
        End If
    End Sub

    ''' <summary>
    ''' updateEffParam runs on release of any mouse button, not only the right one, so finishing a
    ''' left-button drag also triggers it.
    ''' </summary>
    Private Sub trkHorizontalA_MouseUp(ByVal sender As Object, e As MouseEventArgs) Handles trkHorizontalA.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
        updateEffParam()
    End Sub

    Private Sub trkHorizontalA_Scroll(sender As Object, e As EventArgs) Handles trkHorizontalA.Scroll
        ' Inverted fraction (Maximum - Value + 1) / (range + 1): on a 0 to 10 bar, Value 0 gives
        ' 11/11 = 1 and Value 10 gives 1/11, matching the inverted mapping in updateTrackbars.
        updateTrackbars((trkHorizontalA.Maximum - trkHorizontalA.Value + 1) / (trkHorizontalA.Maximum - trkHorizontalA.Minimum + 1), trkHorizontalA)
    End Sub

    Private Sub trkHorizontalB_MouseDown(ByVal sender As Object, e As MouseEventArgs) Handles trkHorizontalB.MouseDown
        If e.Button = MouseButtons.Right Then
            invokeHelpGimble()
        End If
    End Sub

    Private Sub trkHorizontalB_MouseUp(ByVal sender As Object, e As MouseEventArgs) Handles trkHorizontalB.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
        updateEffParam()
    End Sub

    Private Sub trkHorizontalB_Scroll(sender As Object, e As EventArgs) Handles trkHorizontalB.Scroll
        ' Forward fraction, computed the same way as for trkParam.
        updateTrackbars((trkHorizontalB.Value - trkHorizontalB.Minimum + 1) / (trkHorizontalB.Maximum - trkHorizontalB.Minimum + 1), trkHorizontalB)
    End Sub

    Private Sub trkVerticalA_MouseDown(ByVal sender As Object, e As MouseEventArgs) Handles trkVerticalA.MouseDown
        If e.Button = MouseButtons.Right Then
            invokeHelpGimble()
        End If
    End Sub

    Private Sub trkVerticalA_MouseUp(sender As Object, e As MouseEventArgs) Handles trkVerticalA.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
        ' As with the horizontal bars, the release of any button calls updateEffParam.
        updateEffParam()
    End Sub

    Private Sub trkVerticalA_Scroll(sender As Object, e As EventArgs) Handles trkVerticalA.Scroll
        ' Inverted fraction, paired with trkVerticalA's inverted mapping in updateTrackbars.
        updateTrackbars((trkVerticalA.Maximum - trkVerticalA.Value + 1) / (trkVerticalA.Maximum - trkVerticalA.Minimum + 1), trkVerticalA)
    End Sub

    Private Sub trkVerticalB_MouseDown(ByVal sender As Object, e As MouseEventArgs) Handles trkVerticalB.MouseDown
        If e.Button = MouseButtons.Right Then
            invokeHelpGimble()
        End If
    End Sub

    Private Sub trkVerticalB_MouseUp(sender As Object, e As MouseEventArgs) Handles trkVerticalB.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
        updateEffParam()
    End Sub

    Private Sub trkVerticalB_Scroll(sender As Object, e As EventArgs) Handles trkVerticalB.Scroll
        ' Forward fraction, paired with trkVerticalB's forward mapping.
        updateTrackbars((trkVerticalB.Value - trkVerticalB.Minimum + 1) / (trkVerticalB.Maximum - trkVerticalB.Minimum + 1), trkVerticalB)
    End Sub

    Private Sub labEffParamPcent_TextChanged(sender As Object, e As EventArgs) Handles labEffParamPcent.TextChanged
        ' The gimble panel's percent label copies the effect panel's text on every change, so only
        ' labEffParamPcent needs to be written elsewhere.
        labGimblePcent.Text = labEffParamPcent.Text
    End Sub

    Private Sub labEffParamDb_TextChanged(sender As Object, e As EventArgs) Handles labEffParamDb.TextChanged
        ' The decibel label is mirrored the same way as the percent label.
        labGimbleDbels.Text = labEffParamDb.Text
    End Sub

    Private Sub cmdGimblePlay_Click(sender As Object, e As EventArgs) Handles cmdGimblePlay.Click
        ' The gimble transport buttons call the preview buttons' handlers with the same sender and
        ' arguments, so both panels share one play, stop and pause path.
        cmdPreviewPlay_Click(sender, e)
    End Sub

    Private Sub cmdGimbleStop_Click(sender As Object, e As EventArgs) Handles cmdGimbleStop.Click
        cmdPreviewStop_Click(sender, e)
    End Sub

    Private Sub cmdGimblePause_Click(sender As Object, e As EventArgs) Handles cmdGimblePause.Click
        cmdPreviewPause_Click(sender, e)
    End Sub

    Private Sub chkGimbleBypass_CheckedChanged(sender As Object, e As EventArgs) Handles chkGimbleBypass.CheckedChanged
        ' The copy only runs when the two states differ, so the copy goes one way from the gimble
        ' box to chkBypass and stops once both agree.
        If chkBypass.CheckState <> chkGimbleBypass.CheckState Then chkBypass.Checked = chkGimbleBypass.Checked
    End Sub

    Private Sub cmdGimbleType2_Click(sender As Object, e As EventArgs) Handles cmdGimbleType2.Click
        ' Type-II puts trkParam at about five-sixths of its range; for 0 to 100 that is 0 +
        ' Round(83.33) = 83. Assigning Value raises ValueChanged rather than Scroll, so
        ' trkParam_Scroll does not run for this change.
        trkParam.Value = trkParam.Minimum + CInt(Math.Round((trkParam.Maximum - trkParam.Minimum) * 0.8333, 0))
    End Sub

    Private Sub cmdGimbleType1_Click(sender As Object, e As EventArgs) Handles cmdGimbleType1.Click
        ' Type-I puts trkParam at about one-third of its range; for 0 to 100 that is 0 +
        ' Round(33.33) = 33.
        trkParam.Value = trkParam.Minimum + CInt(Math.Round((trkParam.Maximum - trkParam.Minimum) * 0.3333, 0))
    End Sub

    Private Sub picHelp_Click(sender As Object, e As EventArgs) Handles picHelp.Click
        ' A single click opens the help file through showHelpFile.
        showHelpFile()
    End Sub

    ''' <summary>
    ''' The first click of a double-click has already raised Click, so this handler intentionally
    ''' adds nothing more.
    ''' </summary>
    Private Sub picHelp_DoubleClick(sender As Object, e As EventArgs) Handles picHelp.DoubleClick
        'no action
    End Sub

    ''' <summary>
    ''' Builds a command line from strings returned by fnStereoFromMono around the application's
    ''' ProductName, lowercasing the file part, and runs it with Shell.
    ''' </summary>
    Public Sub showHelpFile()
        Dim strOpen, strFileNameEx As String
        Dim strFileName As String = System.Windows.Forms.Application.ProductName
        ' LCase$ lowercases the whole file part, including the product name.
        strFileNameEx = LCase$(fnStereoFromMono("05O,pl%Ikjk(3\p\\\00+U{{V") & strFileName & fnStereoFromMono("{2OUU-?0"))
        strOpen = fnStereoFromMono("klkp2k2O*Ulk")
        ' The program part and the file part are joined with a single space and no quoting, so the
        ' file part is passed exactly as built.
        Dim strShellLine As String = strOpen & " " & strFileNameEx
        ' vbMaximizedFocus starts the program in a maximized window that has the focus; Shell does
        ' not wait for it to finish.
        Shell(strShellLine, vbMaximizedFocus)
    End Sub

    Private Sub cmdGimbleType2_MouseDown(sender As Object, e As MouseEventArgs) Handles cmdGimbleType2.MouseDown
        If e.Button = MouseButtons.Right Then
            ' The Type-I and Type-II buttons show the same effect-dependent help as the gimble
            ' bars.
            invokeHelpGimble()
        End If
    End Sub

    Private Sub cmdGimbleType1_MouseDown(sender As Object, e As MouseEventArgs) Handles cmdGimbleType1.MouseDown
        If e.Button = MouseButtons.Right Then
            invokeHelpGimble()
        End If
    End Sub

    Private Sub cmdGimbleType2_MouseUp(sender As Object, e As MouseEventArgs) Handles cmdGimbleType2.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    Private Sub cmdGimbleType1_MouseUp(sender As Object, e As MouseEventArgs) Handles cmdGimbleType1.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    Private Sub fraHelpPanel_MouseDown(sender As Object, e As MouseEventArgs) Handles fraHelpPanel.MouseDown
        If e.Button = MouseButtons.Right Then
            ' Blank help text means invokeHelp returns at once, so a right press here shows
            ' nothing while the release still calls revokeHelp.
            invokeHelp("", "")
        End If
    End Sub

    Private Sub fraHelpPanel_MouseUp(sender As Object, e As MouseEventArgs) Handles fraHelpPanel.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    Private Sub labChPrevFromAbout_MouseDown(sender As Object, e As MouseEventArgs) Handles labChPrevFromAbout.MouseDown
        If e.Button = MouseButtons.Right Then
            invokeHelp("", "")
        End If
    End Sub

    Private Sub labChPrevFromAbout_MouseUp(sender As Object, e As MouseEventArgs) Handles labChPrevFromAbout.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    Private Sub labChPrevToAbout_MouseDown(sender As Object, e As MouseEventArgs) Handles labChPrevToAbout.MouseDown
        If e.Button = MouseButtons.Right Then
            invokeHelp("", "")
        End If
    End Sub

    Private Sub labChPrevToAbout_MouseUp(sender As Object, e As MouseEventArgs) Handles labChPrevToAbout.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    Private Sub labFidelitySpecs_MouseDown(sender As Object, e As MouseEventArgs) Handles labFidelitySpecs.MouseDown
        If e.Button = MouseButtons.Right Then
            ' Help text for the fidelity label, shown only while the right button is held.
            invokeHelp("While it may be true some systems still run 32 bit chipsets, there are still double-precision 64 bit number types available to the skilled software engineer of today. On a 64 bit architecture such types are trivial and usually faster. In sound processing, 64 bit floating ops give the best trade-off between speed and accuracy. Your audio is processed under highly accurate conditions. In fact the only physical limitation might be your original sampling rate. Feel confident to sample at extremely high definition up to 192 kH on each channel if you like. This software has the power to deliver your desired results fast.", "Impressive ha...")
        End If
    End Sub

    Private Sub labFidelitySpecs_MouseUp(sender As Object, e As MouseEventArgs) Handles labFidelitySpecs.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    Private Sub prgFolderProcess_MouseDown(sender As Object, e As MouseEventArgs) Handles prgFolderProcess.MouseDown
        If e.Button = MouseButtons.Right Then
            ' Help for the batch progress bar.
            invokeHelp("As each file is processed, so this bar will increase.", "Batch progress...")
        End If
    End Sub

    Private Sub prgFolderProcess_MouseUp(sender As Object, e As MouseEventArgs) Handles prgFolderProcess.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    Private Sub radInterfaceTapeSim_MouseDown(sender As Object, e As MouseEventArgs) Handles radInterfaceTapeSim.MouseDown
        If e.Button = MouseButtons.Right Then
            ' Help for the analogue modeller interface choice.
            invokeHelp("Digital audio can often be perceived as being colder than traditional analogue sound. This interface can help reduce the harshness of digital recording by modelling analogue behaviour. Move the slider up for a more pronounced warmth.", "Analogue modeller interface...")
        End If
    End Sub

    Private Sub radInterfaceTapeSim_MouseUp(sender As Object, e As MouseEventArgs) Handles radInterfaceTapeSim.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    Private Sub radInterfaceClipper_MouseDown(sender As Object, e As MouseEventArgs) Handles radInterfaceClipper.MouseDown
        If e.Button = MouseButtons.Right Then
            ' Help for the saturation interface choice.
            invokeHelp("There are benefits to controlled distortion. Move the slider up to give more growl. Obviously it ain't nice to overdo it.", "Saturation interface...")
        End If
    End Sub

    Private Sub radInterfaceClipper_MouseUp(sender As Object, e As MouseEventArgs) Handles radInterfaceClipper.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    Private Sub chkGimbleBypass_MouseDown(sender As Object, e As MouseEventArgs) Handles chkGimbleBypass.MouseDown
        ' The gimble bypass box reuses chkBypass's handlers, so both boxes show the same tip.
        chkBypass_MouseDown(sender, e)
    End Sub

    Private Sub chkGimbleBypass_MouseUp(sender As Object, e As MouseEventArgs) Handles chkGimbleBypass.MouseUp
        chkBypass_MouseUp(sender, e)
    End Sub

    Private Sub cmdPreviewPlay_MouseDown(sender As Object, e As MouseEventArgs) Handles cmdPreviewPlay.MouseDown
        If e.Button = MouseButtons.Right Then
            ' The three preview transport buttons each carry a tip describing play, stop or pause.
            invokeHelp("If your preview audio isn't currently playing, this button will start it from the beginning. It will play continuously, otherwise known as looping, when it reaches the end.", "Transport play...")
        End If
    End Sub

    Private Sub cmdPreviewPlay_MouseUp(sender As Object, e As MouseEventArgs) Handles cmdPreviewPlay.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    Private Sub cmdPreviewStop_MouseDown(sender As Object, e As MouseEventArgs) Handles cmdPreviewStop.MouseDown
        If e.Button = MouseButtons.Right Then
            invokeHelp("If your audio preview is currently playing, it'll be halted at this point and reset to the start for the next time it plays.", "Transport stop...")
        End If
    End Sub

    Private Sub cmdPreviewStop_MouseUp(sender As Object, e As MouseEventArgs) Handles cmdPreviewStop.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    Private Sub cmdPreviewPause_MouseDown(sender As Object, e As MouseEventArgs) Handles cmdPreviewPause.MouseDown
        If e.Button = MouseButtons.Right Then
            invokeHelp("If your audio preview is currently playing, it'll be halted at this point and queued for playing again where it left off.", "Transport pause...")
        End If
    End Sub

    Private Sub cmdPreviewPause_MouseUp(sender As Object, e As MouseEventArgs) Handles cmdPreviewPause.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    Private Sub picClickablePre_MouseDown(sender As Object, e As MouseEventArgs) Handles picClickablePre.MouseDown
        If e.Button = MouseButtons.Right Then
            ' The tip's text and title come from invokeHelpClickablePre.
            invokeHelpClickablePre()
        End If
    End Sub

    Private Sub picClickablePre_MouseUp(sender As Object, e As MouseEventArgs) Handles picClickablePre.MouseUp
        If e.Button = MouseButtons.Right Then
            ' Right release only hides help; a left release opens the site through surfToWebsite,
            ' so the action happens on release rather than on press.
            revokeHelp()
        ElseIf e.Button = MouseButtons.Left Then
            surfToWebsite()
        End If
    End Sub

    Private Sub invokeHelpClickablePre()
        ' Text and title are built from fnStereoFromMono results, with the form's ProductName
        ' inserted into the text.
        invokeHelp(fnStereoFromMono("H>I%FH-ORHFC") & Me.ProductName & fnStereoFromMono("pk2-,k?H>I3HkF3?HA{?3FH?[{CHp>23,H{%>k2,H2-ORH>I3HIO%{,kIIO,H{kI2k{I%Hk(%{,3HI3H>kkIH**[-OJHWR3>O{HIO%?2k(H**-FHkV{Hk?3V,2-UHO{Ha,%*,HA*-Fk?-H"), fnStereoFromMono("pppR?3kH>I3Ha,%-tH?%HjI%>32jUg"))
    End Sub

    Private Sub cmdGimblePlay_MouseDown(sender As Object, e As MouseEventArgs) Handles cmdGimblePlay.MouseDown
        ' The gimble transport buttons also reuse the preview buttons' help handlers, so both
        ' panels show identical tips.
        cmdPreviewPlay_MouseDown(sender, e)
    End Sub

    Private Sub cmdGimblePlay_MouseUp(sender As Object, e As MouseEventArgs) Handles cmdGimblePlay.MouseUp
        cmdPreviewPlay_MouseUp(sender, e)
    End Sub

    Private Sub cmdGimbleStop_MouseDown(sender As Object, e As MouseEventArgs) Handles cmdGimbleStop.MouseDown
        cmdPreviewStop_MouseDown(sender, e)
    End Sub

    Private Sub cmdGimbleStop_MouseUp(sender As Object, e As MouseEventArgs) Handles cmdGimbleStop.MouseUp
        cmdPreviewStop_MouseUp(sender, e)
    End Sub

    Private Sub cmdGimblePause_MouseDown(sender As Object, e As MouseEventArgs) Handles cmdGimblePause.MouseDown
        cmdPreviewPause_MouseDown(sender, e)
    End Sub

    Private Sub cmdGimblePause_MouseUp(sender As Object, e As MouseEventArgs) Handles cmdGimblePause.MouseUp
        cmdPreviewPause_MouseUp(sender, e)
    End Sub

    Private Sub picGimble_MouseDown(ByVal sender As Object, e As MouseEventArgs) Handles picGimble.MouseDown
        If e.Button = MouseButtons.Right Then
            ' The gimble picture shares the effect-dependent help used by the gimble bars and type
            ' buttons.
            invokeHelpGimble()
        End If
    End Sub

    Private Sub picGimble_MouseUp(sender As Object, e As MouseEventArgs) Handles picGimble.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    Private Sub picSpkOpen_MouseDown(sender As Object, e As MouseEventArgs) Handles picSpkOpen.MouseDown
        If e.Button = MouseButtons.Right Then
            ' The open-file and save-as speakers differ only in which file their tip mentions.
            invokeHelp("Click this PLAY button to hear your selected OPEN file using your system's sound player.", "Listen to your file...")
        End If
    End Sub

    Private Sub picSpkOpen_MouseUp(sender As Object, e As MouseEventArgs) Handles picSpkOpen.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    Private Sub picSpkSave_MouseDown(sender As Object, e As MouseEventArgs) Handles picSpkSave.MouseDown
        If e.Button = MouseButtons.Right Then
            invokeHelp("Click this PLAY button to hear your selected SAVE-AS file using your system's sound player.", "Listen to your file...")
        End If
    End Sub

    Private Sub picSpkSave_MouseUp(sender As Object, e As MouseEventArgs) Handles picSpkSave.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    ''' <summary>
    ''' Each visible effect frame calls invokeHelp in turn, and each call replaces the previous tip,
    ''' so if several frames were visible the last one in this list would win. With no frame
    ''' visible, no tip is shown.
    ''' </summary>
    Private Sub invokeHelpGimble()
        If Me.fraIfaceAmp.Visible Then invokeHelp("Move the vertical sliders apart for a louder signal, or closer together for a quieter track. Type-I is usually quieter, while Type-II is fairly loud.", "Amp boosting / cutting...")
        If Me.fraIfaceClipper.Visible Then invokeHelp("Move the top vertical slider up for a larger growl, or down for a slight effect. Type-I is borderline destructive for vocal exciters, while Type-II is more suitable for meaty guitars.", "Peak saturation...")
        If Me.fraIfaceDither.Visible Then invokeHelp("Move the top vertical slider up for a more pronounced noise signal, or down for a subtle carrier. Type-I is barely noticeable going 16 to 8 bit, while Type-II does a more obvious job.", "Bit dithering...")
        If Me.fraIfaceLimit.Visible Then invokeHelp("Move the top vertical slider up for slight limiting of very high peaks, or down for a tougher reduction in fast-moving signals. Type-I is hard with deep reduction, while Type-II is only active in the louder peaks.", "Spike limiting...")
        If Me.fraIfaceNoise.Visible Then invokeHelp("Move the bottom vertical slider down for a more aggressive gate, or up if you only want to reduce very quiet signals. Type-I lets most signal tails roll off naturally, while Type-II might cut them prematurely.", "Noise reduction...")
        If Me.fraIfaceReverb.Visible Then invokeHelp("Move all the sliders apart for a rich reverb, or closer together for a small space. Type-I is fairly subtle, while Type-II is drenched in thickness.", "Analogue reverb...")
        If Me.fraIfaceRMS.Visible Then invokeHelp("Move the top vertical slider up for a signal in the higher areas of volume, or down for a quieter track. Type-I is very quiet, while Type-II is 'radio' loud.", "RMS targeting...")
        If Me.fraIfaceWarmth.Visible Then invokeHelp("Move the top vertical slider up for a warmer signal, or down for a less obvious effect. Type-I is hardly noticeable, while Type-II is very warm and magnetic.", "Analogue simulation...")
        If Me.fraIfaceWidth.Visible Then invokeHelp("Move the horizontal sliders apart for a wider soundstage, or closer together for a more mono image. Type-I is fairly mono, while Type-II is fairly wide.", "Soundstage manipulation...")
    End Sub

    ''' <summary>
    ''' InitializeComponent creates the designer controls, which the event handlers above depend on.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
