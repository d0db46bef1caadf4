Option Strict Off
Option Explicit On

Friend Class frmGraph
    Inherits System.Windows.Forms.Form
    ' The probability curve: the probability of seeing the body chosen on the main window against
    ' local time, across the evening or morning that clsHBody.Visibility last worked on for it,
    ' from what Visibility saved in udtVisibilitySave (worked out for the date in use when
    ' nothing is saved). The samples are taken when the window is shown or frmGraph_Resize is
    ' called by the program, and kept for the Paint event.

    Private blnHaveCurve As Boolean             ' true if the samples below can be drawn
    Private strCaption As String = ""           ' shown instead of the curve when there is none
    Private strTitle As String = ""             ' title above the graph
    Private dblStart, dblEnd As Double          ' the span drawn, UT fixes
    Private dblProb() As Double                 ' probability at dblStart + (dblEnd - dblStart) * i / intNSamples
    Private intNSamples As Short                ' number of intervals sampled
    Private dblVis(1) As Double                 ' saved start and end of visibility, UT fixes
    Private blnVis As Boolean                   ' true if the start and end of visibility are marked
    Private dblTicks() As Double                ' UT fixes of the time labels, on round local minutes
    Private strTicks() As String                ' the time labels, hh:mm

    Public Sub New()
        MyBase.New()
        ClientSize = New System.Drawing.Size(600, 400)
        MinimumSize = New System.Drawing.Size(320, 240)
        BackColor = System.Drawing.Color.White
        Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
        DoubleBuffered = True
        ResizeRedraw = True
        ShowInTaskbar = False
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    End Sub

    ''' <summary>
    ''' Called by the program (eventSender Nothing) after a new calculation: takes the samples
    ''' again. A resize of the window only redraws the samples already taken.
    ''' </summary>
    Friend Sub frmGraph_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
        If eventSender Is Nothing Then CalcCurve()
        Invalidate()
    End Sub

    Private Sub frmGraph_VisibleChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.VisibleChanged
        If Visible Then
            CalcCurve()
            Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Takes intNIntegrals + 1 samples of HBProbVis for the chosen body over the span that
    ''' Visibility's saved times give: for an evening apparition from sunset to the body's set,
    ''' for a morning one from the body's rise to sunrise (for the Sun from its rise to its set).
    ''' Without a saved result Visibility is run for the date in use; when it fails, the body
    ''' never rises or on an error, blnHaveCurve is False and strCaption says so.
    ''' </summary>
    Private Sub CalcCurve()
        Dim objHBody As New clsHBody
        Dim objLocal As New clsLocalTime
        Dim strBody As String
        Dim intSlot, intI As Short
        Dim lngDay As Integer
        Dim dblSunRS, dblTZ, dblStep As Double
        Dim dblMinutes() As Double = {5, 10, 15, 20, 30, 60, 120, 180, 240, 360}
        Dim dblTick As Double
        Dim blnNeverRises, blnNeverSets, blnValid As Boolean
        Dim dblQ, dblProbVis, dblT(5) As Double
        Dim blnEvening, blnEasy, blnNotVisible As Boolean

        On Error GoTo ErrHndl
        blnHaveCurve = False
        strCaption = strTexts(intListfrmGraphGraphResizeBase + intLanguage)
        strTitle = ""
        Text = strTexts(intListfrmGraphDrawProbBase + intLanguage)

        ' the slot Visibility saved the body in: 0 Sun, 1 Moon, 2 to 6 the planets, 7 on the stars
        strBody = frmMain.TranslateHBody(frmMain.cboBody.Text, False, False, False)
        Select Case strBody
            Case "Sun" : intSlot = 0
            Case "Moon" : intSlot = 1
            Case "Mercury" : intSlot = 2
            Case "Venus" : intSlot = 3
            Case "Mars" : intSlot = 4
            Case "Jupiter" : intSlot = 5
            Case "Saturn" : intSlot = 6
            Case Else
                intSlot = -1
                For intI = 0 To intNStars - 1
                    If udtStar(intI).strName(0) = strBody And intI + 7 <= UBound(udtVisibilitySave) Then intSlot = intI + 7
                Next
        End Select
        If intSlot < 0 Then Exit Sub
        Text = strTexts(intListfrmGraphDrawProbBase + intLanguage) & frmMain.TranslateHBody(strBody, True, True, False)

        ' nothing saved for the date in use: work it out as the main window's First visibility does
        If Not udtVisibilitySave(intSlot).blnUpdated Then
            lngDay = frmDate.ToLngDate(dblDate + dblTime, blnValid)
            If Not blnValid Then Exit Sub
            objHBody.Visibility(strBody, lngDay, blnEvening, dblQ, dblT, blnEasy, blnNotVisible, dblProbVis, blnValid, lngMoonCalcMode = 2, lngMoonCalcMode = 0, blnNeverRises)
            If Not blnValid Then Exit Sub
        End If
        With udtVisibilitySave(intSlot)
            If .dblT Is Nothing Or .blnNeverRises Then Exit Sub
            If strBody = "Sun" Then
                dblStart = .dblT(4)
                dblEnd = .dblT(5)
            ElseIf .blnNew Then
                ' evening: from the sunset before the body sets, but not before the body rises
                dblEnd = .dblT(5)
                lngDay = frmDate.ToLngDate(dblEnd, blnValid)
                If Not blnValid Then Exit Sub
                objHBody.RiseSet("Sun", lngDay, True, dblSunRS, True, blnNeverRises, blnNeverSets, blnValid, 0, False, 0)
                If Not blnValid Then Exit Sub
                If dblSunRS > dblEnd Then
                    objHBody.RiseSet("Sun", lngDay - 1, True, dblSunRS, True, blnNeverRises, blnNeverSets, blnValid, 0, False, 0)
                    If Not blnValid Then Exit Sub
                End If
                dblStart = Math.Max(dblSunRS, .dblT(4))
            Else
                ' morning: from the body's rise to the sunrise after it, but not after the body sets
                dblStart = .dblT(4)
                lngDay = frmDate.ToLngDate(dblStart, blnValid)
                If Not blnValid Then Exit Sub
                objHBody.RiseSet("Sun", lngDay, False, dblSunRS, True, blnNeverRises, blnNeverSets, blnValid, 0, False, 0)
                If Not blnValid Then Exit Sub
                If dblSunRS < dblStart Then
                    objHBody.RiseSet("Sun", lngDay + 1, False, dblSunRS, True, blnNeverRises, blnNeverSets, blnValid, 0, False, 0)
                    If Not blnValid Then Exit Sub
                End If
                dblEnd = Math.Min(dblSunRS, .dblT(5))
            End If
            ' nothing sensible to draw when the span is empty or longer than a day
            If Not (dblEnd > dblStart) Or dblEnd - dblStart > 1 Then Exit Sub
            dblVis(0) = .dblT(0)
            dblVis(1) = .dblT(3)
            blnVis = Not .blnNotVisible
        End With

        ' the samples
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        intNSamples = intNIntegrals
        If intNSamples < 1 Then intNSamples = 32
        ReDim dblProb(intNSamples)
        For intI = 0 To intNSamples
            dblProb(intI) = objHBody.HBProbVis(strBody, dblStart + (dblEnd - dblStart) * intI / intNSamples, blnValid)
            If Not blnValid Then
                Cursor = System.Windows.Forms.Cursors.Default
                Exit Sub
            End If
            dblProb(intI) = Math.Min(Math.Max(dblProb(intI), 0), 1)
        Next
        Cursor = System.Windows.Forms.Cursors.Default

        ' time labels on round local minutes, at most about eight of them
        dblTZ = objLocal.GetTZ(dblStart, blnValid) / 24
        If Not blnValid Then Exit Sub
        dblStep = dblMinutes(UBound(dblMinutes))
        For intI = UBound(dblMinutes) To 0 Step -1
            If (dblEnd - dblStart) * 1440 / dblMinutes(intI) <= 8 Then dblStep = dblMinutes(intI)
        Next
        ReDim dblTicks(-1)
        ReDim strTicks(-1)
        dblTick = Math.Ceiling((dblStart + dblTZ) * 1440 / dblStep - 0.000001) * dblStep / 1440 - dblTZ
        Do While dblTick <= dblEnd + 0.000001
            ReDim Preserve dblTicks(UBound(dblTicks) + 1)
            ReDim Preserve strTicks(UBound(strTicks) + 1)
            dblTicks(UBound(dblTicks)) = dblTick
            strTicks(UBound(strTicks)) = strTime(dblTick, "", False, True, True, False)
            dblTick += dblStep / 1440
        Loop

        ' the title: the body and the date of the evening or morning
        If udtVisibilitySave(intSlot).blnNew Then
            strTitle = Text & " - " & strTime(dblStart, "", True, False, True, False)
        Else
            strTitle = Text & " - " & strTime(dblEnd, "", True, False, True, False)
        End If
        blnHaveCurve = True
        Exit Sub

ErrHndl:
        Cursor = System.Windows.Forms.Cursors.Default
        blnHaveCurve = False
        MsgBox("Error in " & Err.Source & ", " & Err.Description)
    End Sub

    ''' <summary>
    ''' Draws the samples: axes, probability 0 to 1 upwards, local time across, the curve, and
    ''' dashed lines at the saved start and end of visibility. Without samples, the caption.
    ''' </summary>
    Private Sub frmGraph_Paint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim g As System.Drawing.Graphics = eventArgs.Graphics
        Dim rctPlot As System.Drawing.Rectangle
        Dim udtSize As System.Drawing.SizeF
        Dim pntCurve() As System.Drawing.PointF
        Dim sngX, sngY, sngLastX As Single
        Dim intI As Short
        Dim strLabel As String
        Dim fmtCenter As New System.Drawing.StringFormat

        g.Clear(System.Drawing.Color.White)
        fmtCenter.Alignment = System.Drawing.StringAlignment.Center
        fmtCenter.LineAlignment = System.Drawing.StringAlignment.Center
        If Not blnHaveCurve Then
            g.DrawString(strCaption, Font, System.Drawing.Brushes.Black, New System.Drawing.RectangleF(20, 20, ClientSize.Width - 40, ClientSize.Height - 40), fmtCenter)
            Exit Sub
        End If
        rctPlot = New System.Drawing.Rectangle(70, 40, ClientSize.Width - 95, ClientSize.Height - 95)
        If rctPlot.Width < 50 Or rctPlot.Height < 50 Then Exit Sub
        g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias

        ' title
        g.DrawString(strTitle, Font, System.Drawing.Brushes.Black, New System.Drawing.RectangleF(0, 8, ClientSize.Width, 24), fmtCenter)

        ' probability axis: grid lines and labels every 0.2
        For intI = 0 To 5
            sngY = rctPlot.Bottom - rctPlot.Height * intI / 5
            If intI > 0 Then g.DrawLine(System.Drawing.Pens.LightGray, rctPlot.Left, sngY, rctPlot.Right, sngY)
            strLabel = Format(intI / 5, "0.0")
            udtSize = g.MeasureString(strLabel, Font)
            g.DrawString(strLabel, Font, System.Drawing.Brushes.Black, rctPlot.Left - udtSize.Width - 4, sngY - udtSize.Height / 2)
        Next
        g.TranslateTransform(14, rctPlot.Top + rctPlot.Height / 2)
        g.RotateTransform(-90)
        g.DrawString(strTexts(intListfrmGraphDrawProbBase + 4 + intLanguage), Font, System.Drawing.Brushes.Black, 0, 0, fmtCenter)
        g.ResetTransform()

        ' time axis: ticks and local times, a label left out where it would touch the last one
        sngLastX = -1000
        For intI = 0 To UBound(dblTicks)
            sngX = XOfTime(dblTicks(intI), rctPlot)
            g.DrawLine(System.Drawing.Pens.LightGray, sngX, rctPlot.Top, sngX, rctPlot.Bottom)
            g.DrawLine(System.Drawing.Pens.Black, sngX, rctPlot.Bottom, sngX, rctPlot.Bottom + 4)
            udtSize = g.MeasureString(strTicks(intI), Font)
            If sngX - udtSize.Width / 2 > sngLastX + 4 Then
                g.DrawString(strTicks(intI), Font, System.Drawing.Brushes.Black, sngX - udtSize.Width / 2, rctPlot.Bottom + 6)
                sngLastX = sngX + udtSize.Width / 2
            End If
        Next
        udtSize = g.MeasureString(strTexts(intListfrmGraphDrawProbBase + 2 + intLanguage), Font)
        g.DrawString(strTexts(intListfrmGraphDrawProbBase + 2 + intLanguage), Font, System.Drawing.Brushes.Black, rctPlot.Left, rctPlot.Bottom + 36 - udtSize.Height / 2)
        g.DrawRectangle(System.Drawing.Pens.Black, rctPlot)

        ' start and end of visibility
        If blnVis Then
            Using penVis As New System.Drawing.Pen(System.Drawing.Color.DarkGreen, 1.5!)
                penVis.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
                For intI = 0 To 1
                    If dblVis(intI) >= dblStart And dblVis(intI) <= dblEnd Then
                        sngX = XOfTime(dblVis(intI), rctPlot)
                        g.DrawLine(penVis, sngX, rctPlot.Top, sngX, rctPlot.Bottom)
                    End If
                Next
                strLabel = strTexts(intListfrmGraphDrawProbBase + 6 + intLanguage)
                udtSize = g.MeasureString(strLabel, Font)
                sngY = rctPlot.Bottom + 36
                g.DrawLine(penVis, rctPlot.Right - udtSize.Width - 28, sngY, rctPlot.Right - udtSize.Width - 4, sngY)
                g.DrawString(strLabel, Font, System.Drawing.Brushes.DarkGreen, rctPlot.Right - udtSize.Width, sngY - udtSize.Height / 2)
            End Using
        End If

        ' the curve
        ReDim pntCurve(intNSamples)
        For intI = 0 To intNSamples
            pntCurve(intI).X = rctPlot.Left + rctPlot.Width * intI / intNSamples
            pntCurve(intI).Y = rctPlot.Bottom - rctPlot.Height * dblProb(intI)
        Next
        Using penCurve As New System.Drawing.Pen(System.Drawing.Color.Blue, 2.0!)
            g.DrawLines(penCurve, pntCurve)
        End Using
    End Sub

    ' the x coordinate of the UT fix dblFix in the plot area
    Private Function XOfTime(ByVal dblFix As Double, ByVal rctPlot As System.Drawing.Rectangle) As Single
        Return rctPlot.Left + rctPlot.Width * (dblFix - dblStart) / (dblEnd - dblStart)
    End Function
End Class
