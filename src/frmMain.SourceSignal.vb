' Shows a loaded source file's details and its per-channel level graphs, switches the form between
' single-file and batch-folder controls, and sets the effect parameter's range from the measured
' levels. A change of the open-file label starts doDetection, which clears the shared Source and
' Destination statistics and peak maps, reads the file's format, calls doScanSource, and then
' calls doGraphPlot and SetParamExtremes once peaks exist. setControls and the two radio handlers
' share arrayPathOpen, arrayPathSave and the label texts. Clearing labOpenFile.Text also fires its
' TextChanged handler, so a path reset also resets the analysis.
Option Strict Off
Option Explicit On

Imports WaveGenixAudioPlayer

Partial Public NotInheritable Class frmMain
	Inherits System.Windows.Forms.Form

	'==========================================================================
	' SOURCE SIGNAL
	'==========================================================================

#Region "Windows Form Designer generated code "
#End Region

	''' <summary>
	''' Turns the 1-based peak arrays into one value per peak and scales both channels by one shared
	''' factor. Maps longer than maxPoints are shrunk to window maxima, and each channel is drawn
	''' into its picture box. When no usable data remains, a blank ten-point map is drawn for both
	''' channels instead.
	''' </summary>
	Private Sub doGraphPlot(ByRef srcPkMapLeft() As modWaveEffects7.udtPeak, ByRef srcPkMapRight() As modWaveEffects7.udtPeak, Optional plotOnlyAmp As Boolean = True, Optional plotOnlyRms As Boolean = False, Optional plotBothAmpRms As Boolean = False, Optional normalizeTheGraph As Boolean = False, Optional bkgrndRedLeft As Byte = 28, Optional bkgrndGreenLeft As Byte = 18, Optional bkgrndBlueLeft As Byte = 38, Optional bkgrndRedRight As Byte = 28, Optional bkgrndGreenRight As Byte = 18, Optional bkgrndBlueRight As Byte = 38, Optional frgrndRedLeft As Byte = 63, Optional frgrndGreenLeft As Byte = 255, Optional frgrndBlueLeft As Byte = 63, Optional frgrndRedRight As Byte = 255, Optional frgrndGreenRight As Byte = 63, Optional frgrndBlueRight As Byte = 63)

		' Both-mode wins over RMS-only, and RMS-only wins over amplitude-only. With every flag
		' false, the per-peak loops below still fall through to the amplitude value, so amplitude
		' is the default.
		If plotBothAmpRms Then
			plotOnlyRms = False
			plotOnlyAmp = False
		ElseIf plotOnlyRms Then
			plotBothAmpRms = False
			plotOnlyAmp = False
		Else
			plotBothAmpRms = False
			plotOnlyRms = False
		End If

		If bkgrndRedLeft < 0 Then
			bkgrndRedLeft = 0
		ElseIf bkgrndRedLeft > 255 Then
			bkgrndRedLeft = 255
		End If
		If bkgrndGreenLeft < 0 Then
			bkgrndGreenLeft = 0
		ElseIf bkgrndGreenLeft > 255 Then
			bkgrndGreenLeft = 255
		End If
		If bkgrndBlueLeft < 0 Then
			bkgrndBlueLeft = 0
		ElseIf bkgrndBlueLeft > 255 Then
			bkgrndBlueLeft = 255
		End If
		If bkgrndRedRight < 0 Then
			bkgrndRedRight = 0
		ElseIf bkgrndRedRight > 255 Then
			bkgrndRedRight = 255
		End If
		If bkgrndGreenRight < 0 Then
			bkgrndGreenRight = 0
		ElseIf bkgrndGreenRight > 255 Then
			bkgrndGreenRight = 255
		End If
		If bkgrndBlueRight < 0 Then
			bkgrndBlueRight = 0
		ElseIf bkgrndBlueRight > 255 Then
			bkgrndBlueRight = 255
		End If
		If frgrndRedLeft < 0 Then
			frgrndRedLeft = 0
		ElseIf frgrndRedLeft > 255 Then
			frgrndRedLeft = 255
		End If
		If frgrndGreenLeft < 0 Then
			frgrndGreenLeft = 0
		ElseIf frgrndGreenLeft > 255 Then
			frgrndGreenLeft = 255
		End If
		If frgrndBlueLeft < 0 Then
			frgrndBlueLeft = 0
		ElseIf frgrndBlueLeft > 255 Then
			frgrndBlueLeft = 255
		End If
		If frgrndRedRight < 0 Then
			frgrndRedRight = 0
		ElseIf frgrndRedRight > 255 Then
			frgrndRedRight = 255
		End If
		If frgrndGreenRight < 0 Then
			frgrndGreenRight = 0
		ElseIf frgrndGreenRight > 255 Then
			frgrndGreenRight = 255
		End If
		If frgrndBlueRight < 0 Then
			frgrndBlueRight = 0
		ElseIf frgrndBlueRight > 255 Then
			frgrndBlueRight = 255
		End If

		Dim idx As Integer = 0
		Dim blankMap() As Double
		Dim plotMapL() As Double
		Dim plotMapR() As Double
		Dim idxSample As Integer
		Dim scaleFactor As Double
		Dim maxLeft As Double
		Dim maxBoth As Double
		Dim maxRight As Double
		Dim reducedCount As Integer
		Dim maxPoints As Integer
		Dim idxInner As Integer
		Dim stepSize As Integer
		Dim reducedMap() As Double
		Dim peakValue As Double
		Dim rawMapL() As Double
		Dim rawMapR() As Double

		' Element 0 of a peak map is not read, so a UBound of 0 means no peaks. Entries 1..n land
		' in rawMapL(0..n-1); for example, UBound 5 gives rawMapL(0..4).
		If UBound(srcPkMapLeft) > 0 Then
			ReDim rawMapL(UBound(srcPkMapLeft) - 1)
			For idx = 1 To UBound(srcPkMapLeft)
				If plotBothAmpRms Then
					rawMapL(idx - 1) = 0
					If srcPkMapLeft(idx).f_yRms > 0 And srcPkMapLeft(idx).d_yAbsMax > 0 Then
						' RMS divided by sqrt(0.5) is RMS times about 1.414, which is a sine's
						' peak, so both measures are averaged on the same footing. For example,
						' peak 0.8 and RMS 0.5 give (0.8 + 0.7071) / 2 = 0.7536. The entry stays 0
						' unless both measures are positive.
						rawMapL(idx - 1) = (srcPkMapLeft(idx).d_yAbsMax + srcPkMapLeft(idx).f_yRms / Math.Sqrt(0.5)) / 2
					End If
				ElseIf plotOnlyRms Then
					rawMapL(idx - 1) = srcPkMapLeft(idx).f_yRms
				Else
					rawMapL(idx - 1) = srcPkMapLeft(idx).d_yAbsMax
				End If
			Next
		Else
			ReDim rawMapL(0)
			rawMapL(0) = 0
		End If

		If UBound(srcPkMapRight) > 0 Then
			ReDim rawMapR(UBound(srcPkMapRight) - 1)
			For idx = 1 To UBound(srcPkMapRight)
				If plotBothAmpRms Then
					rawMapR(idx - 1) = 0
					If srcPkMapRight(idx).f_yRms > 0 And srcPkMapRight(idx).d_yAbsMax > 0 Then
						rawMapR(idx - 1) = (srcPkMapRight(idx).d_yAbsMax + srcPkMapRight(idx).f_yRms / Math.Sqrt(0.5)) / 2
					End If
				ElseIf plotOnlyRms Then
					rawMapR(idx - 1) = srcPkMapRight(idx).f_yRms
				Else
					rawMapR(idx - 1) = srcPkMapRight(idx).d_yAbsMax
				End If
			Next
		Else
			ReDim rawMapR(0)
			rawMapR(0) = 0
		End If

		' A channel with no peaks gets an all-zero array as long as the other channel. Its maximum
		' is then 0, so it is drawn blank at the same length, as happens for the right channel of
		' a mono file.
		If UBound(rawMapL) > 0 And UBound(rawMapR) <= 0 Then
			ReDim rawMapR(UBound(rawMapL))
		ElseIf UBound(rawMapL) <= 0 And UBound(rawMapR) > 0 Then
			ReDim rawMapL(UBound(rawMapR))
		End If

		' Maps with more than 90 entries are reduced below to roughly half that many points.
		maxPoints = 90

		' After the ReDims above rawMapL always has at least one element. A UBound of 0, whether
		' from an empty map or a single peak, skips to the blank plot at the end.
		If rawMapL Is Nothing Then
		ElseIf UBound(rawMapL) <> 0 Then

			ReDim plotMapL(UBound(rawMapL))
			ReDim plotMapR(UBound(rawMapR))
			' blankMap holds only zeros and takes the longer channel's length, so a silent channel
			' spans the same width as its partner.
			ReDim blankMap(UBound(rawMapL))
			If UBound(rawMapL) < UBound(rawMapR) Then
				ReDim blankMap(UBound(rawMapR))
			End If

			maxLeft = findMaxDouble(rawMapL)
			maxRight = findMaxDouble(rawMapR)
			maxBoth = maxLeft
			If maxRight > maxBoth Then
				maxBoth = maxRight
			End If

			' If both channels peak at 0 or below, nothing is drawn here and control falls through
			' to the blank plot.
			If maxBoth > 0 Then

				' One factor serves both channels so their heights stay comparable. It only
				' shrinks data that exceeds 1, unless normalizing: a maximum of 2 gives 0.5 either
				' way, while a maximum of 0.4 stays at 1, or becomes 2.5 when normalizeTheGraph is
				' set.
				scaleFactor = 1
				If maxBoth > 1 Then
					scaleFactor = 1 / maxBoth
				End If
				If normalizeTheGraph Then
					If maxBoth > 0 Then
						scaleFactor = 1 / maxBoth
					End If
				End If

				If maxLeft > 0 Then
					For idxSample = 0 To UBound(rawMapL)
						plotMapL(idxSample) = rawMapL(idxSample) * scaleFactor
					Next
					' The step is the upper bound divided by 45, rounded. For example, 1000
					' entries give 999 / 45 = 22.2, so 22. Windows start at 0, 22, ... up to 968,
					' which yields 45 maxima, and only whole windows are read.
					If UBound(plotMapL) + 1 > maxPoints Then
						stepSize = CInt(Math.Round(UBound(plotMapL) / (maxPoints / 2), 0))
						If stepSize > 1 Then
							ReDim reducedMap(UBound(plotMapL))
							reducedCount = -1
							For idxSample = 0 To UBound(plotMapL) - stepSize + 1 Step stepSize
								' Each window keeps its largest value, with 0 as the floor, so
								' short peaks survive the reduction.
								peakValue = 0
								For idxInner = idxSample To idxSample + stepSize - 1
									If plotMapL(idxInner) > peakValue Then
										peakValue = plotMapL(idxInner)
									End If
								Next
								reducedCount = reducedCount + 1
								reducedMap(reducedCount) = peakValue
							Next
							If reducedCount >= 0 Then
								' The reduced array is trimmed to the windows actually filled.
								' BlockCopy then copies its byte length, 8 bytes per Double, into
								' a plotMapL resized to match.
								ReDim Preserve reducedMap(reducedCount)
								ReDim plotMapL(UBound(reducedMap))
								Buffer.BlockCopy(reducedMap, 0, plotMapL, 0, Buffer.ByteLength(reducedMap))
								ReDim reducedMap(0)
							End If
						End If
					End If
					' The plot is rendered at the picture box's current width and height, using
					' the left channel's colours.
					SourceImagePlotLeft.fnGfx_BmpRamToPictureBox(SourceImagePlotLeft.fnGfx_BmpRamPlot(plotMapL, False, picSrcChL.Width, picSrcChL.Height, bkgrndRedLeft, bkgrndGreenLeft, bkgrndBlueLeft, False, frgrndRedLeft, frgrndGreenLeft, frgrndBlueLeft, False, True, False, False), picSrcChL)
				Else
					' A silent left channel is drawn as a zero line the length of the longer
					' channel.
					SourceImagePlotLeft.fnGfx_BmpRamToPictureBox(SourceImagePlotLeft.fnGfx_BmpRamPlot(blankMap, False, picSrcChL.Width, picSrcChL.Height, bkgrndRedLeft, bkgrndGreenLeft, bkgrndBlueLeft, False, frgrndRedLeft, frgrndGreenLeft, frgrndBlueLeft, False, True, False, False), picSrcChL)
				End If

				If maxRight > 0 Then
					For idxSample = 0 To UBound(rawMapR)
						' plotMapR was sized from rawMapR, so this bound check stops the copy at
						' the shorter of the two.
						If idxSample > UBound(plotMapR) Then
							Exit For
						End If
						plotMapR(idxSample) = rawMapR(idxSample) * scaleFactor
					Next
					If UBound(plotMapR) + 1 > maxPoints Then
						stepSize = CInt(Math.Round(UBound(plotMapR) / (maxPoints / 2), 0))
						If stepSize > 1 Then
							ReDim reducedMap(UBound(plotMapR))
							reducedCount = -1
							For idxSample = 0 To UBound(plotMapR) - stepSize + 1 Step stepSize
								peakValue = 0
								For idxInner = idxSample To idxSample + stepSize - 1
									If plotMapR(idxInner) > peakValue Then
										peakValue = plotMapR(idxInner)
									End If
								Next
								reducedCount = reducedCount + 1
								reducedMap(reducedCount) = peakValue
							Next
							If reducedCount >= 0 Then
								ReDim Preserve reducedMap(reducedCount)
								ReDim plotMapR(UBound(reducedMap))
								Buffer.BlockCopy(reducedMap, 0, plotMapR, 0, Buffer.ByteLength(reducedMap))
								ReDim reducedMap(0)
							End If
						End If
					End If
					SourceImagePlotRight.fnGfx_BmpRamToPictureBox(SourceImagePlotRight.fnGfx_BmpRamPlot(plotMapR, False, picSrcChR.Width, picSrcChR.Height, bkgrndRedRight, bkgrndGreenRight, bkgrndBlueRight, False, frgrndRedRight, frgrndGreenRight, frgrndBlueRight, False, True, False, False), picSrcChR)
				Else
					SourceImagePlotRight.fnGfx_BmpRamToPictureBox(SourceImagePlotRight.fnGfx_BmpRamPlot(blankMap, False, picSrcChR.Width, picSrcChR.Height, bkgrndRedRight, bkgrndGreenRight, bkgrndBlueRight, False, frgrndRedRight, frgrndGreenRight, frgrndBlueRight, False, True, False, False), picSrcChR)
				End If

				' setPrevLocCentre runs only after both channels have been drawn. Exit Sub keeps
				' the blank fallback below from overwriting them.
				setPrevLocCentre()
				Exit Sub

			End If

		End If

		' Errors while drawing the fallback are ignored. Unlike the normal path, this one passes
		' True as the thirteenth plot argument.
		On Error Resume Next
		ReDim blankMap(9)
		SourceImagePlotLeft.fnGfx_BmpRamToPictureBox(SourceImagePlotLeft.fnGfx_BmpRamPlot(blankMap, False, picSrcChL.Width, picSrcChL.Height, bkgrndRedLeft, bkgrndGreenLeft, bkgrndBlueLeft, False, frgrndRedLeft, frgrndGreenLeft, frgrndBlueLeft, False, True, True, False), picSrcChL)
		SourceImagePlotRight.fnGfx_BmpRamToPictureBox(SourceImagePlotRight.fnGfx_BmpRamPlot(blankMap, False, picSrcChR.Width, picSrcChR.Height, bkgrndRedRight, bkgrndGreenRight, bkgrndBlueRight, False, frgrndRedRight, frgrndGreenRight, frgrndBlueRight, False, True, True, False), picSrcChR)

	End Sub

	''' <summary>
	''' Switching radio buttons fires CheckedChanged on both the button that is unchecked and the
	''' one that is checked, so this reset runs twice per switch.
	''' </summary>
	Private Sub radFileBatch_CheckedChanged(sender As Object, e As EventArgs) Handles radFileBatch.CheckedChanged
		ReDim arrayPathOpen(0)
		arrayPathOpen(0) = ""
		SourceFilename = arrayPathOpen(0)
		setControls()
	End Sub

	Private Sub radFileSingle_CheckedChanged(sender As Object, e As EventArgs) Handles radFileSingle.CheckedChanged
		ReDim arrayPathOpen(0)
		arrayPathOpen(0) = ""
		SourceFilename = arrayPathOpen(0)
		setControls()
	End Sub

	''' <summary>
	''' Shows either the folder controls (batch) or the file controls (single) according to
	''' radFileBatch. Process is enabled only when both the open and the save targets of the active
	''' mode are filled in.
	''' </summary>
	Private Sub setControls()

		' An empty open path also clears the save path and both file labels. Blanking
		' labOpenFile.Text fires labOpenFile_TextChanged, which reruns detection on the empty
		' SourceFilename.
		If arrayPathOpen(0) = "" Then
			SourceFilename = arrayPathOpen(0)
			labOpenFile.Text = ""
			ReDim arrayPathSave(0)
			DestinationFilename = arrayPathSave(0)
			labSaveFileAs.Text = ""
			resetDetLabels()
		End If

		labOpenFolder.Visible = radFileBatch.Checked
		labSaveFolder.Visible = labOpenFolder.Visible
		cmdOpenFolder.Visible = labOpenFolder.Visible
		cmdSaveFolder.Visible = labOpenFolder.Visible
		prgFolderProcess.Visible = labOpenFolder.Visible
		' Without the folder bar, the file bar takes the Process button's height. In batch mode it
		' copies the folder bar's height and style.
		If prgFolderProcess.Visible = False Then
			prgFileProcess.Height = cmdProcess.Height
			prgFileProcess.Style = System.Windows.Forms.ProgressBarStyle.Blocks
		Else
			prgFileProcess.Height = prgFolderProcess.Height
			prgFileProcess.Style = prgFolderProcess.Style
		End If

		labOpenFile.Visible = Not labOpenFolder.Visible
		labSaveFileAs.Visible = labOpenFile.Visible
		picSpkOpen.Visible = labOpenFile.Visible
		picSpkSave.Visible = labSaveFileAs.Visible
		cmdOpenFile.Visible = labOpenFile.Visible
		cmdSaveFileAs.Visible = labOpenFile.Visible
		fraSrcTime.Enabled = labOpenFile.Visible
		fraSrcRMS.Enabled = labOpenFile.Visible
		fraSrcBitChanRate.Enabled = labOpenFile.Visible

		' Process starts disabled and is re-enabled below only when both targets of the chosen
		' mode are set.
		cmdProcess.Enabled = False

		If radFileSingle.Checked = True Then

			cmdSaveFileAs.Enabled = False
			chkBatchSubs.Enabled = False

			labOpenFolder.Text = ""
			labSaveFolder.Text = ""

			' Saving is offered only after a source is chosen, and processing only after a
			' destination is chosen as well.
			If labOpenFile.Text <> "" Then

				cmdSaveFileAs.Enabled = True

				If labSaveFileAs.Text <> "" Then
					cmdProcess.Enabled = True
				End If

			End If

		Else

			resetDetLabels()

			cmdSaveFolder.Enabled = False
			' Blanking the file labels in batch mode also triggers detection with the current
			' SourceFilename through the label's TextChanged handler.
			labOpenFile.Text = ""
			labSaveFileAs.Text = ""

			chkBatchSubs.Enabled = True

			If labOpenFolder.Text <> "" Then

				cmdSaveFolder.Enabled = True

				If labSaveFolder.Text <> "" Then
					cmdProcess.Enabled = True
				End If

			End If

		End If

	End Sub

	Private Sub labOpenFile_TextChanged(sender As Object, e As EventArgs) Handles labOpenFile.TextChanged
		' Every change of the source label analyses the source it names, or clears the analysis.
		doDetection(SourceFilename)
	End Sub

	''' <summary>
	''' Clears every source and destination statistic and peak map first, so an empty or unreadable
	''' path leaves zeros and default labels. Graphs and parameter limits are refreshed only when
	''' the scan leaves peaks to plot.
	''' </summary>
	Private Sub doDetection(FilePath As String)

		resetDetLabels()

		ReDim SourcePeakMapL(0)
		ReDim SourcePeakMapR(0)
		ReDim DestinationPeakMapL(0)
		ReDim DestinationPeakMapR(0)
        ReDim dblVolMapL(0)
        ReDim dblVolMapR(0)
        ReDim dblAmpMapL(0)
        ReDim dblAmpMapR(0)

		SourceBitdepth = 0
		SourceChannels = 0
		SourceSamplerate = 0
		SourceTimeSeconds = 0
		SourceBpmLeft = 0
		SourceBpmRight = 0
		SourceRmsLeft = 0
		SourceRmsRight = 0
		SourceMaxAmpLeft = 0
		SourceMaxAmpRight = 0
		SourceMaxAmp = 0
		SourceNoiseRmsLeft = 0
		SourceNoiseRmsRight = 0

		Dim uBitdepth As Short = 0
		Dim uChannels As Short = 0
		Dim sDuration As String
		Dim lSamplerate As Integer = 0
		Dim lSamples As Integer = 0

		sDuration = ""
		If FilePath <> "" Then
			' The format values come back through the ByRef arguments. For an empty path they stay
			' 0 and the duration stays "".
			Call modWaveWrapper7.fnWrap_FileInfo(FilePath, uBitdepth, uChannels, lSamplerate, lSamples, sDuration)
		End If

		labDetBitdepth.Text = CStr(uBitdepth) & " bits"
		labDetRate.Text = CStr(lSamplerate) & " hz"

		' With zero channels, the channel label keeps the "No channels" text set by
		' resetDetLabels.
		Select Case uChannels
			Case 0
			Case 1
				labDetChannels.Text = "Mono"
			Case 2
				labDetChannels.Text = "Stereo"
			Case Else
				labDetChannels.Text = CStr(uChannels) & " channels"
		End Select

		SourceChannels = uChannels
		SourceBitdepth = uBitdepth
		SourceSamplerate = lSamplerate

		If lSamplerate > 0 Then
			' This is floating-point division, so 441000 samples at 44100 Hz give exactly 10
			' seconds.
			SourceTimeSeconds = lSamples / lSamplerate
		Else
			SourceTimeSeconds = 0
		End If

		' The labels' text has just changed, so they are spread out again across their frame.
		Call positionDepthChanRate()

		labDetLength.Text = sDuration

		Call doScanSource(FilePath, 0)

		' The peak maps tested here are read after the doScanSource call above. At least one
		' channel must have an entry past index 0.
		If UBound(SourcePeakMapL) > 0 Or UBound(SourcePeakMapR) > 0 Then

			' The lower-cased product name is matched against strings returned by
			' fnStereoFromMono. Each match picks its own background colour, and all of them plot
			' the mixed amplitude/RMS view with green left and red right foregrounds. If no branch
			' matches, no graph is drawn.
			If InStr(LCase(Application.ProductName), modWaveAnalysis7.fnStereoFromMono("O%>-{")) > 0 Then
				Call doGraphPlot(SourcePeakMapL, SourcePeakMapR, False, False, True, False, 18, 28, 38, 18, 28, 38, 63, 255, 63, 255, 63, 63)
			ElseIf InStr(LCase(Application.ProductName), modWaveAnalysis7.fnStereoFromMono("k{%-?")) > 0 Then
				Call doGraphPlot(SourcePeakMapL, SourcePeakMapR, False, False, True, False, 28, 18, 38, 28, 18, 38, 63, 255, 63, 255, 63, 63)
			ElseIf InStr(LCase(Application.ProductName), modWaveAnalysis7.fnStereoFromMono(",%j35")) > 0 Then
				Call doGraphPlot(SourcePeakMapL, SourcePeakMapR, False, False, True, False, 28, 38, 18, 28, 38, 18, 63, 255, 63, 255, 63, 63)
			ElseIf InStr(LCase(Application.ProductName), modWaveAnalysis7.fnStereoFromMono("?k%2k")) > 0 Then
				Call doGraphPlot(SourcePeakMapL, SourcePeakMapR, False, False, True, False, 38, 18, 18, 38, 18, 18, 63, 255, 63, 255, 63, 63)
			ElseIf InStr(LCase(Application.ProductName), modWaveAnalysis7.fnStereoFromMono("k(%2>")) > 0 Then
				Call doGraphPlot(SourcePeakMapL, SourcePeakMapR, False, False, True, False, 38, 33, 18, 38, 33, 18, 63, 255, 63, 255, 63, 63)
			End If

			Call SetParamExtremes(0)

			' The preview scroll is reset using the source length rounded to whole seconds.
			Call resetPrevLocScroll(0.5, 0, CInt(SourceTimeSeconds))

		End If

	End Sub

	''' <summary>
	''' chanSide 0 uses the overall maximum and the larger of each channel's RMS and noise RMS; a
	''' positive value uses the right channel only; a negative value keeps the left channel. Each
	''' visible effect frame then overwrites the range, so when several are visible, the last one
	''' checked wins.
	''' </summary>
	Private Sub SetParamExtremes(Optional chanSide As Short = 0)

        Dim RmsLoudness As Double
        Dim Max As Double = SourceMaxAmpLeft
        Dim RmsDepth As Double
        Dim Rms As Double = SourceRmsLeft
        RmsDepth = SourceNoiseRmsLeft
        If chanSide = 0 Then
            Max = SourceMaxAmp
            If SourceRmsRight > Rms Then
                Rms = SourceRmsRight
            End If
            If SourceNoiseRmsRight > RmsDepth Then
                RmsDepth = SourceNoiseRmsRight
            End If
        ElseIf chanSide > 0 Then
            Max = SourceMaxAmpRight
            Rms = SourceRmsRight
            RmsDepth = SourceNoiseRmsRight
        End If
        RmsLoudness = modWaveWrapper7.fnWrap_LoudestFactor(Rms)
        Dim RmsCeiling As Double = modWaveWrapper7.fnWrap_LowestCeiling(Rms)

		DestinationParameterMin = 0
		DestinationParameterMax = 1

		If fraIfaceAmp.Visible Then
			DestinationParameterMin = 0.001
			DestinationParameterMax = 1 ' maximum is already source geometry, so how high do you need to go....?
            ' Without a measured RMS, the amplitude ceiling is opened up to 10.
            If Rms = 0 Then ' does not work with Rms
                DestinationParameterMax = 10
            End If
            If RmsLoudness > DestinationParameterMax Then
                DestinationParameterMax = RmsLoudness
            End If
		End If

		If fraIfaceClipper.Visible Then
			DestinationParameterMin = 0.001
			DestinationParameterMax = 0.999
		End If

		If fraIfaceDither.Visible Then
			DestinationParameterMin = 0.001
			DestinationParameterMax = 0.999
		End If

		If fraIfaceLimit.Visible Then
			' The limiter's floor is the ceiling derived from the RMS when that ceiling is below
			' 1. It never goes under 0.001.
			DestinationParameterMax = 0.999
            If RmsCeiling < 1 Then
                DestinationParameterMin = RmsCeiling ' don't choose a limit that will lose the transients
            End If
			If DestinationParameterMin < 0.001 Then
				DestinationParameterMin = 0.001
			End If
		End If

		If fraIfaceNoise.Visible Then
			DestinationParameterMin = 0.001
			' The noise range reaches twice the measured noise RMS, with 0.002 as the smallest
			' maximum. For example, a noise RMS of 0.01 allows up to 0.02.
			DestinationParameterMax = DestinationParameterMin * 2
            If RmsDepth * 2 > DestinationParameterMax Then
                DestinationParameterMax = RmsDepth * 2
            End If
		End If

		If fraIfaceReverb.Visible Then
			DestinationParameterMin = 0.001
			DestinationParameterMax = 0.999
		End If

		If fraIfaceRMS.Visible Then

			DestinationParameterMin = 0.001
			' The RMS target reaches the loudness factor times the current RMS, and at least the
			' current RMS. Batch mode caps it at 0.3535.
			If RmsLoudness > 1 Then
				DestinationParameterMax = RmsLoudness * Rms
			End If
			If DestinationParameterMax < Rms Then
				DestinationParameterMax = Rms
			End If

            If radFileBatch.Checked = True Then
                If DestinationParameterMax > 0.3535 Then
                    DestinationParameterMax = 0.3535
                End If
            End If

        End If

		If fraIfaceWarmth.Visible Then
			DestinationParameterMin = 0.001
			DestinationParameterMax = 0.999
		End If

		If fraIfaceWidth.Visible Then
			DestinationParameterMin = 0.001
			DestinationParameterMax = 0.999
		End If

		' The default sits two-thirds of the way up the range. For example, 0.001..0.999 gives
		' 0.001 + 0.998 × 0.6667 ≈ 0.6663.
		DestinationParameter = DestinationParameterMin + (DestinationParameterMax - DestinationParameterMin) * 0.6666666666666666

		' The square root of the square is the absolute width of the range, and its inverse maps
		' the range onto about 100 trackbar steps. A zero width keeps a scale of 1.
		DestinationParameterScale = Math.Sqrt( _
					((DestinationParameterMax - DestinationParameterMin) ^ 2) _
				 )
		If DestinationParameterScale > 0 Then
			DestinationParameterScale = 1 / DestinationParameterScale
		Else
			DestinationParameterScale = 1
		End If

		Dim lMax As Integer
		Dim lMin As Integer
		Dim lVal As Integer

		Dim lRefresh As Boolean = False

		' For example, with a range of 0.001..0.999 the scale is 1/0.998, giving Minimum 0,
		' Maximum 100 and Value 67.
		lMin = CInt(100 * DestinationParameterMin * DestinationParameterScale)
		lMax = CInt(100 * DestinationParameterMax * DestinationParameterScale)
		lVal = CInt(100 * DestinationParameter * DestinationParameterScale)

		' Minimum and Maximum are updated before Value, because a TrackBar rejects a Value outside
		' its current range. The new value always lies between the new limits.
		If trkParam.Minimum <> lMin Then
			trkParam.Minimum = lMin
			lRefresh = True
		End If
		If trkParam.Maximum <> lMax Then
			trkParam.Maximum = lMax
			lRefresh = True
		End If
		If trkParam.Value <> lVal Then
			trkParam.Value = lVal
			lRefresh = True
		End If
        ' The display and the effect are updated only when the trackbar actually changed.
        If lRefresh Then
            updateParamScroll()
            updateEffParam()
        End If

	End Sub

	''' <summary>
	''' Returns the largest value of the array, or 0 for an empty array.
	''' </summary>
	Private Function findMaxDouble(ByRef values() As Double) As Double
		If values Is Nothing OrElse values.Length = 0 Then Return 0
		' Starting from the first element, instead of 0, lets an all-negative array return its
		' true maximum.
		Dim maxValue As Double = values(0)
		For Each value As Double In values
			If value > maxValue Then maxValue = value
		Next
		Return maxValue
	End Function

	''' <summary>
	''' Puts the source detail labels and RMS markers back as the designer has them.
	''' </summary>
	Private Sub resetDetLabels()
		labDetLength.Text = "0:00:00.0000"
		labDetRmsLeft.Text = "Left: -inf. dB = 0 %"
		labDetRmsRight.Text = "Right: -inf. dB = 0 %"
		labDetRmsPosLeft.Location = New Point(19, 18)
		labDetRmsPosRight.Location = New Point(19, 37)
		labDetBitdepth.Text = "No bits"
		labDetChannels.Text = "No channels"
		labDetRate.Text = "No samples"
		positionDepthChanRate()
	End Sub

	''' <summary>
	''' Spreads the depth, channels and rate labels evenly across their frame, in that order.
	''' </summary>
	Private Sub positionDepthChanRate()
		' The width left over after the three labels is split into four equal gaps: before,
		' between and after. For example, a 300-wide frame with three 60-wide labels gives a gap
		' of 30 and left edges at 30, 120 and 210.
		Dim gap As Integer = (fraSrcBitChanRate.Width - labDetBitdepth.Width - labDetChannels.Width - labDetRate.Width) \ 4
		labDetBitdepth.Left = gap
		labDetChannels.Left = labDetBitdepth.Right + gap
		labDetRate.Left = labDetChannels.Right + gap
	End Sub

	Private Sub cmdOpenFile_Click(sender As Object, e As EventArgs) Handles cmdOpenFile.Click

		' The old path is kept so that the save target and the follow-up action run only when a
		' new file was actually chosen.
		Dim tmpOpenPath As String = arrayPathOpen(0)
		AssignOpenFile("")
		If arrayPathOpen(0) <> tmpOpenPath Then
			Call AssignSaveFileAs(arrayPathOpen(0))
			cmdGimbleType2_Click(sender, e)
		End If

	End Sub

	Private Sub cmdSaveFileAs_Click(sender As Object, e As EventArgs) Handles cmdSaveFileAs.Click

		AssignSaveFileAs("")

	End Sub

End Class
