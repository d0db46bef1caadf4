Option Strict Off
Option Explicit On

''' <summary>
''' Reads a text resource (such as My.Resources.MoonMag) into its entries.
''' </summary>
Friend Class clsReadResource

    ''' <summary>
    ''' Splits strText into entries and puts them in strLines(0 To intCount - 1); returns the
    ''' number of entries, which is also left in intCount.
    ''' The text is made of lines (ended by CR LF, LF or CR). A line whose first character that
    ''' is not a space or tab is chrComment is a comment and is skipped, and so is a blank line.
    ''' A line that ends (trailing spaces and tabs aside) with chrContinuation goes on in the
    ''' next line: the character is removed and the two are joined with a space, as Visual
    ''' Basic's " _". Each line is then cut at chrSeparator into fields, and each field, with the
    ''' spaces and tabs around it trimmed, is an entry; an empty field (as between two
    ''' separators) is an empty entry.
    ''' When blnDecimal is True, the "." of each field (numbers are written with one) becomes
    ''' the decimal symbol, through ToIntNum as GetNextLine does, so that IsNumeric, CDbl and
    ''' GetValue read it.
    ''' For example the text "' angle, magnitude" + CR LF + "0, -12.73, _" + LF + " -9.16" gives
    ''' the three entries "0", "-12.73" and "-9.16".
    ''' A text that is Nothing gives the error vbObjectError + 1, shown here, and 0 entries.
    ''' </summary>
    Friend Function ReadResource(ByRef strText As String, ByRef strLines() As String, ByRef intCount As Integer, _
        ByRef chrContinuation As Char, ByRef chrComment As Char, ByRef blnDecimal As Boolean, ByRef chrSeparator As Char) As Integer
        Dim strPhysical() As String
        Dim strLine, strStart, strPending As String
        Dim colEntries As New System.Collections.Generic.List(Of String)
        Dim blnPending As Boolean
        Dim intLine As Integer
        Dim chrBlank() As Char = {" "c, ControlChars.Tab}

        On Error GoTo ErrHndl
        intCount = 0
        ReadResource = 0
        If strText Is Nothing Then
            Err.Raise(vbObjectError + 1, "clsReadResource.ReadResource", "The resource text is missing")
        End If

        ' one array of physical lines, whatever the line ends, without a byte-order mark
        strPhysical = strText.Replace(ControlChars.CrLf, ControlChars.Lf).Replace(ControlChars.Cr, ControlChars.Lf).TrimStart(ChrW(&HFEFF)).Split(ControlChars.Lf)

        strPending = ""
        blnPending = False
        For intLine = 0 To strPhysical.Length - 1
            strLine = strPhysical(intLine).TrimEnd(chrBlank)
            strStart = strLine.TrimStart(chrBlank)
            If strStart.Length > 0 AndAlso strStart(0) = chrComment Then Continue For
            If strLine.Length > 0 AndAlso strLine(strLine.Length - 1) = chrContinuation Then
                ' the logical line goes on in the next physical line
                strPending &= strLine.Substring(0, strLine.Length - 1) & " "
                blnPending = True
                Continue For
            End If
            strLine = strPending & strLine
            strPending = ""
            blnPending = False
            AddFields(strLine, colEntries, chrBlank, blnDecimal, chrSeparator)
        Next
        ' a continuation on the last line ends the text
        If blnPending Then AddFields(strPending, colEntries, chrBlank, blnDecimal, chrSeparator)

        intCount = colEntries.Count
        If intCount = 0 Then
            strLines = New String() {}
        Else
            ReDim strLines(intCount - 1)
            colEntries.CopyTo(strLines)
        End If
        Return intCount
        Exit Function

ErrHndl:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            intCount = 0
            ReadResource = 0
        Else
            Err.Raise(Err.Number)
        End If
    End Function

    ' cuts one logical line into its fields and adds them to colEntries; a blank line adds none
    Private Sub AddFields(ByVal strLine As String, ByVal colEntries As System.Collections.Generic.List(Of String), _
        ByVal chrBlank() As Char, ByVal blnDecimal As Boolean, ByVal chrSeparator As Char)
        Dim strField As String

        If strLine.Trim(chrBlank) = "" Then Exit Sub
        For Each strField In strLine.Split(chrSeparator)
            strField = strField.Trim(chrBlank)
            ' the "." of a number becomes the decimal symbol, as GetNextLine does
            If blnDecimal Then strField = ToIntNum(strField)
            colEntries.Add(strField)
        Next
    End Sub

End Class
