Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32.Registry
Imports WaveGenixAudioPlayer
Partial Module modWaveEffects7

	''' <summary>
	''' Clears and re-marks g_isFractal, i_isPip and h_avgBpm on every peak. Recordings under 60 s
	''' are tiled in time and cut back afterwards. Any failure or empty result ends with one pip at
	''' the centre item.
	''' </summary>
	Private Sub fnFractals(ByRef uPeakItems() As udtPeak, ByRef iRateHz As Integer, ByRef iChannels As Integer)
		'The four lower and four upper data of each datum in the main peak data are used to see
		'if it is a fractal but we cannot rely on such fractal at the beginning and end X-axes
		'as they are being developed up from the first value or down from the last value not knowing
		'if there are more values above or below respectively, pushing them up or down.
		On Error GoTo mErr

		'Exit if there is not enough data to process
		If UBound(uPeakItems) < 3 Then GoTo mErr
		If iRateHz < 1 Then GoTo mErr
		If iChannels < 1 Then GoTo mErr

		Dim durationSeconds As Double
		Dim isTiled As Boolean = False

		Dim oldPeakCount As Integer = UBound(uPeakItems)
		Dim newPeakCount As Integer = 0
		Dim sets As Integer = 0

		Dim total As Integer
		Dim i As Integer
		Dim j As Integer

		Dim itemCount As Integer
		Dim itemIndexes() As Integer
		Dim indexes() As Integer
		Dim ni As Integer
		Dim keepRatio As Double

		Dim countFractalsPerSet As Integer = 0
		Dim indexLeft As Integer
		Dim indexRight As Integer

		Dim maxPower2 As Integer

		Dim xB As Double

		Dim xBpm As Double
		Dim bestBpm As Double
		Dim multiplier As Double
		Dim fraction As Double
		Dim minFraction As Double

		Dim count As Integer

		'Get process time
		total = uPeakItems(UBound(uPeakItems)).b_xTo - uPeakItems(1).a_xFrom + 1
		' Positions are interleaved samples, so the span is divided by both rate and channels to
		' give seconds.
		durationSeconds = total / iRateHz / iChannels

		Dim avgBpm As Double = 0

		If durationSeconds < 60 Then
			'   The pattern must be repeated 1 cycle.
			isTiled = True
			' The Integer assignment rounds to even: 10 s gives 60/40 = 1.5, so sets = 2 and the
			' array doubles; 50 s gives 0.75, so sets = 1.
			sets = 60 / (30 + durationSeconds)
			'   the data have to grow by the same amount for all channels
			newPeakCount = oldPeakCount * (sets)
			'   Extend the array size to receive the new data
			ReDim Preserve uPeakItems(newPeakCount)

			'   Add the new peak data after the last peak
			For i = oldPeakCount + 1 To UBound(uPeakItems)
				' Each copy is shifted by total so it follows its source in time. With more than
				' two sets, a copy's source can be an earlier copy, which adds another total.
				uPeakItems(i).a_xFrom = uPeakItems(i - oldPeakCount).a_xFrom + total
				uPeakItems(i).b_xTo = uPeakItems(i - oldPeakCount).b_xTo + total
				uPeakItems(i).c_xMaxMin = uPeakItems(i - oldPeakCount).c_xMaxMin + total
				uPeakItems(i).d_yAbsMax = uPeakItems(i - oldPeakCount).d_yAbsMax
				uPeakItems(i).e_yStyle = uPeakItems(i - oldPeakCount).e_yStyle
				uPeakItems(i).f_yRms = uPeakItems(i - oldPeakCount).f_yRms
				uPeakItems(i).g_isFractal = uPeakItems(i - oldPeakCount).g_isFractal
				uPeakItems(i).h_avgBpm = uPeakItems(i - oldPeakCount).h_avgBpm
				uPeakItems(i).i_isPip = uPeakItems(i - oldPeakCount).i_isPip
				uPeakItems(i).j_volFactorMax = uPeakItems(i - oldPeakCount).j_volFactorMax
				uPeakItems(i).k_volFactorMin = uPeakItems(i - oldPeakCount).k_volFactorMin
			Next i
		End If

		j = 0
		ReDim itemIndexes(UBound(uPeakItems))

		uPeakItems(0).g_isFractal = False
		uPeakItems(0).i_isPip = False
		' If item 0 is a cycle item, only cycle items become candidates. Otherwise every item
		' does.
		If uPeakItems(0).e_yStyle = udtBumpStyle.a_CyclePosNeg Then
			itemCount = -1
			'   Get and fill the fractal indexes in the candidate array
			For i = 1 To UBound(uPeakItems)

				uPeakItems(i).g_isFractal = False
				uPeakItems(i).i_isPip = False
				If uPeakItems(i).e_yStyle = udtBumpStyle.a_CyclePosNeg Then

					itemCount += 1
					itemIndexes(itemCount) = i

				End If
			Next i
			If itemCount >= 0 Then
				ReDim Preserve itemIndexes(itemCount)
			Else
				GoTo mErr
			End If
		Else
			'   Get and fill the fractal indexes in the candidate array
			For i = 1 To UBound(uPeakItems)

				uPeakItems(i).g_isFractal = False
				uPeakItems(i).i_isPip = False
				itemIndexes(i) = i

			Next i

		End If

		xBpm = 0
		indexLeft = UBound(uPeakItems) \ 3
		If indexLeft < 0 Then indexLeft = 0
		indexRight = indexLeft * 2
		If indexRight > UBound(uPeakItems) Then indexRight = UBound(uPeakItems)
		If indexRight <> indexLeft Then

			'   Estimate the duration of the audio in minutes from the middle third of the data
			durationSeconds = 3.0# * (uPeakItems(indexRight).c_xMaxMin - uPeakItems(indexLeft).c_xMaxMin) / (60.0# * iRateHz * iChannels)
			'    Maximum count of fractals in a set that are taken as pips
			countFractalsPerSet = durationSeconds * 27
			maxPower2 = durationSeconds * 540

			xB = 0
			avgBpm = 0
			indexLeft = 0
			indexRight = 0

			' Each pass keeps only the local maxima of the previous pass's candidates, so the set
			' shrinks. It ends when no maxima are left or a small set yields a BPM.
			Do
				indexes = fnFractalIndexes(uPeakItems, itemIndexes)

				'   Exit if there are no fractals to process
				If indexes(0) < 0 Then Exit Do

				If UBound(indexes) > 1 Then

					'   get the center pip
					indexLeft = UBound(indexes) \ 2 + 1
					'   get the center fractal
					indexRight = UBound(indexes) \ 2 - 1
					If indexLeft <= indexRight Then indexLeft = indexRight + 1

					'   Get the beats per minute between the two middle arrows for this set
					If indexLeft <= UBound(uPeakItems) Then
						' The two indexes are two apart, so the span is halved. At 44100 Hz stereo
						' a span of 88200 positions gives 0.5 s, then 120 BPM.
						xBpm = (uPeakItems(indexes(indexLeft)).c_xMaxMin - uPeakItems(indexes(indexRight)).c_xMaxMin) / 2.0# / (CDbl(iRateHz) * CDbl(iChannels))
						If xBpm > 0 Then
							xB = 60 / xBpm
						Else
							xB = 60 * 4
						End If
					Else
						xBpm = 0
						xB = 60 * 4
					End If

					'    Remember BPM
					If xB > 0.0 And xB <= 60 * 6 Then avgBpm = xB

				End If

				'   Few fractals are left in this set, so they are taken as the pips
				If UBound(indexes) <= countFractalsPerSet Then

					'   Mark as a fractal and a pip
					itemCount = 0
					count = 0
					For i = 0 To UBound(indexes)
						uPeakItems(indexes(i)).g_isFractal = True
						itemCount += 1

						uPeakItems(indexes(i)).i_isPip = True
						count += 1

					Next i

					'	Normalize the BPM of the set
					If avgBpm <= 0 Then
						' Without a measured BPM the loop does not exit and narrows again on the
						' next pass.
						avgBpm = 60 * 8
					Else
						'   Find the multiple of the BPM that is closest to a whole number
						bestBpm = avgBpm
						fraction = Math.Abs(avgBpm - Math.Round(avgBpm, 0))
						minFraction = fraction
						xBpm = 0.0#
						multiplier = 1.0#
						' Multiplier 1 stays unless a product is nearer to a whole number, so 120
						' stays 120. For 63.3, ×3 = 189.9 (off by 0.1) wins. The first product
						' above 480 is still tested.
						Do While xBpm <= 60 * 8
							multiplier += 1
							xBpm = avgBpm * multiplier
							If xBpm > 0.0 Then
								fraction = Math.Abs(xBpm - Math.Round(xBpm, 0))
								If fraction < minFraction Then
									minFraction = fraction
									bestBpm = xBpm
								End If
							End If
						Loop
						avgBpm = bestBpm

						xBpm = 0.0#
						' These two loops fold the value into 70 to 240. Halving anything above
						' 240 always stays above 35, and doubling anything below 70 stays at or
						' below 240.
						Do While avgBpm > 60 * 4
							xBpm = avgBpm / 2
							If xBpm >= 35 Then avgBpm = xBpm
						Loop
						Do While avgBpm < 70
							xBpm = avgBpm * 2.0#
							If xBpm <= 60 * 4 Then avgBpm = xBpm
						Loop

						avgBpm = Math.Round(avgBpm, 1)

						'Store the set BPM in all data
						For i = 0 To UBound(uPeakItems)
							' Every item, tiled copies included, gets the same BPM.
							uPeakItems(i).h_avgBpm = avgBpm
						Next i

						Exit Do

					End If
				End If

				'   Continue with the fractals of this set
				ReDim itemIndexes(UBound(indexes))
				For i = 0 To UBound(indexes)
					itemIndexes(i) = indexes(i)
				Next i
			Loop

			'   Restore the original size of the peak array
			If isTiled Then ReDim Preserve uPeakItems(oldPeakCount)

			'   FILTER OUT IF THERE ARE TOO MANY OR TOO FEW PIPS IN THE SONG

			itemCount = 0
			For i = 0 To UBound(uPeakItems)
				' 480 stands for no usable tempo, replacing zero and anything larger.
				If uPeakItems(i).h_avgBpm <= 0.0# Or uPeakItems(i).h_avgBpm >= 60 * 8 Then uPeakItems(i).h_avgBpm = 60 * 8
				If uPeakItems(i).i_isPip Then itemCount += 1
			Next

			' durationSeconds is the duration of the whole sound wave in minutes
			durationSeconds = (uPeakItems(UBound(uPeakItems)).b_xTo - uPeakItems(1).a_xFrom) / iChannels / iRateHz / 60
			'    Expected amount of pips in the sound wave
			sets = CInt(4 * durationSeconds) + 1
			'    Too many pips, so discard some of them at random
			If itemCount > CInt(sets / 0.666#) Then
				'	Need to reduce the numbers of pips
				keepRatio = sets / itemCount
				' Example: 3 minutes gives sets = 13, so more than 20 pips are thinned. Fewer than
				' 9 pips get extra ones. Thinning uses Rnd, so results vary between runs.
				For j = 0 To UBound(uPeakItems)
					If uPeakItems(j).i_isPip Then
						If Rnd() > keepRatio Then
							uPeakItems(j).i_isPip = False
							itemCount -= 1
						End If
					End If
				Next

			Else
				'    Too few pips, so add a pip every ... data
				If itemCount < CInt(sets * 0.666#) Then
					'    the range of indexes is divided by the multiple amount which results in a multiple step
					ni = ((UBound(uPeakItems) + 1) / (sets / 2))
					If ni <= 0 Then
						ni = 1
					End If
					If UBound(uPeakItems) > 0 Then
						For i = 0 To UBound(uPeakItems) Step ni
							'    Mark about half of the stepped data at random
							If Rnd() <= 0.5 Then
								If Not uPeakItems(i).i_isPip Then
									uPeakItems(i).i_isPip = True
									itemCount += 1
								End If
							End If
						Next i
					End If
				End If
			End If

			'   If we have pips than exit
			itemCount = 0
			For i = 0 To UBound(uPeakItems)
				If uPeakItems(i).i_isPip Then itemCount += 1
			Next i
			' Only a run that ends with at least one pip skips the centre fallback.
			If itemCount > 0 Then Exit Sub

		End If

		'   WHEN THE SONG LACKS PIPS YOU HAVE TO MAKE ONE
mErr:
		' Reached by the early guards, by errors, or with no pips. Resume Next keeps the fallback
		' itself from raising.
		On Error Resume Next
		'   A tiled array is cut back first, so the pip lands at the centre of the real items
		If isTiled Then ReDim Preserve uPeakItems(oldPeakCount)
		'   Force the creation of one fractal on or near the center of the entire audio wave
		j = UBound(uPeakItems) \ 2
		uPeakItems(j).g_isFractal = True
		uPeakItems(j).i_isPip = True

	End Sub

	''' <summary>
	''' Returns the entries of iIndexes whose RMS is a strict local maximum with positive
	''' neighbours, or {-1} if there are none. The first two and the last candidate are never
	''' returned.
	''' </summary>
	Private Function fnFractalIndexes(ByRef uPeakItems() As udtPeak, ByRef iIndexes() As Integer) As Integer()
		On Error GoTo mErr
		Dim i As Integer
		Dim k As Integer
		Dim v0 As Double
		Dim v1 As Double
		Dim v2 As Double
		If UBound(uPeakItems) >= 2 Then
			If UBound(iIndexes) >= 2 Then
				If iIndexes(0) >= 0 Then
					If iIndexes(UBound(iIndexes)) <= uPeakItems(UBound(uPeakItems)).c_xMaxMin Then
						k = -1
						Dim Indexes(UBound(iIndexes)) As Integer
						For i = 2 To UBound(iIndexes) - 1
							v0 = uPeakItems(iIndexes(i - 1)).f_yRms
							v1 = uPeakItems(iIndexes(i)).f_yRms
							v2 = uPeakItems(iIndexes(i + 1)).f_yRms
							'Where there is enough data on both sides, smooth the values with a weighted window
							If i >= 5 And i <= UBound(iIndexes) - 4 Then
								' Weights 1+2+4+8+4+2+1 = 22, centred on i-1, i and i+1. This
								' needs four candidates on each side.
								v0 = (uPeakItems(iIndexes(i - 4)).f_yRms + 2 * uPeakItems(iIndexes(i - 3)).f_yRms + 4 * uPeakItems(iIndexes(i - 2)).f_yRms + 8 * uPeakItems(iIndexes(i - 1)).f_yRms + 4.0# * uPeakItems(iIndexes(i)).f_yRms + 2 * uPeakItems(iIndexes(i + 1)).f_yRms + uPeakItems(iIndexes(i + 2)).f_yRms) / 22.0#
								v1 = (uPeakItems(iIndexes(i - 3)).f_yRms + 2 * uPeakItems(iIndexes(i - 2)).f_yRms + 4 * uPeakItems(iIndexes(i - 1)).f_yRms + 8 * uPeakItems(iIndexes(i)).f_yRms + 4.0# * uPeakItems(iIndexes(i + 1)).f_yRms + 2 * uPeakItems(iIndexes(i + 2)).f_yRms + uPeakItems(iIndexes(i + 3)).f_yRms) / 22.0#
								v2 = (uPeakItems(iIndexes(i - 2)).f_yRms + 2 * uPeakItems(iIndexes(i - 1)).f_yRms + 4 * uPeakItems(iIndexes(i)).f_yRms + 8 * uPeakItems(iIndexes(i + 1)).f_yRms + 4.0# * uPeakItems(iIndexes(i + 2)).f_yRms + 2 * uPeakItems(iIndexes(i + 3)).f_yRms + uPeakItems(iIndexes(i + 4)).f_yRms) / 22.0#
							End If
							'Both neighbours must be positive
							If v0 > 0 And v2 > 0 Then
								'The datum must be higher than both neighbours
								If v0 < v1 And v1 > v2 Then
									k += 1
									Indexes(k) = iIndexes(i)
								End If
							End If

						Next i
						If k >= 0 Then
							'Shrink the array
							ReDim Preserve Indexes(k)
							'Return
							Return Indexes
						End If
					End If
				End If
			End If
		End If
		'   If we run into trouble than at least return something
mErr:
		On Error Resume Next
		fnFractalIndexes = New Integer() {-1}
	End Function

	''' <summary>
	''' Counts negative-to-positive crossings in one channel of interleaved pairs. Returns the
	''' average cycle length in interleaved positions, rounded to an even number. Returns 0 when no
	''' crossing follows the first.
	''' </summary>
	Private Function fnWaveLength(ByRef srcSamples() As Short, Optional ByVal uChannels As udtChannelSelect = udtChannelSelect.a_Only_Channel_Left) As Double
		On Error GoTo mErr
		Dim Counter As Integer = 0
		Dim smpl As Integer = 0
		Dim selectChannel As Integer = 0
		Dim first As Integer = 0
		Dim last As Integer = 0

		If uChannels = udtChannelSelect.b_Only_Channel_Right Then selectChannel = 1

		'   Count with two first
		If UBound(srcSamples) >= 2 + selectChannel Then
			'   Detect a change in trend from negative to positive advancing by two channels
			For smpl = 0 + selectChannel To UBound(srcSamples) - (3 - selectChannel) Step 2
				' A sample of exactly zero on either side stops a crossing from being counted.
				If srcSamples(smpl) < 0 And srcSamples(smpl + 2) > 0 Then first = smpl + 2 : Exit For
			Next smpl
			'   Count the changes in trend from negative to positive advancing by two channels
			If first > 0 + selectChannel Then
				For smpl = first To UBound(srcSamples) - (3 - selectChannel) Step 2
					If srcSamples(smpl) < 0 And srcSamples(smpl + 2) > 0 Then Counter += 1 : last = smpl
				Next smpl
			End If
			'    Calculate the wavelength as the difference between both points over the number of center lines
			If Counter > 0 Then Return Math.Round((last - first + 1) / Counter / 2.0#, 0) * 2.0#
		End If
mErr:
		On Error Resume Next
		fnWaveLength = 0.0#
	End Function

End Module
