' Builds the single-file effect previews and handles the preview-location selection on the form.
' buildPreviews takes a raw window twice the preview length, centred on prevPosCentrePcent, from
' the source file. It renders the visible effect at the parameter's minimum, midpoint and maximum
' into three temp WAVs and trims each one to its middle prevLenSeconds, next to an unprocessed
' segment of the same span. Moving scrPreviewLocation runs setPrevLocCentre, which sets
' prevPosCentrePcent and calls doGraphHighlight. doGraphHighlight shades the span on the channel
' plots, recomputes prevLenSeconds from the shaded pixel width and fills the from/to labels.
' buildPreviews reads prevPosCentrePcent and prevLenSeconds as these two last left them, and the
' tmpWav* names and previewIsReady are class fields shared with the rest of the form.
Imports WaveGenixAudioPlayer

Partial Public NotInheritable Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Preview Effects "

    ''' <summary>
    ''' Does no work unless the source file exists, single-file mode is selected and previewIsReady
    ''' is False. A missing source also clears previewIsReady, so a later call is not blocked by the
    ''' guard below it.
    ''' </summary>
    Private Sub buildPreviews()
        If Not System.IO.File.Exists(SourceFilename) Then
            previewIsReady = False
            Return
        End If
        If Not radFileSingle.Checked Then Return
        If previewIsReady Then Return
        ' killPreviews runs while the tmpWav* fields still hold the previous build's names, before
        ' new names replace them.
        killPreviews()

        Dim dblReturn As Double
        Dim tmpProcessed As String
        Dim intBitdepth As Short
        Dim intChannels As Short
        Dim dblParamMin As Double
        Dim dblParamMid As Double
        Dim dblParamMax As Double

        ' tmpProcessed is a local scratch file. It first holds the double-length raw window, then
        ' each trimmed result on its way back to tmpWavDst1..3, and each effect branch deletes it
        ' before returning.
        tmpProcessed = System.IO.Path.GetTempPath & System.IO.Path.GetRandomFileName & ".wav"

        ' These four names are kept in fields rather than locals, so the files outlive this call.
        ' Each build draws fresh random names in the user's temp folder.
        tmpWavSrcSegment = System.IO.Path.GetTempPath & System.IO.Path.GetRandomFileName & ".wav"
        tmpWavDst1 = System.IO.Path.GetTempPath & System.IO.Path.GetRandomFileName & ".wav"
        tmpWavDst2 = System.IO.Path.GetTempPath & System.IO.Path.GetRandomFileName & ".wav"
        tmpWavDst3 = System.IO.Path.GetTempPath & System.IO.Path.GetRandomFileName & ".wav"

        ' These run before DestinationBitdepth and DestinationChannels are read below, so the
        ' previews follow the current output settings.
        setDstBitdepth()
        setDstChannels()
        setChannelToModify()

        intBitdepth = DestinationBitdepth
        intChannels = DestinationChannels
        ' Previews are rendered at no more than 16 bits. A 24 or 32-bit destination gives 16-bit
        ' previews, while 8 and 16 are kept as they are.
        If (intBitdepth > 16) Then intBitdepth = 16

        ' The window is twice the preview length. With prevLenSeconds at 20.5, a 41-second span
        ' centred on prevPosCentrePcent is written to tmpProcessed, and every effect below is
        ' applied to that whole span.
        dblReturn = fnWrap_FileSegment(Me, SourceFilename, prevPosCentrePcent, prevLenSeconds * 2.0#, tmpProcessed, intBitdepth, intChannels)

        dblParamMin = DestinationParameterMin
        ' The midpoint is the arithmetic mean of the range. A range of 0.5 to 2.0 gives 0.5, 1.25
        ' and 2.0 for the three previews.
        dblParamMid = (DestinationParameterMin + DestinationParameterMax) / 2.0#
        dblParamMax = DestinationParameterMax

        ' Frames are tested in a fixed order and each branch returns, so only the first visible
        ' effect frame is previewed. If no frame is visible, nothing is rendered.
        If (fraIfaceAmp.Visible = True) Then
            ' Taken before any processing, this centre segment of the raw window is the dry
            ' reference. It covers the same span as the three processed previews will after
            ' trimming.
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavSrcSegment, intBitdepth, intChannels)
            ' Amplify picks its effect per setting: values up to 1.0 use c_Decreaser and values
            ' above use b_Booster. The low and high previews may therefore run different effects.
            If (dblParamMin <= 1.0#) Then
                applyProcessing(tmpProcessed, udtEffect.c_Decreaser, dblParamMin, tmpWavDst1, intBitdepth, intChannels, prgFileProcess)
            Else
                applyProcessing(tmpProcessed, udtEffect.b_Booster, dblParamMin, tmpWavDst1, intBitdepth, intChannels, prgFileProcess)
            End If
            ' With a range of 0.5 to 2.0, the minimum preview uses c_Decreaser while the mid
            ' (1.25) and max previews use b_Booster. A range lying entirely at or below 1.0 uses
            ' c_Decreaser for all three.
            If (dblParamMid <= 1.0#) Then
                applyProcessing(tmpProcessed, udtEffect.c_Decreaser, dblParamMid, tmpWavDst2, intBitdepth, intChannels, prgFileProcess)
            Else
                applyProcessing(tmpProcessed, udtEffect.b_Booster, dblParamMid, tmpWavDst2, intBitdepth, intChannels, prgFileProcess)
            End If
            If (dblParamMax <= 1.0#) Then
                applyProcessing(tmpProcessed, udtEffect.c_Decreaser, dblParamMax, tmpWavDst3, intBitdepth, intChannels, prgFileProcess)
            Else
                applyProcessing(tmpProcessed, udtEffect.b_Booster, dblParamMax, tmpWavDst3, intBitdepth, intChannels, prgFileProcess)
            End If
            ' Each processed file is trimmed to its middle prevLenSeconds. For a 41-second window
            ' and a 20.5-second preview, that keeps 10.25 s to 30.75 s, so the kept part has
            ' processed audio on both sides of it.
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst1, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            ' The trimmed audio sits in tmpProcessed, and this call copies it back under the
            ' tmpWavDst1 name. The file is by then exactly prevLenSeconds long, so centre 0.5 with
            ' that length covers all of it.
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst1, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst2, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst2, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst3, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst3, intBitdepth, intChannels)
            ' Only the scratch file is removed. The dry segment and the three previews stay on
            ' disk under the field names.
            If (System.IO.File.Exists(tmpProcessed)) Then System.IO.File.Delete(tmpProcessed)
            Return
        End If

        ' This branch and every one after it use the Amplify sequence, but with one effect for all
        ' three settings, so the previews differ only in their parameter.
        If (fraIfaceClipper.Visible = True) Then
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavSrcSegment, intBitdepth, intChannels)
            ' All three renders read the same untouched double-length window in tmpProcessed. The
            ' trim steps that overwrite tmpProcessed therefore come only after all three renders
            ' are done.
            applyProcessing(tmpProcessed, udtEffect.j_Clipper, dblParamMin, tmpWavDst1, intBitdepth, intChannels, prgFileProcess)
            applyProcessing(tmpProcessed, udtEffect.j_Clipper, dblParamMid, tmpWavDst2, intBitdepth, intChannels, prgFileProcess)
            applyProcessing(tmpProcessed, udtEffect.j_Clipper, dblParamMax, tmpWavDst3, intBitdepth, intChannels, prgFileProcess)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst1, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst1, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst2, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst2, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst3, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst3, intBitdepth, intChannels)
            If (System.IO.File.Exists(tmpProcessed)) Then System.IO.File.Delete(tmpProcessed)
            Return
        End If

        ' m_Dither is rendered at intBitdepth, which is capped at 16 above regardless of the
        ' chosen output depth.
        If (fraIfaceDither.Visible = True) Then
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavSrcSegment, intBitdepth, intChannels)
            applyProcessing(tmpProcessed, udtEffect.m_Dither, dblParamMin, tmpWavDst1, intBitdepth, intChannels, prgFileProcess)
            applyProcessing(tmpProcessed, udtEffect.m_Dither, dblParamMid, tmpWavDst2, intBitdepth, intChannels, prgFileProcess)
            applyProcessing(tmpProcessed, udtEffect.m_Dither, dblParamMax, tmpWavDst3, intBitdepth, intChannels, prgFileProcess)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst1, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst1, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst2, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst2, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst3, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst3, intBitdepth, intChannels)
            If (System.IO.File.Exists(tmpProcessed)) Then System.IO.File.Delete(tmpProcessed)
            Return
        End If

        ' l_Reverb runs over the full double-length window. The kept middle therefore begins half
        ' a preview length into processed audio, not at the effect's first sample.
        If (fraIfaceReverb.Visible = True) Then
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavSrcSegment, intBitdepth, intChannels)
            applyProcessing(tmpProcessed, udtEffect.l_Reverb, dblParamMin, tmpWavDst1, intBitdepth, intChannels, prgFileProcess)
            applyProcessing(tmpProcessed, udtEffect.l_Reverb, dblParamMid, tmpWavDst2, intBitdepth, intChannels, prgFileProcess)
            applyProcessing(tmpProcessed, udtEffect.l_Reverb, dblParamMax, tmpWavDst3, intBitdepth, intChannels, prgFileProcess)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst1, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst1, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst2, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst2, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst3, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst3, intBitdepth, intChannels)
            If (System.IO.File.Exists(tmpProcessed)) Then System.IO.File.Delete(tmpProcessed)
            Return
        End If

        ' a_Limiter gets the same minimum, midpoint and maximum as every other branch. No
        ' per-setting effect switch applies here.
        If (fraIfaceLimit.Visible = True) Then
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavSrcSegment, intBitdepth, intChannels)
            applyProcessing(tmpProcessed, udtEffect.a_Limiter, dblParamMin, tmpWavDst1, intBitdepth, intChannels, prgFileProcess)
            applyProcessing(tmpProcessed, udtEffect.a_Limiter, dblParamMid, tmpWavDst2, intBitdepth, intChannels, prgFileProcess)
            applyProcessing(tmpProcessed, udtEffect.a_Limiter, dblParamMax, tmpWavDst3, intBitdepth, intChannels, prgFileProcess)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst1, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst1, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst2, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst2, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst3, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst3, intBitdepth, intChannels)
            If (System.IO.File.Exists(tmpProcessed)) Then System.IO.File.Delete(tmpProcessed)
            Return
        End If

        ' The noise frame maps to f_Noisegate, using the same render-then-trim order.
        If (fraIfaceNoise.Visible = True) Then
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavSrcSegment, intBitdepth, intChannels)
            applyProcessing(tmpProcessed, udtEffect.f_Noisegate, dblParamMin, tmpWavDst1, intBitdepth, intChannels, prgFileProcess)
            applyProcessing(tmpProcessed, udtEffect.f_Noisegate, dblParamMid, tmpWavDst2, intBitdepth, intChannels, prgFileProcess)
            applyProcessing(tmpProcessed, udtEffect.f_Noisegate, dblParamMax, tmpWavDst3, intBitdepth, intChannels, prgFileProcess)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst1, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst1, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst2, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst2, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst3, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst3, intBitdepth, intChannels)
            If (System.IO.File.Exists(tmpProcessed)) Then System.IO.File.Delete(tmpProcessed)
            Return
        End If

        ' The RMS frame is previewed with g_Targeter.
        If (fraIfaceRMS.Visible = True) Then
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavSrcSegment, intBitdepth, intChannels)
            applyProcessing(tmpProcessed, udtEffect.g_Targeter, dblParamMin, tmpWavDst1, intBitdepth, intChannels, prgFileProcess)
            applyProcessing(tmpProcessed, udtEffect.g_Targeter, dblParamMid, tmpWavDst2, intBitdepth, intChannels, prgFileProcess)
            applyProcessing(tmpProcessed, udtEffect.g_Targeter, dblParamMax, tmpWavDst3, intBitdepth, intChannels, prgFileProcess)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst1, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst1, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst2, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst2, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst3, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst3, intBitdepth, intChannels)
            If (System.IO.File.Exists(tmpProcessed)) Then System.IO.File.Delete(tmpProcessed)
            Return
        End If

        ' The warmth frame is previewed with k_TapeSim.
        If (fraIfaceWarmth.Visible = True) Then
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavSrcSegment, intBitdepth, intChannels)
            applyProcessing(tmpProcessed, udtEffect.k_TapeSim, dblParamMin, tmpWavDst1, intBitdepth, intChannels, prgFileProcess)
            applyProcessing(tmpProcessed, udtEffect.k_TapeSim, dblParamMid, tmpWavDst2, intBitdepth, intChannels, prgFileProcess)
            applyProcessing(tmpProcessed, udtEffect.k_TapeSim, dblParamMax, tmpWavDst3, intBitdepth, intChannels, prgFileProcess)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst1, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst1, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst2, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst2, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst3, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst3, intBitdepth, intChannels)
            If (System.IO.File.Exists(tmpProcessed)) Then System.IO.File.Delete(tmpProcessed)
            Return
        End If

        ' The width frame is previewed with i_Widener. Its audio has intChannels channels, as with
        ' every other effect, so it follows the destination channel setting.
        If (fraIfaceWidth.Visible = True) Then
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavSrcSegment, intBitdepth, intChannels)
            applyProcessing(tmpProcessed, udtEffect.i_Widener, dblParamMin, tmpWavDst1, intBitdepth, intChannels, prgFileProcess)
            applyProcessing(tmpProcessed, udtEffect.i_Widener, dblParamMid, tmpWavDst2, intBitdepth, intChannels, prgFileProcess)
            applyProcessing(tmpProcessed, udtEffect.i_Widener, dblParamMax, tmpWavDst3, intBitdepth, intChannels, prgFileProcess)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst1, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst1, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst2, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst2, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpWavDst3, 0.5, prevLenSeconds, tmpProcessed, intBitdepth, intChannels)
            dblReturn = fnWrap_FileSegment(Me, tmpProcessed, 0.5, prevLenSeconds, tmpWavDst3, intBitdepth, intChannels)
            If (System.IO.File.Exists(tmpProcessed)) Then System.IO.File.Delete(tmpProcessed)
            Return
        End If
    End Sub

    ''' <summary>
    ''' The three transport buttons pass straight to playPreviews, pausePreviews and stopPreviews
    ''' with no checks of their own.
    ''' </summary>
    Private Sub cmdPreviewPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreviewPlay.Click
        playPreviews()
    End Sub

    Private Sub cmdPreviewPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreviewPause.Click
        pausePreviews()
    End Sub

    Private Sub cmdPreviewStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreviewStop.Click
        stopPreviews()
    End Sub

    ''' <summary>
    ''' Switching between radio buttons in a group raises CheckedChanged on both the newly checked
    ''' and the unchecked button, so one click on the channel selectors runs setInterface twice.
    ''' </summary>
    Private Sub radChanSelectL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radChanSelectL.CheckedChanged
        setInterface()
    End Sub

    Private Sub radChanSelectX_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radChanSelectX.CheckedChanged
        setInterface()
    End Sub

    Private Sub radChanSelectR_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radChanSelectR.CheckedChanged
        setInterface()
    End Sub

    ''' <summary>
    ''' Each output bit-depth choice, including the source-depth option, only re-runs setInterface;
    ''' the new depth takes effect in buildPreviews through setDstBitdepth.
    ''' </summary>
    Private Sub radOutBit08dither_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radOutBit08dither.CheckedChanged
        setInterface()
    End Sub

    Private Sub radOutBit08_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radOutBit08.CheckedChanged
        setInterface()
    End Sub

    Private Sub radOutBit16_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radOutBit16.CheckedChanged
        setInterface()
    End Sub

    Private Sub radOutBit24_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radOutBit24.CheckedChanged
        setInterface()
    End Sub

    Private Sub radOutBit32_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radOutBit32.CheckedChanged
        setInterface()
    End Sub

    Private Sub radOutBitSrc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radOutBitSrc.CheckedChanged
        setInterface()
    End Sub

    ''' <summary>
    ''' Output channel-count choices also just re-run setInterface, with the same double call on
    ''' each switch.
    ''' </summary>
    Private Sub radOutCh1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radOutCh1.CheckedChanged
        setInterface()
    End Sub

    Private Sub radOutCh2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radOutCh2.CheckedChanged
        setInterface()
    End Sub

    Private Sub radOutChSrc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radOutChSrc.CheckedChanged
        setInterface()
    End Sub

    ''' <summary>
    ''' Places the location scrollbar at a fraction of its range, clamped to 0..1. A new minimum and
    ''' maximum are applied only when scrMax is greater than scrMin; otherwise the bar keeps its
    ''' current range.
    ''' </summary>
    Private Sub resetPrevLocScroll(Optional ByVal scrValPcent As Double = 0.5, Optional ByVal scrMin As Integer = 0, Optional ByVal scrMax As Integer = 100)
        Dim dblValueCentre As Double

        If (scrMax > scrMin) Then
            scrPreviewLocation.Minimum = scrMin
            scrPreviewLocation.Maximum = scrMax
        End If
        If (scrValPcent < 0.0#) Then scrValPcent = 0.0#
        If (scrValPcent > 1.0#) Then scrValPcent = 1.0#
        ' The span counts range + 1 positions and Math.Round rounds halves to even. With 0 to 100
        ' and 0.5, 0.5 * 101 = 50.5 rounds to 50. A fraction of 1.0 gives 101, which the next line
        ' caps at 100.
        dblValueCentre = scrValPcent * ((scrPreviewLocation.Maximum - scrPreviewLocation.Minimum) + 1)
        dblValueCentre = Math.Min(Math.Round(dblValueCentre, 0), scrPreviewLocation.Maximum - scrPreviewLocation.Minimum)
        ' When this changes Value, ValueChanged fires and runs setPrevLocCentre, so the highlight
        ' and labels follow.
        scrPreviewLocation.Value = scrPreviewLocation.Minimum + CInt(dblValueCentre)
    End Sub

    ''' <summary>
    ''' Turns the scrollbar position into prevPosCentrePcent, highlights the span on the plots, then
    ''' refreshes the interface.
    ''' </summary>
    Private Sub setPrevLocCentre()
        Dim dblLenPcent As Double

        ' A 20-second preview is requested, or the whole source if it is shorter. doGraphHighlight
        ' later replaces this value with one derived from pixels.
        prevLenSeconds = 20.0#
        If (prevLenSeconds > SourceTimeSeconds) Then prevLenSeconds = SourceTimeSeconds
        ' This is the inverse mapping, shifted by one. With 0 to 100, a value of 50 gives 51 / 101
        ' ≈ 0.505, 100 gives 1.0 and 0 gives 1 / 101 ≈ 0.0099, so the centre never reaches exactly
        ' zero.
        prevPosCentrePcent = (scrPreviewLocation.Value - scrPreviewLocation.Minimum + 1) / ((scrPreviewLocation.Maximum - scrPreviewLocation.Minimum) + 1)
        If (prevLenSeconds <= SourceTimeSeconds) Then
            ' This gives the highlight width as a fraction of the source: 20 seconds of a
            ' 200-second file is 0.1.
            dblLenPcent = prevLenSeconds / SourceTimeSeconds
            doGraphHighlight(prevPosCentrePcent, dblLenPcent)
        End If
        setInterface()
    End Sub

    ''' <summary>
    ''' Writes the preview span as seconds into the two labels, each rounded to 4 decimal places
    ''' before decimalFormat formats it.
    ''' </summary>
    Private Sub updatePrevLocLabel(Optional ByVal PcentFrom As Double = 0.0#, Optional ByVal PcentTo As Double = 1.0#)

        ' A To of zero or less is the "nothing selected" case, and both labels show zero.
        If (PcentTo <= 0.0#) Then
            labChPrevFrom.Text = decimalFormat("0", 4)
            labChPrevTo.Text = decimalFormat("0", 4)
            Return
        End If

        If (PcentFrom < 0.0#) Then PcentFrom = 0.0#
        If (PcentTo > 1.0#) Then PcentTo = 1.0#
        ' An empty or reversed span falls back to the whole file, from 0 to SourceTimeSeconds.
        If (PcentTo <= PcentFrom) Then
            PcentFrom = 0.0#
            PcentTo = 1.0#
        End If

        ' For a 200-second source, 0.4511 and 0.5514 give about 90.2256 and 110.2757 seconds.
        labChPrevFrom.Text = decimalFormat(CStr(Math.Round(PcentFrom * SourceTimeSeconds, 4)), 4)
        labChPrevTo.Text = decimalFormat(CStr(Math.Round(PcentTo * SourceTimeSeconds, 4)), 4)
    End Sub

    ''' <summary>
    ''' Shades the selected span on each channel plot whose RMS is above zero. It then sets
    ''' prevLenSeconds and the labels from the shaded pixel columns, so the preview length matches
    ''' what is drawn rather than what was asked for.
    ''' </summary>
    Private Sub doGraphHighlight(ByVal highLightCentrePcent As Double, ByVal highLightWidthPcent As Double)
        Dim intSelectHw As Double
        Dim intSelectW As Integer, intSelectL As Integer, intSelectR As Integer
        Dim dblPrevFromPcent As Double, dblPrevToPcent As Double
        Dim bmpSourceCopyLeft As Bitmap, bmpSourceCopyRight As Bitmap
        Dim intSelectT As Integer, intSelectB As Integer

        ' Both fractions are kept within 0.0001..0.9999, so even a zero-width request shades at
        ' least one column.
        If (highLightCentrePcent < 0.0001) Then highLightCentrePcent = 0.0001
        If (highLightCentrePcent > 0.9999) Then highLightCentrePcent = 0.9999
        If (highLightWidthPcent < 0.0001) Then highLightWidthPcent = 0.0001
        If (highLightWidthPcent > 0.9999) Then highLightWidthPcent = 0.9999
        ' prevLenSeconds stays zero if neither channel plot is drawn.
        prevLenSeconds = 0.0#

        ' The plot is copied to a bitmap of picSrcChL's size, the selected columns are shaded over
        ' its full height at 0.666, and the result is written back to the box.
        If (SourceRmsLeft > 0.0#) Then
            bmpSourceCopyLeft = SourceImagePlotLeft.fnGfx_PictureBoxToBmpRam(picSrcChL, picSrcChL.Width, picSrcChL.Height)
            intSelectT = 0 : intSelectB = bmpSourceCopyLeft.Height - 1
            intSelectHw = highLightWidthPcent * bmpSourceCopyLeft.Width / 2.0#
            ' With a 400-pixel plot, centre 0.5 and width 0.1: the half width is 20, L = 180 and R
            ' = 220, giving a 41-column selection.
            intSelectL = CInt(Math.Round(highLightCentrePcent * bmpSourceCopyLeft.Width - intSelectHw, 0))
            intSelectR = CInt(Math.Round(highLightCentrePcent * bmpSourceCopyLeft.Width + intSelectHw, 0))
            intSelectW = intSelectR - intSelectL + 1
            If (intSelectW < 1) Then intSelectW = 1
            ' A span that runs off either edge is slid back inside at its full width. With centre
            ' 0.02 on 400 pixels, L = -12 and R = 28 become L = 0 and R = 40.
            If (intSelectL < 0) Then
                intSelectL = 0
                intSelectR = intSelectL + intSelectW - 1
            End If
            If (intSelectR > bmpSourceCopyLeft.Width - 1) Then
                intSelectR = bmpSourceCopyLeft.Width - 1
                intSelectL = intSelectR - intSelectW + 1
            End If
            ' If the span is wider than the bitmap, sliding it left can push L below zero again,
            ' so it is clamped here and the span is cut to the bitmap.
            If (intSelectL < 0) Then intSelectL = 0
            If (picSrcChL.BackColor <> Color.Green) Then picSrcChL.BackColor = Color.Green
            SourceImagePlotLeft.fnGfx_BmpRamTransparent(bmpSourceCopyLeft, intSelectL, intSelectT, intSelectR, intSelectB, 0.666#, True)
            SourceImagePlotLeft.fnGfx_BmpRamToPictureBox(bmpSourceCopyLeft, picSrcChL)
            intSelectW = intSelectR - intSelectL + 1
            ' The length comes from the shaded columns. For 41 of 400 columns and a 200-second
            ' source, 41 / 400 * 200 = 20.5 seconds, slightly more than the 20 requested.
            prevLenSeconds = (intSelectW / bmpSourceCopyLeft.Width) * SourceTimeSeconds
            ' Edges are measured against width - 1, so L = 180 and R = 220 on 400 pixels give
            ' about 0.4511 and 0.5514.
            dblPrevFromPcent = intSelectL / (bmpSourceCopyLeft.Width - 1)
            dblPrevToPcent = intSelectR / (bmpSourceCopyLeft.Width - 1)
            updatePrevLocLabel(dblPrevFromPcent, dblPrevToPcent)
        End If

        ' The right plot repeats the same steps. When both channels are drawn, its prevLenSeconds
        ' and labels are the ones that remain.
        If (SourceRmsRight > 0.0#) Then
            bmpSourceCopyRight = SourceImagePlotRight.fnGfx_PictureBoxToBmpRam(picSrcChR, picSrcChR.Width, picSrcChR.Height)
            intSelectT = 0 : intSelectB = bmpSourceCopyRight.Height - 1
            intSelectHw = highLightWidthPcent * bmpSourceCopyRight.Width / 2.0#
            intSelectL = CInt(Math.Round(highLightCentrePcent * bmpSourceCopyRight.Width - intSelectHw, 0))
            intSelectR = CInt(Math.Round(highLightCentrePcent * bmpSourceCopyRight.Width + intSelectHw, 0))
            intSelectW = intSelectR - intSelectL + 1
            If (intSelectW < 1) Then intSelectW = 1
            If (intSelectL < 0) Then
                intSelectL = 0
                intSelectR = intSelectL + intSelectW - 1
            End If
            If (intSelectR > bmpSourceCopyRight.Width - 1) Then
                intSelectR = bmpSourceCopyRight.Width - 1
                intSelectL = intSelectR - intSelectW + 1
            End If
            If (intSelectL < 0) Then intSelectL = 0
            If (picSrcChR.BackColor <> Color.Red) Then picSrcChR.BackColor = Color.Red
            SourceImagePlotRight.fnGfx_BmpRamTransparent(bmpSourceCopyRight, intSelectL, intSelectT, intSelectR, intSelectB, 0.666#, True)
            SourceImagePlotRight.fnGfx_BmpRamToPictureBox(bmpSourceCopyRight, picSrcChR)
            intSelectW = intSelectR - intSelectL + 1
            prevLenSeconds = (intSelectW / bmpSourceCopyRight.Width) * SourceTimeSeconds
            dblPrevFromPcent = intSelectL / (bmpSourceCopyRight.Width - 1)
            dblPrevToPcent = intSelectR / (bmpSourceCopyRight.Width - 1)
            updatePrevLocLabel(dblPrevFromPcent, dblPrevToPcent)
        End If

        ' When neither plot is drawn, the labels are set to the zero case through a To of 0.
        If (SourceRmsLeft <= 0.0#) AndAlso (SourceRmsRight <= 0.0#) Then updatePrevLocLabel(0.0#, 0.0#)
    End Sub

    Private Sub scrPreviewLocation_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles scrPreviewLocation.ValueChanged
        Dim dblParam As Double
        ' setPrevLocCentre ends in setInterface, which can move trkParam. The user's parameter
        ' position is saved here and put back afterwards, inside the range setInterface left.
        dblParam = trkParam.Value
        setPrevLocCentre()
        trkParam.Value = Math.Max(trkParam.Minimum, Math.Min(trkParam.Maximum, CInt(dblParam)))
    End Sub

    Private Sub chkBypass_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBypass.CheckedChanged
        ' The gimble bypass box is made to follow this one only when their states differ.
        ' updateEffParam then runs in either case.
        If (chkGimbleBypass.CheckState <> chkBypass.CheckState) Then chkGimbleBypass.Checked = chkBypass.Checked
        updateEffParam()
    End Sub

    Private Sub frmMain_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' Any resize of the form re-runs updateEffParam.
        updateEffParam()
    End Sub

    Private Sub radInterfaceDither_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radInterfaceDither.CheckedChanged
        ' After setInterface, this runs the cmdGimbleType2 click handler directly with the same
        ' sender and event args. Like the other radios, it fires on both check and uncheck.
        setInterface()
        cmdGimbleType2_Click(sender, e)
    End Sub

#End Region

End Class
