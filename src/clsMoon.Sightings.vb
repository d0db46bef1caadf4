' Reads Moon sighting records, filters them by the options chosen in the frmAnalyze dialog, and
' writes one report line per kept record to Output.txt. Records come from a comma-separated
' sightings file, from the fixed-column file "SAAO extract.txt", or from both. All records are
' held as text in one flat array of 24 fields each, so field f of record r is element 24*r+f. For
' each kept record, the place is resolved through frmLocation, the date and times through frmDate
' and frmTime, and the astronomy through getArcsEtc, clsHBody and Criterion, which leave their
' results in shared variables such as udtDate, dblTime and udtLocation, so each value is parsed,
' then evaluated, then read in that order. A missing input file is shown to the user and any other
' error is raised again.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class clsMoon

    ''' <summary>
    ''' Reads udtAnalyze as left by the dialog. blnEvening chooses evening or morning records and
    ''' field positions, intDataBase chooses the sources, intApparition (0 to 10) chooses which
    ''' records are kept, and intCriterion (0 to 10) chooses the header and the row layout. Rows are
    ''' built only for criteria 0, 1 and 2, so the other criteria print just the header.
    ''' </summary>
    Friend Sub AnalyzeSightings()
        Dim dblEphemeris1 As Double
        Dim dblEphemeris2 As Double
        Dim dblARCV As Double
        Dim dblV, dblAge, dblLag As Double
        Dim dblQ, dblDAZ, dblDarkness As Double
        Dim dblBrightness As Double
        Dim intMoonUp, intSunUp As Short
        Dim dblMoonset, dblSunset As Double
        Dim dblARCL As Double
        Dim dblHS As Double
        Dim dblProbVision, dblProbVision2 As Double
        Dim blnHit, blnHit2 As Boolean
        Dim blnHit3, blnEasy, blnHard1 As Boolean
        Dim udtCriterion As Main.CriterionOptions
        Dim blnFirst, blnHit4, blnHit5, blnHit6 As Boolean
        Dim blnEvent As Boolean
        Dim objMoon As New clsMoon
        Dim objSun As New clsSun
        Dim objHBody As New clsHBody
        ' In the County rows udtHBody holds the Moon and udtHBody2 the Sun; in the Country rows
        ' only udtHBody is used, for the Moon's phase.
        Dim udtHBody As Main.HBody
        Dim udtHBody2 As Main.HBody
        ' Passed to SetCriterion, the parsers and the evaluators and read back as a status: the
        ' code treats False as a failed parse or lookup, and then skips or reports the record.
        Dim blnLeapYear As Boolean
        Dim blnBlank As Boolean
        ' Day count filled by frmTime.TimeFromString and added to the value of
        ' frmDate.EvaluateDate wherever a date is evaluated after a time string.
        Dim blnDefault As Short
        Dim strFileName As String
        Dim fnum As Short
        Dim i As Short
        Dim j As Integer
        Dim k, m As Short
        Dim n As Short
        Dim intDay, intMonth, intYear As Short
        Dim idx As Integer
        ' Filled by objHBody.Visibility; element 2 is read as the instant for the Moon position of
        ' records without a sighting time.
        Dim udtResultSave(5) As Double
        Dim objDMS As New clsDMS
        Dim objGregorian As New clsGregorian
        Dim datestr As String
        ' The array grows one record at a time with ReDim Preserve, so every record has 24 slots
        ' even if its source line held fewer.
        Dim strcMoonExtract() As String
        Dim dblTemp As Double

        On Error GoTo ErrHndl
        ' Fills udtCriterion, which objMoon.Criterion uses later and whose intDarkness decides
        ' which County rows are printed.
        SetCriterion(udtCriterion, blnLeapYear, False)

        frmAnalyze.ShowDialog()
        ' blnCancel and udtAnalyze are read as the dialog's result, so nothing is read or written
        ' when the dialog is cancelled.
        If blnCancel Then Exit Sub

        ' Evening and morning records come from separate comma-separated files, opened by relative
        ' name from the current directory.
        If udtAnalyze.blnEvening Then
            strFileName = "Sightings.txt"
        Else
            strFileName = "Old_Sightings.txt"
        End If

        ' fnum counts records across both sources, so SAAO records follow the text-file records in
        ' the same array.
        fnum = 0
        datestr = ""
        'Read sighting data from Sightings.txt.
        ReDim strcMoonExtract(0)
        ' intDataBase 0 and 1 read the text file and 0 and 2 read the SAAO extract, so 0 combines
        ' both sources; a missing file raises an error to ErrHndl before anything is opened.
        If udtAnalyze.intDataBase < 2 And Not My.Computer.FileSystem.FileExists(strFileName) Then
            Err.Raise(vbObjectError + 1, "clsMoon.AnalyzeSightings", strFileName & " not found")
        End If
        If udtAnalyze.intDataBase < 2 Then
            FileOpen(2, strFileName, OpenMode.Input, OpenAccess.Read)
            Do While Not EOF(2)
                ' Grows the array to hold record fnum before any of its fields are read.
                ReDim Preserve strcMoonExtract(24 * (fnum + 1) - 1)

                i = 0
                Do While i < 24
                    ' At end of file, the remaining slots of the record are left unset, which
                    ' compares equal to an empty string in the tests below.
                    If Not EOF(2) Then Input(2, strcMoonExtract(fnum * 24 + i))

                    'Skip blank lines
                    If i = 0 Then
                        j = 0
                        ' Blank lines yield empty first fields; they are read over into the same
                        ' slot, so a record starts with an empty first field only at end of file.
                        Do While strcMoonExtract(fnum * 24) = "" And Not EOF(2)
                            Input(2, strcMoonExtract(fnum * 24))
                            j += 1
                        Loop
                    Else
                        ' A field in positions 16 to 23 whose first character sorts after "9",
                        ' such as a letter, and that has at least two characters is taken as the
                        ' first field of the next record, which lets a line stop early. The array
                        ' is grown by one record, the value is moved to slot 0 of it, and the rest
                        ' of the current record is cleared.
                        If i > 15 And Left(strcMoonExtract(fnum * 24 + i), 1) > "9" And Len(strcMoonExtract(fnum * 24 + i)) > 1 Then
                            ReDim Preserve strcMoonExtract(24 * (fnum + 2) - 1)
                            strcMoonExtract((fnum + 1) * 24) = strcMoonExtract(fnum * 24 + i)
                            Do While i < 24
                                strcMoonExtract(fnum * 24 + i) = ""
                                i += 1
                            Loop
                            ' Set to 0 so that the increment below leaves i at 1 and reading
                            ' continues with field 1 of the new record, whose slot 0 already holds
                            ' the moved value.
                            i = 0   'Increment at end of loop
                            fnum += 1
                        End If
                    End If
                    i += 1
                Loop
                ' Moves on once all 24 slots are filled; for a split record fnum was already
                ' advanced once inside the loop.
                fnum += 1
            Loop
            FileClose(2)
        End If

        If (udtAnalyze.intDataBase Mod 2) = 0 Then
            If Not My.Computer.FileSystem.FileExists("SAAO extract.txt") Then
                Err.Raise(vbObjectError + 1, "clsMoon.AnalyzeSightings", "SAAO extract.txt not found")
            End If
            FileOpen(2, "SAAO extract.txt", OpenMode.Input, OpenAccess.Read)

            ' Discards the first three items of the file, which are not parsed as records.
            If Not EOF(2) Then Input(2, datestr)
            If Not EOF(2) Then Input(2, datestr)
            If Not EOF(2) Then Input(2, datestr)

            Do While Not EOF(2)
                ReDim Preserve strcMoonExtract(24 * (fnum + 1) - 1)

                ' Each item is one line of fixed columns; the positions below are 1-based columns
                ' as Mid counts them.
                Input(2, datestr)

                ' The last line is the closing line, unless it is a sighting that ends the file.
                If Not EOF(2) Or IsNumeric(Left(datestr, 4)) Then
                    ' Column 57 blank marks an evening record and "(" a morning one; only records
                    ' of the chosen apparition are stored, and for the others fnum is not
                    ' advanced, so their slot is reused by the next line.
                    If (udtAnalyze.blnEvening And Mid(datestr, 57, 1) = " ") Or (Not udtAnalyze.blnEvening And Mid(datestr, 57, 1) = "(") Then
                        ' For example, with "(" at column 13, k becomes 14 and "(Ali)" yields
                        ' "Ali"; a name without ")" is cut at 10 characters.
                        If Mid(datestr, 12, 1) = "(" Or Mid(datestr, 13, 1) = "(" Then
                            'variable name in parentheses, extract from there
                            k = 13
                            If Mid(datestr, k, 1) = "(" Then k += 1
                            m = k
                            Do While m < k + 10 And Mid(datestr, m, 1) <> ")"
                                m += 1
                            Loop
                            strcMoonExtract(24 * fnum) = Mid(datestr, k, m - k)
                        Else
                            strcMoonExtract(24 * fnum) = "No name"
                        End If

                        strcMoonExtract(fnum * 24 + 1) = "N"
                        strcMoonExtract(fnum * 24 + 2) = ""
                        k = 25
                        ' Observatory text is columns k to 31, after leading spaces, ")" and "l"
                        ' characters in columns 25 to 31 are skipped.
                        Do While k < 32 And (Mid(datestr, k, 1) = " " Or Mid(datestr, k, 1) = ")" Or Mid(datestr, k, 1) = "l")
                            k += 1
                        Loop
                        strcMoonExtract(fnum * 24 + 3) = Mid(datestr, k, 32 - k) 'Observatory
                        k = 33
                        Do While k < 40 And Mid(datestr, k, 1) = " "
                            k += 1
                        Loop
                        ' Observer text is columns 33 to 39 after leading spaces.
                        strcMoonExtract(fnum * 24 + 4) = Mid(datestr, k, 40 - k)   'Observer Name
                        k = 41
                        Do While Mid(datestr, k, 1) = " "
                            k += 1
                        Loop
                        ' When columns 41 to 44 are all blank, k passes 44 and the field is set to
                        ' 0, which is stored as the string "0".
                        If k > 44 Then
                            strcMoonExtract(fnum * 24 + 5) = 0 'binocular
                        Else
                            strcMoonExtract(fnum * 24 + 5) = Mid(datestr, k, 45 - k)  '20x80 or bincocular type
                        End If
                        strcMoonExtract(fnum * 24 + 6) = ""
                        k = 45
                        Do While Mid(datestr, k, 1) = " "
                            k += 1
                        Loop
                        ' Columns 45 to 49 after leading spaces go to field 8; the same text is
                        ' read below as a number of hours and is later passed to
                        ' frmTime.TimeFromString with every sighting time.
                        strcMoonExtract(fnum * 24 + 8) = Mid(datestr, k, 50 - k)   'County
                        ' Sum of the time in columns 58–59, 61–62 and 64–65 and the field 8 hours.
                        ' For example, 23:30:00 with 2 gives 25.5, which moves the date one day
                        ' on, while 01:00:00 with -3 gives -2 and moves it one day back. Only the
                        ' date keeps this shift; the time itself is not stored.
                        dblTemp = CDbl(Mid(datestr, 58, 2)) + CDbl(Mid(datestr, 61, 2)) / 60 + _
                            CDbl(Mid(datestr, 64, 2)) / 3600 + _
                            CDbl(Mid(datestr, k, 50 - k))
                        ' The date is read as year in columns 1–4, month in 6–7 and day in 9–10.
                        intDay = CShort(Mid(datestr, 9, 2))
                        intMonth = CShort(Mid(datestr, 6, 2))
                        intYear = CShort(Left(datestr, 4))
                        If dblTemp < 0 Then
                            intDay -= 1
                            ' Going back from day 1 lands on the last day of the previous month,
                            ' and from January on December of the previous year.
                            If intDay = 0 Then
                                intMonth -= 1
                                If intMonth = 0 Then
                                    intMonth = 12
                                    intYear -= 1
                                End If
                                intDay = objGregorian.DaysInGregorianMonth(intMonth, intYear, blnLeapYear)
                            End If
                        ElseIf dblTemp >= 24 Then
                            ' Going past the month's length lands on day 1 of the next month; for
                            ' example, 31/12/2000 becomes 01/01/2001.
                            intDay += 1
                            If intDay > objGregorian.DaysInGregorianMonth(intMonth, intYear, blnLeapYear) Then
                                intDay = 1
                                intMonth += 1
                                If intMonth = 13 Then
                                    intMonth = 1
                                    intYear += 1
                                End If
                            End If
                        End If
                        ' Stored as dd/mm/yyyy and read back later by frmDate.DateFromString.
                        strcMoonExtract(fnum * 24 + 7) = VB6.Format(intDay, "00") & "/" & VB6.Format(intMonth, "00") & "/" & CStr(intYear)
                        strcMoonExtract(fnum * 24 + 9) = "Y"
                        ' Column 54 sets the outcome in field 10: A or B gives "Y", C or D gives
                        ' "O", and anything else gives "N".
                        If Mid(datestr, 54, 1) = "A" Or Mid(datestr, 54, 1) = "B" Then
                            strcMoonExtract(fnum * 24 + 10) = "Y"
                        ElseIf Mid(datestr, 54, 1) = "C" Or Mid(datestr, 54, 1) = "D" Then
                            strcMoonExtract(fnum * 24 + 10) = "O"
                        Else
                            strcMoonExtract(fnum * 24 + 10) = "N"
                        End If
                        strcMoonExtract(fnum * 24 + 11) = ""
                        ' Column 55 blank, or "+" together with B in column 54, sets field 12 to
                        ' "Y" and field 13 to "N"; otherwise the two are swapped.
                        If Mid(datestr, 55, 1) = " " Or (Mid(datestr, 55, 1) = "+" And Mid(datestr, 54, 1) = "B") Then
                            strcMoonExtract(fnum * 24 + 12) = "Y"
                            strcMoonExtract(fnum * 24 + 13) = "N"
                        Else
                            strcMoonExtract(fnum * 24 + 12) = "N"
                            strcMoonExtract(fnum * 24 + 13) = "Y"
                        End If
                        strcMoonExtract(fnum * 24 + 14) = "N"
                        ' Field 15 becomes "N" for morning records and empty for evening ones.
                        If Mid(datestr, 57, 1) = "(" Then
                            strcMoonExtract(fnum * 24 + 15) = "N"
                        Else
                            strcMoonExtract(fnum * 24 + 15) = ""
                        End If
                        ' The time fields that blnHit and blnHit2 require to be non-empty (11 and
                        ' 15 for evening, 16 and 11 for morning) are all empty for SAAO records,
                        ' so only blnHit3, blnEasy and blnHard1 can select them.
                        For k = 16 To 23
                            strcMoonExtract(fnum * 24 + k) = ""
                        Next k
                        fnum += 1
                    End If
                End If
            Loop
            FileClose(2)
        End If
        ' n is the total number of records from both sources; fnum is reused as the loop index
        ' below.
        n = fnum
        ' OpenMode.Output replaces any earlier Output.txt.
        FileOpen(2, "Output.txt", OpenMode.Output, OpenAccess.Write)
        ' Header text is taken from strTexts at a base index chosen by the criterion plus
        ' intLanguage; only the Observer header differs between evening and morning.
        Select Case udtAnalyze.intCriterion
            Case 0  'Observer
                If udtAnalyze.blnEvening Then
                    PrintLine(2, strTexts(1180 + intLanguage))
                Else
                    PrintLine(2, strTexts(1182 + intLanguage))
                End If
            Case 1  'Country
                PrintLine(2, strTexts(1184 + intLanguage))
            Case 2  'County
                PrintLine(2, strTexts(1186 + intLanguage))
            Case 3  'Observatory
                PrintLine(2, strTexts(1188 + intLanguage))
            Case 4  'Date and position
                PrintLine(2, strTexts(1190 + intLanguage))
            Case 5  'Date, position and observer
                PrintLine(2, strTexts(1192 + intLanguage))
            Case 6  'Country and date
                PrintLine(2, strTexts(1194 + intLanguage))
            Case 7  'County and date
                PrintLine(2, strTexts(1196 + intLanguage))
            Case 8  'Observatory and date
                PrintLine(2, strTexts(1198 + intLanguage))
            Case 9  'Triplet
                PrintLine(2, strTexts(1200 + intLanguage))
            Case 10 'Sighting
                PrintLine(2, strTexts(1202 + intLanguage))
        End Select

        ' Records are numbered from 0, text-file records first, and idx points at field 0 of the
        ' current record.
        For fnum = 0 To n - 1
            idx = 24 * fnum

            ' Evening records keep the first sighting's time in field 11 with flags 12 to 14, and
            ' the second sighting's time in field 15 with flags 16 to 19. blnHit and blnHit2 need
            ' a time plus outcome "Y", blnHit3 needs outcome "Y" and field 13 "N", blnEasy needs
            ' outcome "N" or "O" with either flag group matched, and blnHard1 is the "O" part of
            ' blnEasy.
            If udtAnalyze.blnEvening Then
                blnHit = (strcMoonExtract(idx + 10) = "Y" And strcMoonExtract(idx + 11) <> "" And strcMoonExtract(idx + 12) = "Y" And strcMoonExtract(idx + 13) = "N" And strcMoonExtract(idx + 14) = "N")
                blnHit2 = (strcMoonExtract(idx + 10) = "Y" And strcMoonExtract(idx + 15) <> "" And strcMoonExtract(idx + 16) = "Y" And strcMoonExtract(idx + 17) = "N" And strcMoonExtract(idx + 18) = "N" And strcMoonExtract(idx + 19) = "N")
                blnHit3 = (strcMoonExtract(idx + 10) = "Y" And strcMoonExtract(idx + 13) = "N")
                blnEasy = ((strcMoonExtract(idx + 10) = "N" Or strcMoonExtract(idx + 10) = "O") And ((strcMoonExtract(idx + 12) = "Y" And strcMoonExtract(idx + 13) = "N" And strcMoonExtract(idx + 14) = "N") Or (strcMoonExtract(idx + 16) = "Y" And strcMoonExtract(idx + 17) = "N" And strcMoonExtract(idx + 18) = "N" And strcMoonExtract(idx + 19) = "N")))
                blnHard1 = (strcMoonExtract(idx + 10) = "O" And ((strcMoonExtract(idx + 12) = "Y" And strcMoonExtract(idx + 13) = "N" And strcMoonExtract(idx + 14) = "N") Or (strcMoonExtract(idx + 16) = "Y" And strcMoonExtract(idx + 17) = "N" And strcMoonExtract(idx + 18) = "N" And strcMoonExtract(idx + 19) = "N")))
            Else
                ' Morning records swap the layout: the first sighting's time is field 16 with
                ' flags 17 to 19, the second's is field 11 with flags 12 to 15, and blnHit3 also
                ' accepts field 18 "N".
                blnHit = (strcMoonExtract(idx + 10) = "Y" And strcMoonExtract(idx + 16) <> "" And strcMoonExtract(idx + 17) = "Y" And strcMoonExtract(idx + 18) = "N" And strcMoonExtract(idx + 19) = "N")
                blnHit2 = (strcMoonExtract(idx + 10) = "Y" And strcMoonExtract(idx + 11) <> "" And strcMoonExtract(idx + 12) = "Y" And strcMoonExtract(idx + 13) = "N" And strcMoonExtract(idx + 14) = "N" And strcMoonExtract(idx + 15) = "N")
                blnHit3 = (strcMoonExtract(idx + 10) = "Y" And (strcMoonExtract(idx + 13) = "N" Or strcMoonExtract(idx + 18) = "N"))
                blnEasy = ((strcMoonExtract(idx + 10) = "N" Or strcMoonExtract(idx + 10) = "O") And ((strcMoonExtract(idx + 12) = "Y" And strcMoonExtract(idx + 13) = "N" And strcMoonExtract(idx + 14) = "N" And strcMoonExtract(idx + 15) = "N") Or (strcMoonExtract(idx + 17) = "Y" And strcMoonExtract(idx + 18) = "N" And strcMoonExtract(idx + 19) = "N")))
                blnHard1 = (strcMoonExtract(idx + 10) = "O" And ((strcMoonExtract(idx + 12) = "Y" And strcMoonExtract(idx + 13) = "N" And strcMoonExtract(idx + 14) = "N" And strcMoonExtract(idx + 15) = "N") Or (strcMoonExtract(idx + 17) = "Y" And strcMoonExtract(idx + 18) = "N" And strcMoonExtract(idx + 19) = "N")))
            End If

            ' Picks the record filter; for example, choice 8 keeps only blnEasy records with
            ' outcome "N", since blnHard1 covers the "O" ones.
            Select Case udtAnalyze.intApparition
                Case 0  '1st only
                    blnHit4 = blnHit
                Case 1  '2nd only
                    blnHit4 = blnHit2
                Case 2  'Both
                    blnHit4 = blnHit And blnHit2
                Case 3  'Not both
                    blnHit4 = (blnHit3 Or blnHard1 Or blnEasy)
                Case 4  'Either one
                    blnHit4 = (blnHit Or blnHit2)
                Case 5  'Successful
                    blnHit4 = blnHit3
                Case 6  'Unsuccessful
                    blnHit4 = blnEasy
                Case 7  'Optional, maybe successful
                    blnHit4 = blnHard1
                Case 8  'Hard to see and therefore unsuccessful
                    blnHit4 = (blnEasy And Not blnHard1)
                Case 9  'A triplet
                    blnHit4 = blnHit And blnHit2
                    ' The date and both times are parsed and evaluated only while blnLeapYear
                    ' stays True; dblEphemeris1 and dblEphemeris2 are the two sighting instants in
                    ' days.
                    If blnHit4 Then
                        'check dates of both sightings.
                        Call frmDate.DateFromString(strcMoonExtract(idx + 7), blnLeapYear)
                        If udtAnalyze.blnEvening Then
                            Call frmTime.TimeFromString(strcMoonExtract(idx + 11), strcMoonExtract(idx + 8), blnDefault, blnLeapYear)
                        Else
                            Call frmTime.TimeFromString(strcMoonExtract(idx + 16), strcMoonExtract(idx + 8), blnDefault, blnLeapYear)
                        End If
                        If blnLeapYear Then
                            ' blnDefault from the time just parsed adjusts the day before dblTime
                            ' is evaluated and added.
                            dblDate = frmDate.EvaluateDate(udtDate, blnLeapYear) + blnDefault
                            Call frmTime.EvaluateTime(blnLeapYear)
                            dblEphemeris1 = dblDate + dblTime
                        End If
                        If blnLeapYear And udtAnalyze.blnEvening Then
                            Call frmTime.TimeFromString(strcMoonExtract(idx + 15), strcMoonExtract(idx + 8), blnDefault, blnLeapYear)
                        ElseIf blnLeapYear Then
                            Call frmTime.TimeFromString(strcMoonExtract(idx + 11), strcMoonExtract(idx + 8), blnDefault, blnLeapYear)
                        End If
                        If blnLeapYear Then
                            dblDate = frmDate.EvaluateDate(udtDate, blnLeapYear) + blnDefault
                            Call frmTime.EvaluateTime(blnLeapYear)
                            dblEphemeris2 = dblDate + dblTime
                        End If
                        ' Keeps the pair only if the instants are at most 9.5 minutes apart, which
                        ' is 9.5/1440 of a day; for example, sightings at 18:05 and 18:12 differ
                        ' by 7 minutes and are kept.
                        blnHit4 = (Math.Abs(dblEphemeris1 - dblEphemeris2) <= 9.5 / 1440)
                    End If
                Case 10 'All sightings
                    blnHit4 = True
            End Select
            ' Criteria 4 and 5 keep only places with latitude from 29 to 35 degrees on either side
            ' of the equator; for example, -31.5 is kept and 40 is dropped.
            If blnHit4 And (udtAnalyze.intCriterion = 4 Or udtAnalyze.intCriterion = 5) Then 'Date and position and position and observer
                Call frmLocation.GetPositionFromName(strcMoonExtract(idx + 3), strcMoonExtract(idx + 4), strcMoonExtract(idx + 5), blnLeapYear, udtLocation, False)
                Call frmLocation.EvaluateLoc(udtLocation)
                If Math.Abs(udtLocation.dblLatitude) < 29 Or Math.Abs(udtLocation.dblLatitude) > 35 Then
                    blnHit4 = False
                End If
            End If
            If blnHit4 Then
                ' The position is looked up by fields 3, 4 and 5 and left in udtLocation; a failed
                ' lookup is reported with the record's zero-based index, and the record is still
                ' processed.
                Call frmLocation.GetPositionFromName(strcMoonExtract(idx + 3), strcMoonExtract(idx + 4), strcMoonExtract(idx + 5), blnLeapYear, udtLocation, False)
                If Not blnLeapYear Then
                    MsgBox("Error in row " & CStr(fnum))
                End If
                Call frmLocation.EvaluateLoc(udtLocation)
                ' udtDate is set from field 7 only when the lookup succeeded.
                If blnLeapYear Then Call frmDate.DateFromString(strcMoonExtract(idx + 7), blnLeapYear)

                'Prepare to print extract
                Select Case udtAnalyze.intCriterion
                    Case 0 'Observer
                        dblDate = frmDate.EvaluateDate(udtDate, blnLeapYear)
                        Call frmLocation.EvaluateLoc(udtLocation)

                        ' Arcs are computed at dblDate + 0.5 − longitude/360; for example,
                        ' longitude 30 gives dblDate + 0.417 and longitude −90 gives dblDate +
                        ' 0.75.
                        Call getArcsEtc(dblDate + 0.5 - udtLocation.dblLongitude / 360, dblAge, dblLag, dblARCL, dblARCV, dblDAZ)

                        'print observers data
                        datestr = strcMoonExtract(idx) & "," & VB6.Format(udtLocation.dblLatitude, "##0.00") & "," & VB6.Format(udtLocation.dblLongitude, "##0.00") & "," & CStr(udtLocation.dblHeight) & "," & strcMoonExtract(idx + 7) & "," & strcMoonExtract(idx + 8) & "," & strcMoonExtract(idx + 10)
                        datestr = datestr & "," & strcMoonExtract(idx + 11)
                        ' The time of the first sighting is parsed here, so that blnDefault and
                        ' dblTime below refer to it.
                        If udtAnalyze.blnEvening Then
                            Call frmTime.TimeFromString(strcMoonExtract(idx + 11), strcMoonExtract(idx + 8), blnDefault, blnLeapYear)
                        Else
                            Call frmTime.TimeFromString(strcMoonExtract(idx + 16), strcMoonExtract(idx + 8), blnDefault, blnLeapYear)
                        End If
                        'Print sunset moonset, and Moon location.
                        Call objHBody.RiseSet("Sun", Int(dblDate + 0.5 - udtLocation.dblLongitude / 360), udtAnalyze.blnEvening, dblSunset, True, blnHit5, blnEvent, blnLeapYear, 0, True, 0)
                        ' EvaluateTime follows TimeFromString, and the date is evaluated again
                        ' with blnDefault, before dblTime is used in the minutes below.
                        Call frmTime.EvaluateTime(blnLeapYear)
                        dblDate = frmDate.EvaluateDate(udtDate, blnLeapYear) + blnDefault
                        If blnHit Then
                            If udtAnalyze.blnEvening Then
                                ' Minutes between dblSunset and the sighting, rounded: an interval
                                ' of 0.0125 day gives 18 + 0.5 = 18.5, printed as 18. Morning rows
                                ' take dblSunset minus the sighting instant instead.
                                datestr = datestr & "," & CStr(Int((dblDate + dblTime - dblSunset) * 1440 + 0.5)) & ","
                            Else
                                datestr = datestr & "," & CStr(Int((dblSunset - dblDate - dblTime) * 1440 + 0.5)) & ","
                            End If
                        Else
                            ' Two commas keep the column count when there is no first sighting.
                            datestr = datestr & ",,"
                        End If
                        If udtAnalyze.blnEvening Then
                            datestr = datestr & strcMoonExtract(idx + 15) & ","
                        Else
                            datestr = datestr & strcMoonExtract(idx + 16) & ","
                        End If
                        ' Criterion is run for the same day as the rise/set; of its results, only
                        ' dblQ is printed in this row.
                        Call objMoon.Criterion(Int(dblDate + 0.5 - udtLocation.dblLongitude / 360), dblDarkness, intMoonUp, intSunUp, dblBrightness, udtCriterion, dblV, dblQ, dblHS, blnLeapYear, 0, 0)
                        If udtAnalyze.blnEvening Then
                            ' Age and lag are scaled by 24 and 1440 before printing, and morning
                            ' rows negate them and DAZ.
                            datestr = datestr & strcMoonExtract(idx + 20) & "," & strcMoonExtract(idx + 21) & "," & strcMoonExtract(idx + 22) & "," & VB6.Format(dblAge * 24, "##0.0") & "," & VB6.Format(dblLag * 1440, "##0") & "," & VB6.Format(dblARCL, "#0.0") & "," & VB6.Format(dblARCV, "#0.0") & "," & VB6.Format(dblDAZ, "#0.0") & "," & VB6.Format(dblQ, "#0.00")
                        Else
                            datestr = datestr & strcMoonExtract(idx + 20) & "," & strcMoonExtract(idx + 21) & "," & strcMoonExtract(idx + 22) & "," & VB6.Format(-dblAge * 24, "##0.0") & "," & VB6.Format(-dblLag * 1440, "##0") & "," & VB6.Format(dblARCL, "#0.0") & "," & VB6.Format(dblARCV, "#0.0") & "," & VB6.Format(-dblDAZ, "#0.0") & "," & VB6.Format(dblQ, "#0.00")
                        End If
                        PrintLine(2, datestr)
                    Case 1  'Country
                        ' Each sighting time is parsed and evaluated in turn, and
                        ' objHBody.HBProbVis is taken at that instant; dblDate is recomputed after
                        ' each parse because blnDefault comes from the time string.
                        If udtAnalyze.blnEvening And blnHit Then
                            Call frmTime.TimeFromString(strcMoonExtract(idx + 11), strcMoonExtract(idx + 8), blnDefault, blnLeapYear)
                        ElseIf blnHit Then
                            Call frmTime.TimeFromString(strcMoonExtract(idx + 16), strcMoonExtract(idx + 8), blnDefault, blnLeapYear)
                        End If
                        If blnLeapYear Then dblDate = frmDate.EvaluateDate(udtDate, blnLeapYear) + blnDefault
                        If blnLeapYear And blnHit Then
                            Call frmTime.EvaluateTime(blnLeapYear)
                            Call frmLocation.EvaluateLoc(udtLocation)
                            dblProbVision = objHBody.HBProbVis("Moon", dblDate + dblTime, blnLeapYear)
                            Call objHBody.TrueHBody("Moon", dblDate + dblTime, udtHBody, blnLeapYear)
                        End If
                        If blnLeapYear And udtAnalyze.blnEvening And blnHit2 Then
                            Call frmTime.TimeFromString(strcMoonExtract(idx + 15), strcMoonExtract(idx + 8), blnDefault, blnLeapYear)
                        ElseIf blnLeapYear And blnHit2 Then
                            Call frmTime.TimeFromString(strcMoonExtract(idx + 11), strcMoonExtract(idx + 8), blnDefault, blnLeapYear)
                        End If
                        If blnLeapYear Then dblDate = frmDate.EvaluateDate(udtDate, blnLeapYear) + blnDefault
                        If blnLeapYear And blnHit2 Then
                            Call frmTime.EvaluateTime(blnLeapYear)
                            Call frmLocation.EvaluateLoc(udtLocation)
                            dblProbVision2 = objHBody.HBProbVis("Moon", dblDate + dblTime, blnLeapYear)
                            ' The Moon position is taken at the second time only when there was no
                            ' first.
                            If Not blnHit Then Call objHBody.TrueHBody("Moon", dblDate + dblTime, udtHBody, blnLeapYear)
                        End If
                        ' For records without a sighting time, the Moon position is taken at the
                        ' instant Visibility returns in udtResultSave(2). Visibility sets its third
                        ' argument to the apparition it finds, so it gets a copy of the choice of
                        ' evening or morning.
                        If blnLeapYear And Not (blnHit Or blnHit2) Then
                            udtVisibilitySave(1).blnUpdated = False
                            Call objHBody.Visibility("Moon", dblDate + 0.5 - udtLocation.dblLongitude / 360, (udtAnalyze.blnEvening), dblQ, udtResultSave, blnFirst, blnHit6, dblProbVision, blnLeapYear, True, True, False, False, False)
                            Call objHBody.TrueHBody("Moon", udtResultSave(2), udtHBody, blnLeapYear)
                        End If
                        ' Columns are name, date, Moon phase, the two HBProbVis values (blank for
                        ' a missing sighting) and a last column of "Y", or "N" when neither a
                        ' sighting nor blnHit3 applies.
                        If blnLeapYear Then
                            If blnHit And blnHit2 Then
                                PrintLine(2, strcMoonExtract(idx) & ", " & strcMoonExtract(idx + 7) & ", " & CStr(udtHBody.Phase) & ", " & CStr(dblProbVision) & ", " & CStr(dblProbVision2) & ", " & "Y")
                            ElseIf blnHit Then
                                PrintLine(2, strcMoonExtract(idx) & ", " & strcMoonExtract(idx + 7) & ", " & CStr(udtHBody.Phase) & ", " & CStr(dblProbVision) & ", , " & "Y")
                            ElseIf blnHit2 Then
                                PrintLine(2, strcMoonExtract(idx) & ", " & strcMoonExtract(idx + 7) & ", " & CStr(udtHBody.Phase) & ", , " & CStr(dblProbVision2) & ", " & "Y")
                            ElseIf blnHit3 Then
                                PrintLine(2, strcMoonExtract(idx) & ", " & strcMoonExtract(idx + 7) & ", " & CStr(udtHBody.Phase) & ", " & CStr(dblProbVision) & ", , " & "Y")
                            Else
                                PrintLine(2, strcMoonExtract(idx) & ", " & strcMoonExtract(idx + 7) & ", " & CStr(udtHBody.Phase) & ", " & CStr(dblProbVision) & ", , " & "N")
                            End If
                        End If
                    Case 2  'County
                        If udtAnalyze.blnEvening And blnHit Then
                            Call frmTime.TimeFromString(strcMoonExtract(idx + 11), strcMoonExtract(idx + 8), blnDefault, blnLeapYear)
                        ElseIf blnHit Then
                            Call frmTime.TimeFromString(strcMoonExtract(idx + 16), strcMoonExtract(idx + 8), blnDefault, blnLeapYear)
                        Else
                            ' With no first sighting time, dblTime is set to 0.5 − longitude/360,
                            ' so the longitude terms below cancel and Criterion gets Int(dblDate +
                            ' 0.5).
                            dblTime = 0.5 - udtLocation.dblLongitude / 360
                        End If
                        If blnLeapYear Then dblDate = frmDate.EvaluateDate(udtDate, blnLeapYear) + blnDefault
                        If blnLeapYear Then
                            ' EvaluateTime runs only for a parsed time, so otherwise the value set
                            ' above is kept.
                            If blnHit Then Call frmTime.EvaluateTime(blnLeapYear)
                            Call frmLocation.EvaluateLoc(udtLocation)
                            Call objMoon.Criterion(Int(dblDate + dblTime + udtLocation.dblLongitude / 360), dblDarkness, intMoonUp, intSunUp, dblBrightness, udtCriterion, dblV, dblQ, dblHS, blnLeapYear, 0, 0)
                        End If
                        If blnLeapYear And blnHit Then
                            ' For triplets, Sun and Moon events come from RiseSet and the Sun is
                            ' placed at the midpoint of dblEphemeris1 and dblEphemeris2 from the
                            ' triplet test; otherwise the Sun is placed at the first sighting.
                            If udtAnalyze.intApparition = 9 Then
                                Call objHBody.RiseSet("Sun", Int(dblDate + dblTime + udtLocation.dblLongitude / 360), blnBlank, dblSunset, False, blnHit5, blnEvent, blnLeapYear, 0, False, 0)
                                Call objHBody.RiseSet("Moon", Int(dblDate + dblTime + udtLocation.dblLongitude / 360), blnBlank, dblMoonset, False, blnHit5, blnEvent, blnLeapYear, 0, False, 0)
                                Call objHBody.TrueHBody("Sun", (dblEphemeris1 + dblEphemeris2) / 2, udtHBody2, blnLeapYear)
                            Else
                                Call objHBody.TrueHBody("Sun", dblDate + dblTime, udtHBody2, blnLeapYear)
                            End If
                        End If
                        If udtAnalyze.blnEvening And blnHit2 Then
                            Call frmTime.TimeFromString(strcMoonExtract(idx + 15), strcMoonExtract(idx + 8), blnDefault, blnLeapYear)
                        ElseIf blnHit2 Then
                            Call frmTime.TimeFromString(strcMoonExtract(idx + 11), strcMoonExtract(idx + 8), blnDefault, blnLeapYear)
                        End If
                        If blnLeapYear Then dblDate = frmDate.EvaluateDate(udtDate, blnLeapYear) + blnDefault
                        If blnLeapYear And blnHit2 Then
                            ' The Moon position is taken at the second sighting, or at the triplet
                            ' midpoint.
                            Call frmTime.EvaluateTime(blnLeapYear)
                            Call frmLocation.EvaluateLoc(udtLocation)
                            If udtAnalyze.intApparition = 9 Then
                                Call objHBody.TrueHBody("Moon", (dblEphemeris1 + dblEphemeris2) / 2, udtHBody, blnLeapYear)
                            Else
                                Call objHBody.TrueHBody("Moon", dblDate + dblTime, udtHBody, blnLeapYear)
                            End If
                        End If
                        ' Rows are printed when udtCriterion.intDarkness is above 1, or when the
                        ' latitude in udtPosition lies strictly between 29 and 35 degrees on
                        ' either side of the equator.
                        If blnLeapYear And (udtCriterion.intDarkness > 1 Or (Math.Abs(udtPosition.dblLatitude) > 29 And Math.Abs(udtPosition.dblLatitude) < 35)) Then
                            If blnHit And blnHit2 Then
                                If udtAnalyze.intApparition = 9 Then
                                    ' For triplets, the eighth column is the midpoint's share of
                                    ' the time from dblSunset to dblMoonset; for example, 0.70,
                                    ' 0.76 and a midpoint of 0.73 give 0.5.
                                    datestr = strcMoonExtract(idx) & ", " & strcMoonExtract(idx + 7) & ", " & CStr(dblBrightness) & ", " & CStr(dblDarkness) & ", " & CStr(dblV) & ", " & CStr(dblQ) & ", " & CStr(udtHBody2.AltTopo) & ", " & CStr(((dblEphemeris1 + dblEphemeris2) / 2 - dblSunset) / (dblMoonset - dblSunset)) & ", " & "Y"
                                Else
                                    datestr = strcMoonExtract(idx) & ", " & strcMoonExtract(idx + 7) & ", " & CStr(dblBrightness) & ", " & CStr(dblDarkness) & ", " & CStr(dblV) & ", " & CStr(dblQ) & ", " & CStr(udtHBody2.AltTopo) & ", " & CStr(udtHBody.AltTopo) & ", " & "Y"
                                End If
                            ElseIf blnHit Then
                                ' With one sighting, the column for the other altitude is left
                                ' blank.
                                datestr = strcMoonExtract(idx) & ", " & strcMoonExtract(idx + 7) & ", " & CStr(dblBrightness) & ", " & CStr(dblDarkness) & ", " & CStr(dblV) & ", " & CStr(dblQ) & ", " & CStr(udtHBody2.AltTopo) & ", , " & "Y"
                            ElseIf blnHit2 Then
                                datestr = strcMoonExtract(idx) & ", " & strcMoonExtract(idx + 7) & ", " & CStr(dblBrightness) & ", " & CStr(dblDarkness) & ", " & CStr(dblV) & ", " & CStr(dblQ) & ", , " & CStr(udtHBody.AltTopo) & ", " & "Y"
                            ElseIf blnHit3 Then
                                ' Without a sighting time, both altitude columns are blank and the
                                ' last column carries "Y", "O" or "N" from blnHit3, blnHard1 or
                                ' neither.
                                datestr = strcMoonExtract(idx) & ", " & strcMoonExtract(idx + 7) & ", " & CStr(dblBrightness) & ", " & CStr(dblDarkness) & ", " & CStr(dblV) & ", " & CStr(dblQ) & ", , , " & "Y"
                            ElseIf blnHard1 Then
                                datestr = strcMoonExtract(idx) & ", " & strcMoonExtract(idx + 7) & ", " & CStr(dblBrightness) & ", " & CStr(dblDarkness) & ", " & CStr(dblV) & ", " & CStr(dblQ) & ", , , " & "O"
                            Else
                                datestr = strcMoonExtract(idx) & ", " & strcMoonExtract(idx + 7) & ", " & CStr(dblBrightness) & ", " & CStr(dblDarkness) & ", " & CStr(dblV) & ", " & CStr(dblQ) & ", , , " & "N"
                            End If
                            ' Every County row ends with the height from udtLocation and fields 20
                            ' to 22 as read.
                            datestr = datestr & ", " & CStr(udtLocation.dblHeight) & ", " & strcMoonExtract(idx + 20) & ", " & strcMoonExtract(idx + 21) & ", " & strcMoonExtract(idx + 22)
                            PrintLine(2, datestr)
                        End If
                End Select
                ' A False status after the criterion step is reported with fnum, the record's
                ' zero-based position in the combined list rather than a line of the file.
                If Not blnLeapYear Then
                    MsgBox("Invalid entry on line " & CStr(fnum))
                End If
            End If
        Next fnum
        FileClose(2)
        Exit Sub

ErrHndl:
        ' A missing file is told to the user; any other error is passed up.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
        Else
            ' The number and description are written to the debug output, because Err.Raise below
            ' passes on the number only.
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Sub

End Class
