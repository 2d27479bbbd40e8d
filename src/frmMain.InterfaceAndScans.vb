' Handles switching the main form between effect panels, scanning source and destination audio,
' and a few helpers for trimming text, listing folders and playing files from the path labels.
' setInterface shows the frame for the checked effect, moves the shared picGimble and preview note
' into it, enables the sliders that effect uses and fills the advice text through setAdvicePanel.
' doScanSource and doScanDestination both call doScan, which runs fnWrap_PeakScan for the chosen
' channel and returns BPM, RMS, decibel and peak values through ByRef parameters. The callers then
' store these in the form's Source* or Destination* fields. doScanSource also locks the effect
' frames during the scan, unlocks them only when a channel has nonzero RMS, and redraws the RMS
' markers and text.
Imports System.IO

Partial Public NotInheritable Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the effect area from the radio buttons. It sets intLoudestByteX from the product
    ''' name and the checked effect, stops previews, shows each frame whose radio is checked and
    ''' lays it over fraInterfaceTemplate, then sets the parameter slider from the channel radios.
    ''' The frame blocks run in a fixed order (amp, clipper, dither, limiter, noise, reverb, RMS,
    ''' warmth, width). If more than one frame were visible, the last one would own picGimble, the
    ''' slider states and the advice text.
    ''' </summary>
    Private Sub setInterface()


        ' The flag is reset first, so a product name that matches no branch, or an effect not
        ' listed in the matched branch, leaves it False.
        intLoudestByteX = False

 
            ' Each branch searches the lowercased product name for the string that
            ' fnStereoFromMono returns. The first branch whose string is found decides which
            ' checked effects set intLoudestByteX to True, and later branches are not tested.
            If InStr(LCase(Application.ProductName), fnStereoFromMono("O%>-{")) > 0 Then

                If radInterfaceAmp.Checked Then intLoudestByteX = True
                If radInterfaceClipper.Checked Then intLoudestByteX = True
                If radInterfaceDither.Checked Then intLoudestByteX = True
                If radInterfaceExpander.Checked Then intLoudestByteX = True
                If radInterfaceLimiter.Checked Then intLoudestByteX = True

            ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono("k{%-?")) > 0 Then

                ' In this branch the flag stays False whatever effect is checked.
                intLoudestByteX = False

            ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono(",%j35")) > 0 Then

                If radInterfaceClipper.Checked Then intLoudestByteX = True
                If radInterfaceReverb.Checked Then intLoudestByteX = True
                If radInterfaceTapeSim.Checked Then intLoudestByteX = True
                If radInterfaceWidth.Checked Then intLoudestByteX = True

            ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono("?k%2k")) > 0 Then

                If radInterfaceClipper.Checked Then intLoudestByteX = True
                If radInterfaceLimiter.Checked Then intLoudestByteX = True
                If radInterfaceReverb.Checked Then intLoudestByteX = True

            ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono("k(%2>")) > 0 Then

                If radInterfaceReverb.Checked Then intLoudestByteX = True
                If radInterfaceRMS.Checked Then intLoudestByteX = True
                If radInterfaceTapeSim.Checked Then intLoudestByteX = True
                If radInterfaceWidth.Checked Then intLoudestByteX = True

            End If


            ' Playback is stopped and the ready flag cleared before the layout changes, so code
            ' that checks previewIsReady treats the earlier preview as out of date.
            Call stopPreviews()

            previewIsReady = False

            ' Each frame's visibility mirrors its radio button, and the blocks below act only on
            ' frames made visible here.
            fraIfaceLimit.Visible = radInterfaceLimiter.Checked
            fraIfaceAmp.Visible = radInterfaceAmp.Checked
            fraIfaceRMS.Visible = radInterfaceRMS.Checked
            fraIfaceNoise.Visible = radInterfaceExpander.Checked
            fraIfaceWarmth.Visible = radInterfaceTapeSim.Checked
            fraIfaceWidth.Visible = radInterfaceWidth.Checked
            fraIfaceReverb.Visible = radInterfaceReverb.Checked
            fraIfaceClipper.Visible = radInterfaceClipper.Checked
            fraIfaceDither.Visible = radInterfaceDither.Checked

            ' picGimble is one control shared by every effect frame, so it is reparented into
            ' whichever frame is shown. A control has a single parent, so this also takes it out
            ' of the previous frame. The preview note is then placed inside picGimble.
            If fraIfaceAmp.Visible Then
                fraIfaceAmp.Location = fraInterfaceTemplate.Location
                fraIfaceAmp.Size = fraInterfaceTemplate.Size

                picGimble.Parent = Me.fraIfaceAmp

                ' A transparent back colour lets the new parent frame show through behind the
                ' control.
                picGimble.BackColor = Drawing.Color.Transparent

                labPreviewNote.Parent = picGimble
                labPreviewNote.Left = 6
                ' This pins the note 8 pixels above picGimble's bottom edge. With a picGimble
                ' height of 200 and a note height of 13, Top = 200 - 13 - 8 = 179.
                labPreviewNote.Top = picGimble.Height - labPreviewNote.Height - 8
                labPreviewNote.BackColor = Drawing.Color.Transparent

                ' The amp uses both vertical sliders and neither horizontal one, and it shows the
                ' dB label instead of the percent label.
                trkHorizontalA.Enabled = False
                trkHorizontalB.Enabled = False
                trkVerticalB.Enabled = True
                trkVerticalA.Enabled = True

                labGimbleDbels.Visible = True
                labGimblePcent.Visible = False
                setAdvicePanel(udtEffect.b_Booster)

            End If

            ' Every effect block repeats the same placement steps and differs only in its slider
            ' set, readout label and advice entry.
            If fraIfaceClipper.Visible Then
                fraIfaceClipper.Location = fraInterfaceTemplate.Location
                fraIfaceClipper.Size = fraInterfaceTemplate.Size

                picGimble.Parent = Me.fraIfaceClipper

                picGimble.BackColor = Drawing.Color.Transparent

                labPreviewNote.Parent = picGimble
                labPreviewNote.Left = 6
                labPreviewNote.Top = picGimble.Height - labPreviewNote.Height - 8
                labPreviewNote.BackColor = Drawing.Color.Transparent

                ' For the clipper only trkVerticalB is live, and the readout is in percent.
                trkHorizontalA.Enabled = False
                trkHorizontalB.Enabled = False
                trkVerticalB.Enabled = True
                trkVerticalA.Enabled = False

                labGimbleDbels.Visible = False
                labGimblePcent.Visible = True

                setAdvicePanel(udtEffect.j_Clipper)

            End If

            If fraIfaceDither.Visible Then
                fraIfaceDither.Location = fraInterfaceTemplate.Location
                fraIfaceDither.Size = fraInterfaceTemplate.Size

                picGimble.Parent = Me.fraIfaceDither

                picGimble.BackColor = Drawing.Color.Transparent

                labPreviewNote.Parent = picGimble
                labPreviewNote.Left = 6
                labPreviewNote.Top = picGimble.Height - labPreviewNote.Height - 8
                labPreviewNote.BackColor = Drawing.Color.Transparent

                ' Dither uses the same slider layout and percent readout as the clipper.
                trkHorizontalA.Enabled = False
                trkHorizontalB.Enabled = False
                trkVerticalB.Enabled = True
                trkVerticalA.Enabled = False

                labGimbleDbels.Visible = False
                labGimblePcent.Visible = True

                setAdvicePanel(udtEffect.m_Dither)

            End If

            If fraIfaceLimit.Visible Then
                fraIfaceLimit.Location = fraInterfaceTemplate.Location
                fraIfaceLimit.Size = fraInterfaceTemplate.Size

                picGimble.Parent = Me.fraIfaceLimit

                picGimble.BackColor = Drawing.Color.Transparent

                labPreviewNote.Parent = picGimble
                labPreviewNote.Left = 6
                labPreviewNote.Top = picGimble.Height - labPreviewNote.Height - 8
                labPreviewNote.BackColor = Drawing.Color.Transparent

                ' The limiter uses trkVerticalB only, with a dB readout.
                trkHorizontalA.Enabled = False
                trkHorizontalB.Enabled = False
                trkVerticalB.Enabled = True
                trkVerticalA.Enabled = False

                labGimbleDbels.Visible = True
                labGimblePcent.Visible = False

                setAdvicePanel(udtEffect.a_Limiter)

            End If

            If fraIfaceNoise.Visible Then
                fraIfaceNoise.Location = fraInterfaceTemplate.Location
                fraIfaceNoise.Size = fraInterfaceTemplate.Size
                picGimble.Parent = Me.fraIfaceNoise

                picGimble.BackColor = Drawing.Color.Transparent

                labPreviewNote.Parent = picGimble
                labPreviewNote.Left = 6
                labPreviewNote.Top = picGimble.Height - labPreviewNote.Height - 8
                labPreviewNote.BackColor = Drawing.Color.Transparent


                ' The noise gate is the only effect here that enables trkVerticalA on its own.
                trkHorizontalA.Enabled = False
                trkHorizontalB.Enabled = False
                trkVerticalB.Enabled = False
                trkVerticalA.Enabled = True

                labGimbleDbels.Visible = True
                labGimblePcent.Visible = False

                setAdvicePanel(udtEffect.f_Noisegate)

            End If

            If fraIfaceReverb.Visible Then
                fraIfaceReverb.Location = fraInterfaceTemplate.Location
                fraIfaceReverb.Size = fraInterfaceTemplate.Size
                picGimble.Parent = Me.fraIfaceReverb

                picGimble.BackColor = Drawing.Color.Transparent

                labPreviewNote.Parent = picGimble
                labPreviewNote.Left = 6
                labPreviewNote.Top = picGimble.Height - labPreviewNote.Height - 8
                labPreviewNote.BackColor = Drawing.Color.Transparent

                ' Reverb is the only effect that enables all four sliders.
                trkHorizontalA.Enabled = True
                trkHorizontalB.Enabled = True
                trkVerticalB.Enabled = True
                trkVerticalA.Enabled = True

                labGimbleDbels.Visible = False
                labGimblePcent.Visible = True

                setAdvicePanel(udtEffect.l_Reverb)
            End If

            If fraIfaceRMS.Visible Then
                fraIfaceRMS.Location = fraInterfaceTemplate.Location
                fraIfaceRMS.Size = fraInterfaceTemplate.Size

                picGimble.Parent = Me.fraIfaceRMS

                picGimble.BackColor = Drawing.Color.Transparent

                labPreviewNote.Parent = picGimble
                labPreviewNote.Left = 6
                labPreviewNote.Top = picGimble.Height - labPreviewNote.Height - 8
                labPreviewNote.BackColor = Drawing.Color.Transparent

                ' The RMS targeter uses trkVerticalB only, with a dB readout.
                trkHorizontalA.Enabled = False
                trkHorizontalB.Enabled = False
                trkVerticalB.Enabled = True
                trkVerticalA.Enabled = False

                labGimbleDbels.Visible = True
                labGimblePcent.Visible = False

                setAdvicePanel(udtEffect.g_Targeter)
            End If

            If fraIfaceWarmth.Visible Then
                fraIfaceWarmth.Location = fraInterfaceTemplate.Location
                fraIfaceWarmth.Size = fraInterfaceTemplate.Size

                picGimble.Parent = Me.fraIfaceWarmth

                picGimble.BackColor = Drawing.Color.Transparent

                labPreviewNote.Parent = picGimble
                labPreviewNote.Left = 6
                labPreviewNote.Top = picGimble.Height - labPreviewNote.Height - 8
                labPreviewNote.BackColor = Drawing.Color.Transparent

                ' Tape simulation uses trkVerticalB only, with a percent readout.
                trkHorizontalA.Enabled = False
                trkHorizontalB.Enabled = False
                trkVerticalB.Enabled = True
                trkVerticalA.Enabled = False

                labGimbleDbels.Visible = False
                labGimblePcent.Visible = True

                setAdvicePanel(udtEffect.k_TapeSim)
            End If


            If fraIfaceWidth.Visible Then
                fraIfaceWidth.Location = fraInterfaceTemplate.Location
                fraIfaceWidth.Size = fraInterfaceTemplate.Size

                Me.picGimble.Parent = Me.fraIfaceWidth

                picGimble.BackColor = Drawing.Color.Transparent

                labPreviewNote.Parent = picGimble
                labPreviewNote.Left = 6
                labPreviewNote.Top = picGimble.Height - labPreviewNote.Height - 8
                labPreviewNote.BackColor = Drawing.Color.Transparent


                ' Width uses only the two horizontal sliders.
                trkHorizontalA.Enabled = True
                trkHorizontalB.Enabled = True
                trkVerticalB.Enabled = False
                trkVerticalA.Enabled = False

                labGimbleDbels.Visible = False
                labGimblePcent.Visible = True

                setAdvicePanel(udtEffect.i_Widener)
            End If

            ' The channel radios pick the argument to SetParamExtremes: -1 for left, 0 for X and 1
            ' for right, the same codes doScan takes for its channel. With no radio checked,
            ' trkParam is centred instead. CInt rounds halves to even, so a range of 0 to 101
            ' gives 50.5, which lands on 50.
            If radChanSelectL.Checked Then
                SetParamExtremes(-1)
            ElseIf radChanSelectX.Checked Then
                SetParamExtremes(0)
            ElseIf radChanSelectR.Checked Then
                SetParamExtremes(1)
            Else
                trkParam.Value = CInt((trkParam.Minimum + trkParam.Maximum) / 2)
            End If

    End Sub

    ''' <summary>
    ''' Fills the interface advice panel with the advice for the effect frame now shown.
    ''' </summary>
    Private Sub setAdvicePanel(ByVal panelEffect As udtEffect)
        ' An effect value with no Case here leaves the header and body text as they were, but the
        ' footer below is still set.
        Select Case panelEffect
            Case udtEffect.a_Limiter
                labAdviceHeader1.Text = "Spike limiting"
                labAdviceHeader2.Text = "Tames the highest peaks of your audio"
                labAdviceBody.Text = "The limiter holds your loudest peaks under the level you choose and leaves the rest of the signal alone. Set the slider just under the peaks you want to tame, and listen for the transients: a level set too low squashes the attack of drums and plucked strings."
            Case udtEffect.b_Booster
                labAdviceHeader1.Text = "Amp boosting / cutting"
                labAdviceHeader2.Text = "Makes your whole track louder or quieter"
                labAdviceBody.Text = "The amp changes the volume of the whole signal by the same amount. Below 100% it cuts, above it boosts. A boost can push the loudest peaks into distortion, so keep an ear on the louder parts of your track."
            Case udtEffect.f_Noisegate
                labAdviceHeader1.Text = "Noise reduction"
                labAdviceHeader2.Text = "Quietens hiss and hum between the notes"
                labAdviceBody.Text = "The gate turns down the quiet signals that sit under your music, such as hiss in the gaps. Raise the slider to catch louder noise, but listen to the tails of notes: a gate set too high cuts them short."
            Case udtEffect.g_Targeter
                labAdviceHeader1.Text = "RMS targeting"
                labAdviceHeader2.Text = "Brings your track to the loudness you choose"
                labAdviceBody.Text = "The targeter lifts or lowers the average loudness of your track, its RMS, towards the level you set, while keeping the peaks in check. Higher settings give a louder, denser sound, and lower ones keep more of the dynamics."
            Case udtEffect.i_Widener
                labAdviceHeader1.Text = "Soundstage manipulation"
                labAdviceHeader2.Text = "Widens or narrows your stereo image"
                labAdviceBody.Text = "The widener spreads the left and right channels apart for a bigger soundstage, or draws them together towards mono. It always works on both channels. Check your mix in mono too, as a very wide image can lose body there."
            Case udtEffect.j_Clipper
                labAdviceHeader1.Text = "Peak saturation"
                labAdviceHeader2.Text = "Adds growl by rounding off the peaks"
                labAdviceBody.Text = "The clipper saturates the loudest parts of the signal for a warmer, more aggressive edge. A little goes a long way: raise the slider slowly and stop when the growl starts to sound like damage."
            Case udtEffect.k_TapeSim
                labAdviceHeader1.Text = "Analogue simulation"
                labAdviceHeader2.Text = "Gives digital audio the warmth of tape"
                labAdviceBody.Text = "The tape simulation models the gentle compression and colour of analogue tape, softening the harsh edges of a digital recording. Raise the slider for a warmer, more magnetic sound."
            Case udtEffect.l_Reverb
                labAdviceHeader1.Text = "Analogue reverb"
                labAdviceHeader2.Text = "Places your audio in a room"
                labAdviceBody.Text = "The reverb adds the reflections of a space around your audio, from a small room to a large hall. It always works on both channels. Higher settings give a longer, thicker tail, so listen that the words and notes stay clear."
            Case udtEffect.m_Dither
                labAdviceHeader1.Text = "Bit dithering"
                labAdviceHeader2.Text = "Smooths the tails when the bit depth drops"
                labAdviceBody.Text = "Dithering adds a carefully shaped noise that hides the distortion of bit reduction in quiet tails. Use it when you save at a lower bit depth, and raise the slider until the tails fade smoothly without too much hiss."
        End Select
        labAdviceFooter.Text = "Press PLAY to preview, then move the slider to taste."
    End Sub

    ''' <summary>
    ''' Moves the left and right RMS marker labels along their bars. Each RMS fraction is divided by
    ''' sqrt(0.5)/2, about 0.3536, so that value maps to the full bar width, and larger values are
    ''' clamped to 1. Only the top end is clamped. Example: an RMS of 0.1768 gives 0.5, and on a
    ''' 200-pixel bar intTemp is 100.
    ''' </summary>
    Private Sub setRmsBarValue(ByVal dblRmsPcentL As Double, ByVal dblRmsPcentR As Double)

        Dim dblTemp As Double

        dblTemp = dblRmsPcentL / (Math.Sqrt(0.5) / 2)
        If dblTemp > 1 Then dblTemp = 1

        Dim pntTemp As Point
        Dim intTemp As Integer

        intTemp = CInt(Math.Round(picDetRmsLeft.Width * dblTemp, 0))
        ' Subtracting half the label width centres the marker on the computed point instead of
        ' putting its left edge there. The Y position is kept unchanged.
        pntTemp.X = picDetRmsLeft.Location.X + intTemp - (labDetRmsPosLeft.Width \ 2)
        pntTemp.Y = labDetRmsPosLeft.Location.Y
        labDetRmsPosLeft.Location = pntTemp

        dblTemp = dblRmsPcentR / (Math.Sqrt(0.5) / 2)
        If dblTemp > 1 Then dblTemp = 1

        intTemp = CInt(Math.Round(picDetRmsRight.Width * dblTemp, 0))
        pntTemp.X = picDetRmsRight.Location.X + intTemp - (labDetRmsPosRight.Width \ 2)
        pntTemp.Y = labDetRmsPosRight.Location.Y
        labDetRmsPosRight.Location = pntTemp

    End Sub

    ''' <summary>
    ''' Scans the source file and publishes the results to the Source* fields and the RMS display.
    ''' While scanning, the progress bars take the place of the RMS markers, and every effect frame
    ''' is disabled until the result is known. chanToAnalyse uses doScan's codes: 0 for both
    ''' channels, negative for left, positive for right.
    ''' </summary>
    Private Sub doScanSource(ByVal FilePath As String, ByVal chanToAnalyse As Short)
        '2x Source

        prgScanRmsLeft.Value = prgScanRmsLeft.Minimum
        prgScanRmsLeft.Visible = True

        ' The marker and its bar are shown opposite to the progress bar, so each channel shows
        ' either progress or its marker.
        picDetRmsLeft.Visible = Not prgScanRmsLeft.Visible
        labDetRmsPosLeft.Visible = Not prgScanRmsLeft.Visible

        prgScanRmsRight.Value = prgScanRmsRight.Minimum
        prgScanRmsRight.Visible = True

        picDetRmsRight.Visible = Not prgScanRmsRight.Visible
        labDetRmsPosRight.Visible = Not prgScanRmsRight.Visible

        ' The preview window is disabled first, so a scan that yields zero RMS on both channels
        ' leaves the preview and every effect frame disabled.
        fraPreviewWindow.Enabled = False
        fraIfaceAmp.Enabled = fraPreviewWindow.Enabled
        fraIfaceClipper.Enabled = fraPreviewWindow.Enabled
        fraIfaceDither.Enabled = fraPreviewWindow.Enabled
        fraIfaceLimit.Enabled = fraPreviewWindow.Enabled
        fraIfaceNoise.Enabled = fraPreviewWindow.Enabled
        fraIfaceReverb.Enabled = fraPreviewWindow.Enabled
        fraIfaceRMS.Enabled = fraPreviewWindow.Enabled
        fraIfaceWarmth.Enabled = fraPreviewWindow.Enabled
        fraIfaceWidth.Enabled = fraPreviewWindow.Enabled

        Dim dblMaxAmpLeft As Double
        Dim dblMaxAmpRight As Double
        Dim dblRmsDbLeft As Double
        Dim dblRmsDbRight As Double
        Dim dblRmsLeft As Double
        Dim dblRmsRight As Double

        'find Amplitude / BPM / RMS
        doScan(FilePath, chanToAnalyse, SourcePeakMapL, SourcePeakMapR, prgScanRmsLeft, prgScanRmsRight, SourceBpmLeft, SourceBpmRight, dblRmsDbLeft, dblRmsDbRight, dblRmsLeft, dblRmsRight, dblMaxAmpLeft, dblMaxAmpRight)

        ' The preview is re-enabled if either channel measured RMS above zero, and the effect
        ' frames then copy that state.
        If dblRmsLeft > 0 Then
            If Not fraPreviewWindow.Enabled Then
                fraPreviewWindow.Enabled = True
            End If
        End If

        If dblRmsRight > 0 Then
            If Not fraPreviewWindow.Enabled Then
                fraPreviewWindow.Enabled = True
            End If
        End If
        fraIfaceAmp.Enabled = fraPreviewWindow.Enabled
        fraIfaceClipper.Enabled = fraPreviewWindow.Enabled
        fraIfaceDither.Enabled = fraPreviewWindow.Enabled
        fraIfaceLimit.Enabled = fraPreviewWindow.Enabled
        fraIfaceNoise.Enabled = fraPreviewWindow.Enabled
        fraIfaceReverb.Enabled = fraPreviewWindow.Enabled
        fraIfaceRMS.Enabled = fraPreviewWindow.Enabled
        fraIfaceWarmth.Enabled = fraPreviewWindow.Enabled
        fraIfaceWidth.Enabled = fraPreviewWindow.Enabled

        SourceRmsLeft = dblRmsLeft
        SourceRmsRight = dblRmsRight

        ' The source noise reference is one twentieth of the measured RMS, so an RMS of 0.2 gives
        ' 0.01. doScanDestination uses one tenth instead.
        SourceNoiseRmsLeft = SourceRmsLeft / 20
        SourceNoiseRmsRight = SourceRmsRight / 20

        SourceMaxAmpLeft = dblMaxAmpLeft
        SourceMaxAmpRight = dblMaxAmpRight


        ' SourceMaxAmp keeps the larger of the two channel peaks, and the left value when they are
        ' equal.
        SourceMaxAmp = SourceMaxAmpLeft
        If SourceMaxAmpRight > SourceMaxAmpLeft Then SourceMaxAmp = SourceMaxAmpRight

        ' The markers are placed from the unrounded RMS values, since rounding only happens below.
        Call setRmsBarValue(dblRmsLeft, dblRmsRight)

        'Update Rms Text:
        Dim strTemp1 As String
        Dim strTemp2 As String

        ' Values are rounded before the zero test, so an RMS under 0.00005 rounds to 0 and is
        ' shown as -inf. dB and 0 %. Otherwise 0.12345 becomes 0.1235, and 100 * 0.1235 = 12.35 is
        ' passed to decimalFormat.
        dblRmsDbLeft = Math.Round(dblRmsDbLeft, 2)
        dblRmsLeft = Math.Round(dblRmsLeft, 4)
        If dblRmsLeft = 0 Then
            strTemp1 = "-inf. dB"
            strTemp2 = decimalFormat("0", 2) & " %"
        Else
            strTemp1 = decimalFormat(dblRmsDbLeft, 2) & " dB"
            strTemp2 = decimalFormat(100 * dblRmsLeft, 2) & " %"
        End If

        labDetRmsLeft.Text = "Left: " & strTemp1 & " = " & strTemp2

        dblRmsDbRight = Math.Round(dblRmsDbRight, 2)
        dblRmsRight = Math.Round(dblRmsRight, 4)
        If dblRmsRight = 0 Then
            strTemp1 = "-inf. dB"
            strTemp2 = decimalFormat("0", 2) & " %"
        Else
            strTemp1 = decimalFormat(dblRmsDbRight, 2) & " dB"
            strTemp2 = decimalFormat(100 * dblRmsRight, 2) & " %"
        End If
        labDetRmsRight.Text = "Right: " & strTemp1 & " = " & strTemp2


        ' The bars are filled to maximum and then hidden, which brings the markers back in their
        ' place.
        prgScanRmsLeft.Value = prgScanRmsLeft.Maximum
        prgScanRmsLeft.Visible = False
        picDetRmsLeft.Visible = Not prgScanRmsLeft.Visible
        labDetRmsPosLeft.Visible = Not prgScanRmsLeft.Visible

        prgScanRmsRight.Value = prgScanRmsRight.Maximum
        prgScanRmsRight.Visible = False
        picDetRmsRight.Visible = Not prgScanRmsRight.Visible
        labDetRmsPosRight.Visible = Not prgScanRmsRight.Visible

        ' Forces a repaint so the new markers and text appear before control returns.
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Scans the destination file into the Destination* fields. Unlike the source scan, it changes
    ''' no controls and shows no progress.
    ''' </summary>
    Private Sub doScanDestination(ByVal FilePath As String, ByVal chanToAnalyse As Short)
        'Destination

        Dim dblMaxAmpLeft As Double
        Dim dblMaxAmpRight As Double
        Dim dblBpmLeft As Double
        Dim dblBpmRight As Double
        Dim dblRmsDbLeft As Double
        Dim dblRmsDbRight As Double
        Dim dblRmsLeft As Double
        Dim dblRmsRight As Double
        ' These progress bars are created locally and are not added to any form here. They are
        ' passed only to fill doScan's parameters.
        Dim prg1 As New ProgressBar
        Dim prg2 As New ProgressBar

        doScan(FilePath, chanToAnalyse, DestinationPeakMapL, DestinationPeakMapR, prg1, prg2, dblBpmLeft, dblBpmRight, dblRmsDbLeft, dblRmsDbRight, dblRmsLeft, dblRmsRight, dblMaxAmpLeft, dblMaxAmpRight)

        DestinationBpmLeft = dblBpmLeft
        DestinationBpmRight = dblBpmRight

        DestinationRmsLeft = dblRmsLeft
        DestinationRmsRight = dblRmsRight

        ' The destination noise reference is one tenth of RMS, so an RMS of 0.2 gives 0.02, twice
        ' the source's 0.01 for the same level.
        DestinationNoiseRmsLeft = DestinationRmsLeft / 10
        DestinationNoiseRmsRight = DestinationRmsRight / 10

        DestinationMaxAmpLeft = dblMaxAmpLeft
        DestinationMaxAmpRight = dblMaxAmpRight

        DestinationMaxAmp = DestinationMaxAmpLeft
        If DestinationMaxAmpRight > DestinationMaxAmpLeft Then DestinationMaxAmp = DestinationMaxAmpRight


    End Sub

    ''' <summary>
    ''' Runs one peak scan and returns its summary through ByRef parameters, read from element 0 of
    ''' each peak array that fnWrap_PeakScan fills. Every output is first set to a default: BPM 0,
    ''' -96 dB, RMS 0 and peak 0. A scan that reports failure therefore leaves the defaults, apart
    ''' from the later BPM and decibel steps.
    ''' </summary>
    Private Sub doScan(ByVal strFilePath As String, ByVal shtChannelSelect As Short, ByRef uPeaksArrayL() As udtPeak, ByRef uPeaksArrayR() As udtPeak, ByRef prgScanBarL As ProgressBar, ByRef prgScanBarR As ProgressBar, ByRef dblBpmChannL As Double, ByRef dblBpmChannR As Double, ByRef dblRmsDbL As Double, ByRef dblRmsDbR As Double, ByRef dblRmsPcentL As Double, ByRef dblRmsPcentR As Double, ByRef dblAmplitudeL As Double, ByRef dblAmplitudeR As Double)

        ' A runtime error jumps straight to the end and skips the decibel conversion and the BPM
        ' fallback. After an error, the dB values may stay at -96, BPM may stay at 0, and any
        ' values set before the error are kept.
        On Error GoTo bail

        dblBpmChannL = 0
        dblBpmChannR = 0

        dblRmsDbL = -96
        dblRmsDbR = -96

        dblRmsPcentL = 0
        dblRmsPcentR = 0

        dblAmplitudeL = 0
        dblAmplitudeR = 0

        Dim booDidScan As Boolean

        ' A value of 0 scans and reads both channels, any negative value scans left only, and any
        ' positive value scans right only.
        If shtChannelSelect = 0 Then

            'find Amplitude / BPM / RMS
            booDidScan = False
            booDidScan = fnWrap_PeakScan(Me, uPeaksArrayL, uPeaksArrayR, strFilePath, 0)
            ' Values are copied only when the scan reports success; otherwise the defaults set
            ' above remain.
            If booDidScan = True Then
                'BPM
                dblBpmChannL = uPeaksArrayL(0).h_avgBpm
                'RMS
                dblRmsPcentL = uPeaksArrayL(0).f_yRms
                'Amp
                dblAmplitudeL = uPeaksArrayL(0).d_yAbsMax
                'BPM
                dblBpmChannR = uPeaksArrayR(0).h_avgBpm
                'RMS
                dblRmsPcentR = uPeaksArrayR(0).f_yRms
                'Amp
                dblAmplitudeR = uPeaksArrayR(0).d_yAbsMax
            End If

        ElseIf shtChannelSelect < 0 Then
            'left

            'find Amplitude / BPM / RMS
            booDidScan = False
            booDidScan = fnWrap_PeakScan(Me, uPeaksArrayL, uPeaksArrayR, strFilePath, -1)
            If booDidScan = True Then
                'BPM
                dblBpmChannL = uPeaksArrayL(0).h_avgBpm
                'RMS
                dblRmsPcentL = uPeaksArrayL(0).f_yRms
                'Amp
                dblAmplitudeL = uPeaksArrayL(0).d_yAbsMax
            End If

            ' The unscanned channel's RMS is forced to 0, so its decibel value is whatever
            ' fnWrap_Decibels returns for 0. Its peak stays 0, and its BPM stays 0 until the
            ' fallback below.
            dblRmsPcentR = 0

        Else
            'right

            'find Amplitude / BPM / RMS
            booDidScan = False
            booDidScan = fnWrap_PeakScan(Me, uPeaksArrayL, uPeaksArrayR, strFilePath, 1)
            If booDidScan = True Then
                'BPM
                dblBpmChannR = uPeaksArrayR(0).h_avgBpm
                'RMS
                dblRmsPcentR = uPeaksArrayR(0).f_yRms
                'Amp
                dblAmplitudeR = uPeaksArrayR(0).d_yAbsMax
            End If


            dblRmsPcentL = 0

        End If

        ' Decibels are derived from the RMS fractions and overwrite the -96 defaults whenever no
        ' error occurred.
        dblRmsDbL = fnWrap_Decibels(dblRmsPcentL)
        dblRmsDbR = fnWrap_Decibels(dblRmsPcentR)



        ' Any BPM that is zero or negative becomes 480. This covers every unscanned channel and
        ' every scan that reported failure.
        If dblBpmChannL <= 0 Then dblBpmChannL = 480
        If dblBpmChannR <= 0 Then dblBpmChannR = 480


        Exit Sub
bail:

    End Sub

    ''' <summary>
    ''' Shortens text longer than MaximumLength by keeping N characters from each end around
    ''' Separator, where N = (MaximumLength - Len(Separator)) \ 2. Example: a 60-character path with
    ''' MaximumLength 40 and the five-character default separator keeps 17 + 5 + 17 = 39 characters,
    ''' or fewer if Trim removes spaces at the cuts. Both lengths pass through CShort, which throws
    ''' OverflowException above 32767.
    ''' </summary>
    Private Function trimmedString(ByVal LengthyString As String, ByVal MaximumLength As Short, Optional ByVal Separator As String = "[...]") As String

        Dim S As Short
        S = CShort(Len(Separator))
        Dim strLeft As String
        Dim strRight As String
        Dim LengthyLength As Short
        LengthyLength = CShort(Len(LengthyString))

        Dim N As Integer
        N = (MaximumLength - S) \ 2
        strLeft = Trim(Strings.Left(LengthyString, N))
        strRight = Trim(Strings.Right(LengthyString, N))

        Dim strTemp As String

        strTemp = strLeft & Separator & strRight

        If LengthyLength > MaximumLength Then
            trimmedString = strTemp
        Else
            trimmedString = LengthyString
        End If

    End Function

    Private Sub surfToWebsite()
        ' Shows frmWaveRider owned by this form, and only when it is not already visible.
        If Not frmWaveRider.Visible Then frmWaveRider.Show(Me)
    End Sub

    Private Sub surfToDetails()
        ' Shows frmAbout owned by this form, and only when it is not already visible.
        If Not frmAbout.Visible Then frmAbout.Show(Me)
    End Sub

    Private Sub labClickablePost_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles labClickablePost.LinkClicked
        ' Only a left-button click opens the details window.
        If e.Button = Windows.Forms.MouseButtons.Left Then Call surfToDetails()
    End Sub

    ''' <summary>
    ''' Lists folders, and optionally files matching strFilter, under strRoot, either one level deep
    ''' or through every subfolder. Folder entries get a trailing backslash and file entries do not.
    ''' When nothing is found, it returns a one-element array holding strRoot as given.
    ''' </summary>
    Private Function buildDirectoryList(ByVal strRoot As String, Optional ByVal booIncludeFiles As Boolean = True, Optional ByVal strFilter As String = "*.*", Optional ByVal IncludeSubfolders As Boolean = True, Optional ByVal ListIsSorted As Boolean = False) As String()

        ' strFilter must be in format "*.xxy" only!

        Dim Folders As New List(Of String)
        Dim FileAndFolderCount As Integer
        Dim strTemp01 As String
        Dim S As New Stack(Of String)

        ' A filter that is not five characters long, or does not start with "*.", falls back to
        ' "*.*". For example, "*.wav" is kept, but the six-character "*.flac" is replaced.
        If Len(strFilter) <> 5 Then strFilter = "*.*"
        If Strings.Left(strFilter, 2) <> "*." Then strFilter = "*.*"

        Dim strPaths(0 To 0) As String

        If Not IncludeSubfolders Then
            ' Errors such as a missing or unreadable root are swallowed, and anything added before
            ' the error is kept.
            Try
                Folders.AddRange(Directory.GetDirectories(strRoot))
                If booIncludeFiles = True Then
                    Folders.AddRange(Directory.GetFiles(strRoot, strFilter))
                End If
            Catch ex As Exception

            End Try
        Else
            ' Walks depth first with an explicit stack. Each popped folder adds its subfolders,
            ' then its matching files, and then pushes the subfolders, so the last subfolder
            ' listed is visited next. A folder whose listing throws is not descended into, because
            ' its subfolders are pushed only after both listings succeed.
            S.Push(strRoot)
            Do While S.Count > 0
                Dim CurrentDirectory As String = S.Pop()
                Try
                    Folders.AddRange(Directory.GetDirectories(CurrentDirectory))
                    If booIncludeFiles = True Then
                        Folders.AddRange(Directory.GetFiles(CurrentDirectory, strFilter))
                    End If
                    For Each SubDirectory As String In Directory.GetDirectories(CurrentDirectory)
                        S.Push(SubDirectory)
                    Next
                Catch ex As Exception

                End Try
            Loop
            'Folders list is complete. Now we need to convert to strPaths and sort as desired.

        End If

        FileAndFolderCount = Folders.Count

        ' Sorting happens before the trailing backslashes are added, so folders are ordered by
        ' their bare paths using List.Sort's default string comparison.
        If ListIsSorted Then Folders.Sort()

        If FileAndFolderCount > 0 Then

            ReDim strPaths(0 To FileAndFolderCount - 1)

            ' The count is reused as the array index and starts at -1, so the first increment
            ' writes slot 0.
            FileAndFolderCount = -1

            For Each strTemp01 In Folders

                FileAndFolderCount = FileAndFolderCount + 1


                strPaths(FileAndFolderCount) = strTemp01
                ' Any entry that is not an existing file at this moment is treated as a folder and
                ' gets a backslash.
                If Not File.Exists(strPaths(FileAndFolderCount)) Then
                    If Strings.Right(strPaths(FileAndFolderCount), 1) <> "\" Then
                        strPaths(FileAndFolderCount) = strPaths(FileAndFolderCount) & "\"
                    End If
                End If
            Next

        Else
            ' With nothing found the result still has one element, the root without an added
            ' backslash, so its length alone does not tell an empty folder from one with a single
            ' entry.
            ReDim strPaths(0 To 0)
            strPaths(0) = strRoot
        End If

        buildDirectoryList = strPaths

    End Function

    Private Sub chkBatchSubs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBatchSubs.CheckedChanged

    End Sub

    ''' <summary>
    ''' Opens folPathOpen in Explorer, not the label text, when the label shows something and the
    ''' folder exists. The quotes keep a path with spaces as one argument, and Wait = False returns
    ''' at once.
    ''' </summary>
    Private Sub labOpenFolder_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles labOpenFolder.DoubleClick

        If Trim(labOpenFolder.Text) = "" Then Exit Sub

        Dim strFolderPath As String

        strFolderPath = folPathOpen
        If My.Computer.FileSystem.DirectoryExists(strFolderPath) Then
            Shell("explorer.exe """ & strFolderPath & """", AppWinStyle.MaximizedFocus, False, -1)
        End If

    End Sub

    Private Sub labOpenFolder_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles labOpenFolder.TextChanged

    End Sub

    ''' <summary>
    ''' Works like the open-folder handler, but for folPathSave.
    ''' </summary>
    Private Sub labSaveFolder_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles labSaveFolder.DoubleClick

        If Trim(labSaveFolder.Text) = "" Then Exit Sub

        Dim strFolderPath As String

        strFolderPath = folPathSave
        If My.Computer.FileSystem.DirectoryExists(strFolderPath) Then
            Shell("explorer.exe """ & strFolderPath & """", AppWinStyle.MaximizedFocus, False, -1)
        End If

    End Sub

    Private Sub picSpkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picSpkSave.Click

        ' Clicking the speaker picture acts like double-clicking the save-file label, and passes
        ' on the same sender and arguments.
        Call labSaveFileAs_DoubleClick(sender, e)

    End Sub

    Private Sub picSpkOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picSpkOpen.Click

        ' Clicking the speaker picture acts like double-clicking the open-file label, and passes
        ' on the same sender and arguments.
        Call labOpenFile_DoubleClick(sender, e)

    End Sub

    ''' <summary>
    ''' Plays the first path in arrayPathOpen, not the label text, after stopping any preview.
    ''' Nothing happens when the label is blank or the file does not exist.
    ''' </summary>
    Private Sub labOpenFile_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles labOpenFile.DoubleClick

        If Trim(labOpenFile.Text) = "" Then Exit Sub

        Dim strFilePath As String

        strFilePath = arrayPathOpen(0)
        If My.Computer.FileSystem.FileExists(strFilePath) Then
            Call stopPreviews()
            Dim dblSecondsDuration As Double
            dblSecondsDuration = fnWrap_Play(strFilePath)
        End If

    End Sub

    ''' <summary>
    ''' Plays the first save path if that file exists, after stopping any preview. Otherwise, when a
    ''' source file is named, it asks a yes/no question built from fnStereoFromMono strings.
    ''' </summary>
    Private Sub labSaveFileAs_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles labSaveFileAs.DoubleClick

        If Trim(labSaveFileAs.Text) = "" Then Exit Sub

        Dim strFilePath As String
        Dim strMessageBox As String
        Dim strMessageTitle As String

        strFilePath = arrayPathSave(0)
        If My.Computer.FileSystem.FileExists(strFilePath) Then
            Call stopPreviews()
            Dim dblSecondsDuration As Double
            dblSecondsDuration = fnWrap_Play(arrayPathSave(0))
        Else
            If labOpenFile.Text <> "" Then
                strMessageTitle = fnStereoFromMono("h>3k{?I%Hk*%FH)1$mH23k£")

                strMessageBox = fnStereoFromMono("O{HIk?OV,Hk([-ORHIO%{3I%{?k>HkV7") & vbNewLine
                strMessageBox = strMessageBox & fnStereoFromMono("W{kRH>k??k,O2UHIkk~H{[I?3VH23kV") & vbNewLine & " " & vbNewLine
                strMessageBox = strMessageBox & fnStereoFromMono("2-ORHO{HIk{?%*HO{Hka%*H-ORH>*-ON") & vbNewLine
                strMessageBox = strMessageBox & fnStereoFromMono("h>3k{?I%Hk*%FHO%>-3H)1$mH>k,2-O?")

                ' Only Yes is handled: it plays the source file through labOpenFile_DoubleClick,
                ' and No does nothing.
                Select Case MsgBox(strMessageBox, MsgBoxStyle.YesNo, strMessageTitle)

                    Case MsgBoxResult.Yes
                        Call labOpenFile_DoubleClick(sender, e)

                End Select
            End If
        End If

    End Sub

End Class
