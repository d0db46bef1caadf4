Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class clsHBody

	'*** Find rise or set times
	
	Friend Sub RiseSet(ByRef strHBody As String, ByRef lngFix As Integer, ByRef blnSet As Boolean, ByRef dblRiseSetTime As Double, ByRef blnApparent As Boolean, ByRef blnNeverRises As Boolean, ByRef blnNeverSets As Boolean, ByRef blnValid As Boolean, Optional ByRef dblAltitude As Double = 0#, Optional ByRef blnSeaLevelHorizon As Boolean = False, Optional ByRef dbldayphase As Double = 0#)
		
		'Returns Julian day for rise or set time of an object.
		'If the object never rises or never sets on the day ("circumpolar") blnNeverRises or blnNeverSets
		'are set and rise or set time returns closest approach.
		'Accounts for object's changing RA and declination over course of day.
		'dblAltitude passed in degrees
		
		On Error GoTo errHandler
		
		Dim dblMidDay As Double
		Dim intDayShift As Short
		Dim dblPrevRst2 As Double
		Dim dblPrevRst1 As Double
		Dim dblEndDay As Double
		Dim dblBeginDay As Double
		Dim dblIter As Double
		Dim locHB As HBody
		
		blnValid = True

        ' A larger magnitude raises the handled error, so the caller sees blnValid = False.
        If Math.Abs(lngFix) > 10592252 Then
			VB.Information.Err.Raise(vbObjectError + 1, "cHBody.RiseSet", "Magnitude of lngFix too large: " & lngFix)
		End If
		
		If Not ValidstrHBody(strHBody) Then
			VB.Information.Err.Raise(vbObjectError + 1, "cHBody.RiseSet", "Object name not found: " & strHBody)
		End If
		
		'Estimate transit time to get first cut at HB UT; dblMeridianTime is time of
		'day object crosses meridian of Greenwich.
		
		Meridian("Sun", lngFix, dbldayphase, dblMidDay, blnValid, dbldayphase) 'find sun transit for day time given rough estimate of day
		If Not blnValid Then Exit Sub

		TrueHBody(frmMain.TranslateHBody(strHBody, False, False, False), dblMidDay, locHB, blnValid)
		If Not blnValid Then Exit Sub
		
		'Find previous and following transit of No-Go body, since it will have
		'moved and we want to account for this.

        'find dblBeginDay from sun transit of day before time, dblEndDay from day after
        'find HB rise or set
		
		Meridian("Sun", lngFix, -180 + dbldayphase, dblBeginDay, blnValid, -180 + dbldayphase)
		' Phases -180 and 180 find the sun's opposite meridian crossings before and after
		' dblMidDay. These bound the window the rise or set must fall in.
		If Not blnValid Then Exit Sub
		
		Meridian("Sun", lngFix, 180 + dbldayphase, dblEndDay, blnValid, 180 + dbldayphase)
		If Not blnValid Then Exit Sub
		' The next crossing must come 0.3 to 0.7 day after mid-day, or the handled error is
		' raised.
		If dblEndDay < dblMidDay + 0.3 Or dblEndDay > dblMidDay + 0.7 Then
			VB.Information.Err.Raise(vbObjectError + 1, "cHBody.RiseSet", "dblEndDay out of range (" & dblEndDay & ") dblMidEay (" & dblMidDay & ")")
		End If
		
		'non-fatal error checks... 
		If dblBeginDay > dblMidDay - 0.3 Or dblBeginDay < dblMidDay - 0.7 Then
		End If
		
		'Solve for local moment of rise or set
		
		dblRiseSetTime = dblMidDay
		dblRiseSetTime = RiseSet2(strHBody, 0, dblRiseSetTime, blnSet, blnApparent, blnNeverRises, blnNeverSets, blnSeaLevelHorizon, dblAltitude, blnValid)
		If Not blnValid Then Exit Sub
		
		'Anchor result in day containing approximate time of rise or set
		
		intDayShift = 0
		' Moves the estimate back one day when it lies further past dblEndDay than the moved value
		' would lie before dblBeginDay. intDayShift counts the move; RiseSet2 takes position, LST
		' and weather at the moved estimate itself, so the event found is that day's.
		If dblRiseSetTime > dblEndDay And dblRiseSetTime - dblEndDay > dblBeginDay - dblRiseSetTime + 1 Then
			dblRiseSetTime = dblRiseSetTime - 1
			intDayShift = -1
		ElseIf dblRiseSetTime < dblBeginDay Then 
			dblRiseSetTime = dblRiseSetTime + 1
			intDayShift = 1
		End If
		
		'Improve the accuracy of the fit until convergence is
		'achieved.  Since there are occasions where the curve
		'can be non-monotonic, we first try a few iterations and
		'then look to see if we're closing in on a solution.
		'If not, the odds are we're trying to converge on the
		'wrong event (particularly when searching for a rise
		'when the object is already up or vice versa), so we
		'try shifting the time by +/- one day.
		
		dblIter = 0
		' Runs at least 2 and at most 10 passes. Stops when the squared latest step falls below
		' the constant times the previous step. For example, steps of 0.001 then 0.0001 give 1E-8
		' against about 5.8E-10, so it goes on.
		Do While (dblIter < 10) And (dblIter < 2 Or Square(dblRiseSetTime - dblPrevRst2) >= 5.787037037037037E-07 * Math.Abs(dblPrevRst2 - dblPrevRst1))
			dblIter = dblIter + 1
			dblPrevRst1 = dblPrevRst2
			dblPrevRst2 = dblRiseSetTime
			dblRiseSetTime = RiseSet2(strHBody, intDayShift, dblRiseSetTime, blnSet, blnApparent, blnNeverRises, blnNeverSets, blnSeaLevelHorizon, dblAltitude, blnValid)
			If Not blnValid Then Exit Sub
		Loop 
		
		' If 10 passes did not meet the test, the mean of the last two estimates is used.
		If Square(dblRiseSetTime - dblPrevRst2) >= 5.787037037037037E-07 * Math.Abs(dblPrevRst2 - dblPrevRst1) Then
			dblRiseSetTime = (dblRiseSetTime + dblPrevRst2) / 2
		End If
		
		'If failed to converge, try given time +/- 1.  This should
		'usually only be necessary when we're looking for a rise
		'which occurs before the start of the day or a set which
		'ends after the end of the day, as when we reach for the
		'rise of the evening star at 23:00 and it rises a bit
		'after midnight or if we want to know the moment when
		'the morning star sets, but it actually goes below the
		'horizon just before the morning twilight begins, usually
		'in the small hours after midnight.
		
		If dblRiseSetTime > dblEndDay - 0.005 Or dblRiseSetTime < dblBeginDay + 0.005 Then
			' Near either end of the window the search is repeated one day over. The result closer
			' to mid-day wins below.
			Dim dblRst1 As Double
			If dblRiseSetTime > dblEndDay - 0.005 Then
				dblRst1 = dblRiseSetTime - 1
				intDayShift = intDayShift - 1
			ElseIf dblRiseSetTime < dblBeginDay + 0.005 Then 
				dblRst1 = dblRiseSetTime + 1
				intDayShift = intDayShift + 1
			End If
			dblIter = 0
			Do While (dblIter < 10) And (dblIter < 2 Or Square(dblRst1 - dblPrevRst2) >= 5.787037037037037E-07 * Math.Abs(dblPrevRst2 - dblPrevRst1))
				dblIter = dblIter + 1
				dblPrevRst1 = dblPrevRst2
				dblPrevRst2 = dblRst1
				dblRst1 = RiseSet2(strHBody, intDayShift, dblRst1, blnSet, blnApparent, blnNeverRises, blnNeverSets, blnSeaLevelHorizon, dblAltitude, blnValid)
				If Not blnValid Then Exit Sub
			Loop 
			If Square(dblRst1 - dblPrevRst2) >= 5.787037037037037E-07 * Math.Abs(dblPrevRst2 - dblPrevRst1) Then
				dblRst1 = (dblRst1 + dblPrevRst2) / 2
			End If
			
			If Math.Abs(dblRst1 - dblMidDay) < Math.Abs(dblRiseSetTime - dblMidDay) Then
                '// If we got a solution shifted into the previous or
                '// next day from the one we first tried and that
                '// solution is closer to midday than the first rise
                '// or set time we found, adopt it.
				dblRiseSetTime = dblRst1
			End If
		End If
		
		
		' A result more than 0.1 day outside the window is reported as an error.
		If dblRiseSetTime > dblEndDay + 0.1 Or dblRiseSetTime < dblBeginDay - 0.1 Then
			VB.Information.Err.Raise(vbObjectError + 1, "cHBody.RiseSet", "dblRiseSetTime (" & dblRiseSetTime & ") out of range (" & dblBeginDay & " - " & dblEndDay & ")")
		End If

		Exit Sub
		
errHandler: 
		
		' Only errors raised here with vbObjectError + 1 become a message and blnValid = False.
		' Any other error is printed to debug output and raised again to the caller.
		If VB.Information.Err.Number = vbObjectError + 1 Then
			VB.Interaction.MsgBox("Error in " & VB.Information.Err.Source & ", " & VB.Information.Err.Description)
			blnValid = False
		Else
			Debug.Print(VB6.TabLayout(VB.Information.Err.Number, VB.Information.Err.Description))
			VB.Information.Err.Raise(VB.Information.Err.Number)
		End If
		
	End Sub
	
	'*** Compute rise or set time, accounting for object movement during the day

	Friend Function RiseSet2(ByRef strHBody As String, ByRef intDayShift As Short, ByRef dblFix As Double, ByRef blnSet As Boolean, ByRef blnApparent As Boolean, ByRef blnNeverRises As Boolean, ByRef blnNeverSets As Boolean, ByRef blnSeaLevelHorizon As Boolean, ByRef dblAltitude As Double, ByRef blnValid As Boolean) As Double

		'Returns Julian day for rise or set time of an object given date in Julian days.
		'If the object never rises or never sets on the day ("circumpolar") blnNeverRises or blnNeverSets
		'are set an rise or set time returns closest approach.
		'Accounts for object's changing RA and declination over course of day.
		'Differs from RiseSet by taking the HB position at each estimate
		
		On Error GoTo errHandler
		
		Dim HBAltitude As Double
		Dim dblCosH As Double
		Dim udtWeatherNow As WeatherNow
		Dim dblLSTFix As Double
		Dim clsLST As New clsLST
		Dim clsHBody As New clsHBody
		Dim clsSky As New clsSky
        Dim locHB As HBody
		
		blnValid = True

        If Math.Abs(dblFix) > 10592252 Then
			VB.Information.Err.Raise(vbObjectError + 1, "cHBody.RiseSet", "Magnitude of dblFix too large: " & dblFix)
		End If
		
		If Not ValidstrHBody(strHBody) Then
			VB.Information.Err.Raise(vbObjectError + 1, "cHBody.RiseSet", "Object name not found: " & strHBody)
		End If
		
		' Position, LST and weather are taken at dblFix, the moment the answer is built on, also
		' when RiseSet has moved the estimate a day (intDayShift).
		dblLSTFix = clsLST.FixToLST(dblFix, False, blnValid) 'establishing LST for fix time
		
		clsHBody.TrueHBody(frmMain.TranslateHBody(strHBody, False, False, False), dblFix, locHB, blnValid)
		If Not blnValid Then Exit Function
		
		frmWeather.GetWeatherNow(dblFix, udtWeatherNow, blnValid)
		If Not blnValid Then Exit Function
		
		'Evaluate cos(H) for body, where H is body's hour angle in effect
		If blnApparent Then
			If blnSeaLevelHorizon Then
				' The target altitude of the centre is lowered by the body's radius and by
				' refraction at the horizon, or by the sea-level horizon when that is asked for.
				HBAltitude = -locHB.Radius + clsSky.SeaLevelHorizon(udtWeatherNow, blnValid)
				If Not blnValid Then Exit Function
			Else
				HBAltitude = -locHB.Radius - clsHBody.Refract(0#, False, udtWeatherNow, locHB.RefrValid, blnValid) + dblAltitude
				If Not blnValid Then Exit Function
			End If
		Else
			HBAltitude = dblAltitude
		End If

        ' Hour angle at which the body reaches HBAltitude. At latitude 0, declination 0 and
        ' altitude 0 this is cos H = 0, so H = 90 degrees, a quarter day either side of transit.
        dblCosH = (sinD(HBAltitude) - sinD(udtLocation.dblLatitude) * sinD(locHB.DeclTopo)) / cosD(udtLocation.dblLatitude) / cosD(locHB.DeclTopo)
		
		' A huge |cos H| comes from a near-zero cos(latitude) or cos(declination), where its sign
		' cannot be trusted. The body's current refracted altitude against the target decides
		' instead, and a body without a valid refraction counts as never rising.
		If Math.Abs(dblCosH) > 1000000# Then
			blnNeverRises = (locHB.AltRefr < HBAltitude) Or Not locHB.RefrValid
			blnNeverSets = Not blnNeverRises
		Else
			blnNeverRises = (dblCosH > 1)
			blnNeverSets = (dblCosH < -1)
		End If
		
		' Clamped so acosD stays defined. cos H = 1 gives H = 0, the transit, and -1 gives H =
		' 180, the lower transit; these are the closest approach when the body never rises or
		' never sets.
		If dblCosH < -1# Then
			dblCosH = -1#
		ElseIf dblCosH > 1 Then 
			dblCosH = 1
		End If
		
		If blnSet Then
            'get sidereal time 0-360 deg, convert to UT 0->1
            RiseSet2 = (FracCirc2(locHB.RATopo - dblLSTFix + acosD(dblCosH)) / 360) + dblFix '0 -> 1 day time
		Else
            ' A rise lies H before transit, a set H after.
            RiseSet2 = (FracCirc2(locHB.RATopo - dblLSTFix - acosD(dblCosH)) / 360) + dblFix
		End If
		
		Exit Function
		
errHandler: 
		
		If VB.Information.Err.Number = vbObjectError + 1 Then
			VB.Interaction.MsgBox("Error in " & VB.Information.Err.Source & ", " & VB.Information.Err.Description)
			blnValid = False
		Else
			Debug.Print(VB6.TabLayout(VB.Information.Err.Number, VB.Information.Err.Description))
			VB.Information.Err.Raise(VB.Information.Err.Number)
		End If
		
	End Function
	
	'*** Find local time of meridian transit
	
	Friend Sub Meridian(ByRef strHBody As String, ByRef lngFix As Integer, ByRef dblPhase As Double, ByRef dblMeridianTime As Double, ByRef blnValid As Boolean, Optional ByRef dbldayphase As Double = 0#)
		
		'Returns Julian day for time of meridian transit for
		'any HB.
		'Accounts for object's changing RA over course of day
		
		On Error GoTo errHandler
		
		Dim dblLSTFix As Double
		Dim intDayDelta As Short
		Dim dblMeridRoughHBody As Double
		Dim dblMeridRoughLST As Double
		Dim dblFlatRoughHBody As Double
		Dim dblDayMeridRoughUT1 As Double
		Dim dblLocalNoon As Double
		
		Dim clsLST As New clsLST
		Dim HBody(3) As HBody
		Dim dblInterpRA(3) As Double
		Dim clsHBody As New clsHBody
		
        blnValid = True

		If Not ValidstrHBody(strHBody) Then
			VB.Information.Err.Raise(vbObjectError + 1, "cHBody.Meridian", "Object name not found: " & strHBody)
		End If
		
        If Math.Abs(lngFix) > 10592252 Then
			VB.Information.Err.Raise(vbObjectError + 1, "cHBody.Meridian", "Magnitude of lngFix too large: " & lngFix)
		End If
		
		' Longitude must lie in (-180, 180]; the day-fraction arithmetic below assumes it.
		If udtLocation.dblLongitude <= -180 Or udtLocation.dblLongitude > 180 Then
			VB.Information.Err.Raise(vbObjectError + 1, "cHBody.Meridian", "Invalid longitude: " & udtLocation.dblLongitude)
		End If
		
		'Estimate transit time to get first cut at HB UT; dblMeridianTime is time of
		'day object crosses meridian of Greenwich.  Since object's right ascension is
		'changing, this is truly an estimate; it's calculated on the assumption that
		'the HB's right ascension is equal to LST at the time it transits the longitude
		'of the fix.  RA changes fast enough for some HBs that we have to iterate this
		'calculation until RA(Lst) converges, otherwise we can be a minute or even two
		'off in the time.
		
		dblLocalNoon = 0.5 - (udtLocation.dblLongitude / 360)
		' dblLocalNoon is 0.5 at longitude 0 and moves 1/360 day per degree, so longitude 90
		' gives 0.25. A dbldayphase of 180 moves the target by a further 0.5 day.
		Dim dblFirstLastDayMeridian As Double
		dblFirstLastDayMeridian = dblLocalNoon + (dbldayphase / 360)
		Dim dblXdaysFromChosenDay As Double
		dblXdaysFromChosenDay = lngFix + dblFirstLastDayMeridian
		intDayDelta = 0
		dblLSTFix = clsLST.FixToLST(dblXdaysFromChosenDay, False, blnValid)
		
		If Not blnValid Then Exit Sub
		clsHBody.TrueHBody(strHBody, dblXdaysFromChosenDay, HBody(1), blnValid)
		If Not blnValid Then Exit Sub

        dblMeridianTime = (HBody(1).RATopo - dblLSTFix + dblPhase) / 360 + dblFirstLastDayMeridian

        ' Picks the day offset that brings the estimate within half a day of
        ' dblFirstLastDayMeridian. For example, 0.7 after gives -Int(1.2) = -1, and 0.6 before
        ' gives -Int(-0.1) = 1.
        intDayDelta = -Int(dblMeridianTime + 0.5 - dblFirstLastDayMeridian)

        ' Fills three positions a day apart, at intDayDelta - 1, intDayDelta and intDayDelta + 1
        ' from dblXdaysFromChosenDay. The -1 and 1 cases reuse the position already in HBody(1).
        Select Case intDayDelta
            Case Is = -1
                'HBody(2) takes HBody(1)'s value, then the two earlier days are filled in
                CopyHBody(HBody(1), HBody(2))
                clsHBody.TrueHBody(strHBody, dblXdaysFromChosenDay - 2, HBody(0), blnValid)
                If Not blnValid Then Exit Sub
                clsHBody.TrueHBody(strHBody, dblXdaysFromChosenDay - 1, HBody(1), blnValid)
                If Not blnValid Then Exit Sub
            Case Is = 0
                clsHBody.TrueHBody(strHBody, dblXdaysFromChosenDay - 1, HBody(0), blnValid)
                If Not blnValid Then Exit Sub
                clsHBody.TrueHBody(strHBody, dblXdaysFromChosenDay + 1, HBody(2), blnValid)
                If Not blnValid Then Exit Sub
            Case Is = 1
                'HBody(0) takes HBody(1)'s value, then the two later days are filled in
                CopyHBody(HBody(1), HBody(0))
                clsHBody.TrueHBody(strHBody, dblXdaysFromChosenDay + 1, HBody(1), blnValid)
                If Not blnValid Then Exit Sub
                clsHBody.TrueHBody(strHBody, dblXdaysFromChosenDay + 2, HBody(2), blnValid)
                If Not blnValid Then Exit Sub
            Case Else

                clsHBody.TrueHBody(strHBody, dblXdaysFromChosenDay - 1 + intDayDelta, HBody(0), blnValid)
                If Not blnValid Then Exit Sub
                clsHBody.TrueHBody(strHBody, dblXdaysFromChosenDay + intDayDelta, HBody(1), blnValid)
                If Not blnValid Then Exit Sub
                clsHBody.TrueHBody(strHBody, dblXdaysFromChosenDay + 1 + intDayDelta, HBody(2), blnValid)
                If Not blnValid Then Exit Sub

        End Select

        dblInterpRA(0) = HBody(0).RATopo
        dblInterpRA(1) = HBody(1).RATopo
        dblInterpRA(2) = HBody(2).RATopo

        'Handle a jump across 0/360 degrees between neighbouring RA values
		
		If dblInterpRA(0) - dblInterpRA(1) > 180 Then
			' For example, 359 next to 1 becomes -1, so interpolating between them passes 0, not
			' 180.
			dblInterpRA(0) = dblInterpRA(0) - 360
		ElseIf dblInterpRA(1) - dblInterpRA(0) > 180 Then 
			dblInterpRA(0) = dblInterpRA(0) + 360
		End If

        If dblInterpRA(1) - dblInterpRA(2) > 180 Then
			dblInterpRA(2) = dblInterpRA(2) + 360
		ElseIf dblInterpRA(2) - dblInterpRA(1) > 180 Then 
			dblInterpRA(2) = dblInterpRA(2) - 360
		End If

		' Do two passes to fix transit time: first, day containing transit, then
		' previous and following day to account for HB movement during meridian.

        dblFlatRoughHBody = Interp(dblInterpRA, _
         dblMeridianTime - dblFirstLastDayMeridian + intDayDelta + 1, 3, True)

		'*** Find difference between dblMeridianTime and dblFlatRoughHBody
        dblMeridRoughLST = clsLST.FixToLST(lngFix + dblMeridianTime + intDayDelta, False, blnValid)
        ' The RA the body would need in order to transit at the rough time is LST minus the phase.
        ' Its gap from the interpolated RA, divided by 360, is the time correction.
        dblMeridRoughHBody = FracCirc(dblMeridRoughLST - dblPhase)

        If dblMeridRoughHBody - dblFlatRoughHBody > 180 Then
            dblMeridRoughHBody = dblMeridRoughHBody - 360
        ElseIf dblFlatRoughHBody - dblMeridRoughHBody > 180 Then
            dblMeridRoughHBody = dblMeridRoughHBody + 360
        End If

		' intDayDelta is added back here, so the result is measured from dblFirstLastDayMeridian
		' again.
		dblDayMeridRoughUT1 = dblMeridianTime - (dblMeridRoughHBody - dblFlatRoughHBody) / 360 + intDayDelta

		' A corrected time more than 0.49 day after the target belongs to the previous day. The
		' sample window slides back one day and the transit is solved again, one day earlier.
		If (dblDayMeridRoughUT1 - dblFirstLastDayMeridian) > 0.49 Then
			clsHBody.TrueHBody(strHBody, dblXdaysFromChosenDay + intDayDelta - 2, HBody(0), blnValid)
			If Not blnValid Then Exit Sub
			dblInterpRA(2) = dblInterpRA(1)
			dblInterpRA(1) = dblInterpRA(0)
			dblInterpRA(0) = HBody(0).RATopo
			
			If dblInterpRA(0) - dblInterpRA(1) > 180 Then
				dblInterpRA(0) = dblInterpRA(0) - 360
			ElseIf dblInterpRA(1) - dblInterpRA(0) > 180 Then 
				dblInterpRA(0) = dblInterpRA(0) + 360
			End If
			
			If dblInterpRA(1) - dblInterpRA(2) > 180 Then
				dblInterpRA(2) = dblInterpRA(2) + 360
			ElseIf dblInterpRA(2) - dblInterpRA(1) > 180 Then 
				dblInterpRA(2) = dblInterpRA(2) - 360
			End If
			
			' Do two passes to fix transit time: first, day containing transit, then
			' previous and following day to account for HB movement during meridian.
            dblFlatRoughHBody = Interp(dblInterpRA, dblMeridianTime - dblFirstLastDayMeridian + 1 + intDayDelta, 3, True)

            '*** Find difference between dblMeridianTime and dblFlatRoughHBody
            dblMeridRoughLST = clsLST.FixToLST(lngFix + dblMeridianTime + intDayDelta - 1, False, blnValid)
            dblMeridRoughHBody = FracCirc(dblMeridRoughLST - dblPhase)

            If dblMeridRoughHBody - dblFlatRoughHBody > 180 Then
                dblMeridRoughHBody = dblMeridRoughHBody - 360
            ElseIf dblFlatRoughHBody - dblMeridRoughHBody > 180 Then
                dblMeridRoughHBody = dblMeridRoughHBody + 360
            End If


            '*** (below) Look for cases of wrong midnight transit...

            dblMeridianTime = dblMeridianTime - (dblMeridRoughHBody - dblFlatRoughHBody) / 360 - 1
			' The earlier solution must now lie before the target, or the error is raised.
			If dblMeridianTime > dblFirstLastDayMeridian Then VB.Information.Err.Raise(vbObjectError + 1, "cHBody.Meridian", "dblMeridianTime out of range: " & dblMeridianTime & " lngFix " & lngFix)
			
			' Whichever of the two candidates lies nearer dblFirstLastDayMeridian is kept.
			If (dblDayMeridRoughUT1 - dblFirstLastDayMeridian) < (dblFirstLastDayMeridian - dblMeridianTime) Then
				dblMeridianTime = dblDayMeridRoughUT1
			End If

		ElseIf (dblDayMeridRoughUT1 - dblFirstLastDayMeridian) < -0.49 Then 
			clsHBody.TrueHBody(strHBody, dblXdaysFromChosenDay + intDayDelta + 2, HBody(2), blnValid)
			If Not blnValid Then Exit Sub
			dblInterpRA(0) = dblInterpRA(1)
			dblInterpRA(1) = dblInterpRA(2)
			dblInterpRA(2) = HBody(2).RATopo
			
			If dblInterpRA(0) - dblInterpRA(1) > 180 Then
				dblInterpRA(0) = dblInterpRA(0) - 360
			ElseIf dblInterpRA(1) - dblInterpRA(0) > 180 Then 
				dblInterpRA(0) = dblInterpRA(0) + 360
			End If
			
			If dblInterpRA(1) - dblInterpRA(2) > 180 Then
				dblInterpRA(2) = dblInterpRA(2) + 360
			ElseIf dblInterpRA(2) - dblInterpRA(1) > 180 Then 
				dblInterpRA(2) = dblInterpRA(2) - 360
			End If
			
            dblFlatRoughHBody = Interp(dblInterpRA, dblMeridianTime - dblFirstLastDayMeridian + intDayDelta + 1, 3, True)

            '*** Find difference between dblMeridianTime and dblFlatRoughHBody
            dblMeridRoughLST = clsLST.FixToLST(lngFix + dblMeridianTime + intDayDelta + 1, False, blnValid)
            dblMeridRoughHBody = FracCirc(dblMeridRoughLST - dblPhase)

            If dblMeridRoughHBody - dblFlatRoughHBody > 180 Then
                dblMeridRoughHBody = dblMeridRoughHBody - 360
            ElseIf dblFlatRoughHBody - dblMeridRoughHBody > 180 Then
                dblMeridRoughHBody = dblMeridRoughHBody + 360
            End If


            '*** (below) Look for cases of wrong midnight transit...

            dblMeridianTime = dblMeridianTime - (dblMeridRoughHBody - dblFlatRoughHBody) / 360 + 1
            If dblMeridianTime < dblFirstLastDayMeridian Then
            End If
			
			If dblMeridianTime - dblFirstLastDayMeridian > dblFirstLastDayMeridian - dblDayMeridRoughUT1 Then
				dblMeridianTime = dblDayMeridRoughUT1
			End If
			
		Else
			dblMeridianTime = dblDayMeridRoughUT1
		End If

        ' The result must lie within 0.7 day of local mean noon, moved by dbldayphase.
        If dblMeridianTime > dblLocalNoon + 0.7 + (dbldayphase / 360) Or dblMeridianTime < dblLocalNoon - 0.7 + (dbldayphase / 360) Then
            'Give dayphase some room, instead of an arbitrary stop at 12 hours from midnight

			VB.Information.Err.Raise(vbObjectError + 1, "cHBody.Meridian", "dblMeridianTime out of range: " & dblMeridianTime & " lngFix " & lngFix)
		End If
		
		'Correct for the shift of the day we did to adjust dblMeridianTime to our longitude earlier
        dblMeridianTime = dblMeridianTime + lngFix

		Exit Sub
errHandler: 
		
		If VB.Information.Err.Number = vbObjectError + 1 Then
			VB.Interaction.MsgBox("Error in " & VB.Information.Err.Source & ", " & VB.Information.Err.Description)
			blnValid = False
		Else
			VB.Information.Err.Raise(VB.Information.Err.Number)
		End If
		
	End Sub
	
	'*** Magnitude of HB for text display

    Friend Function MagText(ByRef strHBody As String, ByRef blnValid As Boolean) As String


        'Returns text of HB magnitude
        Dim locHB As HBody
        Dim clsSky As New clsSky
        Dim clsMoon As New clsMoon
        Dim dblMagnitude As Double
        Dim dblDeltaM As Double
        Dim dblSkyLum As Double
        Dim intexponent As Short
        Dim dblProbVis As Double
        Dim dblSubtend As Double
        Dim dblLimbAngle As Double

        On Error GoTo ErrTrap
        blnValid = True
        ' The time comes from dblDate + dblTime, not from an argument.
        TrueHBody(frmMain.TranslateHBody(strHBody, False, False, False), dblDate + dblTime, locHB, blnValid)
        MagText = ""
        If Not blnValid Then
            Exit Function
        End If
        If strHBody = "Moon" Then
            clsMoon.BrightLimb(dblDate + dblTime, dblLimbAngle, dblSubtend, locHB.AltTopo, locHB.AzTopo, blnValid, True)
            If Not blnValid Then
                Exit Function
            End If
        End If
        dblMagnitude = Magnitude(frmMain.TranslateHBody(strHBody, False, False, False), locHB, dblDate + dblTime, blnValid, 0, 0)
        If Not blnValid Then Exit Function
        'Format text
        If intLanguage = 0 Then
            ' Each text is read at a base index plus intLanguage. Language 0 puts the body name
            ' first.
            MagText = frmMain.TranslateHBody(strHBody, True, True, True) & strTexts(702 + intLanguage) & " " & VB6.Format(dblMagnitude, strFormat(lngPrecision + 1))
        Else
            MagText = strTexts(702 + intLanguage) & " "
            MagText = MagText + frmMain.TranslateHBody(strHBody, True, True, True) & " " & VB6.Format(dblMagnitude, strFormat(lngPrecision + 1))
        End If

        ' Without a valid refraction only the below-horizon line is added.
        If locHB.RefrValid Then
            'Display refracted magnitude
            dblDeltaM = dblMagnitude + clsSky.DeltaM(dblDate + dblTime, locHB.AltTopo, locHB.AzTopo, 2, blnValid)
            If Not blnValid Then Exit Function
            MagText = MagText & vbNewLine & strTexts(704 + intLanguage) & " " & VB6.Format(dblDeltaM, strFormat(lngPrecision + 1))

            dblSkyLum = clsSky.BSky(dblDate + dblTime, locHB.AltRefr, locHB.AzTopo, 2, blnValid, False, 0)
            If Not blnValid Then Exit Function
            'Sky brightness: choose the decimal places from the size of the value, ignoring
            'leading zeroes.
            intexponent = -(Int(Log10((dblSkyLum))) - lngPrecision - 1)
            If intexponent < 0 Then intexponent = 0
            MagText = MagText & vbNewLine & strTexts(706 + intLanguage) & " " & VB6.Format(dblSkyLum, strFormat(intexponent)) & " cd/m^2"
            MagText = MagText & vbNewLine & "Lg(B) " & VB6.Format(Log10(dblSkyLum), strFormat(lngPrecision + 1))


            dblProbVis = HBProbVis(strHBody, dblDate + dblTime, blnValid)
            ' Smaller probabilities get more decimals. For example, 0.003 with lngPrecision 2
            ' gives 3 + 2 - 1 = 4.
            If dblProbVis <= 1.0E-20 Then
                intexponent = 0
            Else : intexponent = -(Int(Log10(dblProbVis))) + lngPrecision - 1
            End If

            ' Near certainty the places come from 1 - p, so 0.9997 gives 5 places and shows
            ' 99.97000 rather than rounding to 100.
            If dblProbVis > 0.99 And dblProbVis < 0.99999999 Then
                intexponent = CShort(-(Int(Log10(1 - dblProbVis))) + lngPrecision - 1)
            End If
            ' At most 8 decimals; lngPrecision 0 always shows whole percent.
            If intexponent > 8 Then intexponent = 8
            If lngPrecision = 0 Then
                intexponent = 0
            End If
            MagText = MagText & vbNewLine & strTexts(708 + intLanguage) & " " & VB6.Format(dblProbVis * 100, strFormat(intexponent)) & "%"


        Else
            '  Planet below horizon
            MagText = MagText & vbNewLine & frmMain.TranslateHBody(strHBody, True, True, True) & " " & strTexts(710 + intLanguage)
        End If
        Exit Function
ErrTrap:

        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else : Err.Raise(Err.Number)
        End If

    End Function
	
End Class
